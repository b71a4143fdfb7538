using System;
using System.Data;
using System.Drawing;

namespace SYTAREX.Services
{
    public static class SafeDataCaster
    {
        /// <summary>
        /// Packs as ARGB with alpha in the top byte: opaque red (A 255, R 255, G 0, B 0) gives
        /// 0xFFFF0000. UIntToColor reverses it.
        /// </summary>
        public static uint ColorToUInt(Color color)
        {
            return (((uint)color.A << 24) |
                    ((uint)color.R << 16) |
                    ((uint)color.G << 8) |
                    ((uint)color.B));
        }
        /// <summary>
        /// Puts red in the low byte and blue in the third, dropping alpha: red gives 0x0000FF
        /// (255), blue 0xFF0000. ToColorVB reverses it.
        /// </summary>
        public static int ColorToVBInt(Color color)
        {
            return (color.R) | (color.G << 8) | (color.B << 16);
        }

        /// <summary>
        /// Reads the decimal digits as yyyyMMdd. The eight padding zeros keep Substring in range
        /// for short values, but the digits must still form a valid date. For example, 123 becomes
        /// "12300000000", giving year 1230 and month 00, so the constructor throws.
        /// </summary>
        public static System.DateTime DateFromValue(int value)
        {
            var dString = string.Format("{0}00000000", value);
            var year = int.Parse(dString.Substring(0, 4));
            var month = int.Parse(dString.Substring(4, 2));
            var day = int.Parse(dString.Substring(6, 2));
            return new System.DateTime(year, month, day);
        }

        /// <summary>
        /// Compare two values that may or may not be dates
        /// </summary>
        /// <param name="Date1"></param>
        /// <param name="Date2"></param>
        /// <returns>true if they are the same</returns>
        public static bool DateSame(object Date1, object Date2)
        {
            // Null and DBNull become an empty string, so two missing values match and a missing
            // value never matches a date. Only the day is compared.
            string strValue1 = string.Empty;
            string strValue2 = string.Empty;

            if (Date1 != null && Date1 != System.DBNull.Value)
            {
                strValue1 = ToDate(Date1).ToString("yyyyMMdd");
            }

            if (Date2 != null && Date2 != System.DBNull.Value)
            {
                strValue2 = ToDate(Date2).ToString("yyyyMMdd");
            }
            return string.Compare(strValue1, strValue2) == 0;
        }

        /// <summary>
        /// Compare two values that may or may not be dates
        /// </summary>
        /// <param name="Date1"></param>
        /// <param name="Date2"></param>
        /// <returns>true if they are the same</returns>
        public static bool DateTimeSame(object Date1, object Date2)
        {
            // Compared to the second. Values ToDateTime cannot convert, strings included, all
            // become DateTime.MinValue and so match each other.
            string strValue1 = string.Empty;
            string strValue2 = string.Empty;

            if (Date1 != null && Date1 != System.DBNull.Value)
            {
                strValue1 = ToDateTime(Date1).ToString("yyyyMMddHHmmss");
            }

            if (Date2 != null && Date2 != System.DBNull.Value)
            {
                strValue2 = ToDateTime(Date2).ToString("yyyyMMddHHmmss");
            }
            return string.Compare(strValue1, strValue2) == 0;
        }
        /// <summary>
        /// Inverse of DateFromValue. The largest result, 99991231, fits in an int.
        /// </summary>
        public static int DateToValue(System.DateTime value)
        {
            return int.Parse(value.ToString("yyyyMMdd"));
        }

        /// <summary>
        /// Returns null for a missing column. A present column with no value returns DBNull.Value,
        /// so callers can tell the two apart.
        /// </summary>
        public static object GetColumnValue(DataRow dr, string Col)
        {
            if (dr.Table.Columns.Contains(Col))
            {
                return dr[Col];
            }
            return null;
        }

        public static object GetColumnValue(DataRowView dr, string Col)
        {
            if (dr.DataView.Table.Columns.Contains(Col))
            {
                return dr[Col];
            }
            return null;
        }

        /// <summary>
        /// Only int, short and long count. Byte and the unsigned types do not, so ToColor, ToEnum
        /// and ToDateTime skip their number handling.
        /// </summary>
        public static bool IsInt(object Value)
        {
            return (Value is int || Value is short || Value is int || Value is long || Value is long);
        }
        public static bool IsInt(Type Value)
        {
            return (Value == typeof(int) || Value == typeof(short) || Value == typeof(int) || Value == typeof(long) || Value == typeof(long));
        }
        /// <summary>
        /// Only positive int and long are true, so -1 is false. Other values go through their text,
        /// where a first non-blank '0' or '1' decides: "10" is true and "0.5" false. Otherwise
        /// "true" or "false" in any case is accepted. A double 2.0 becomes "2", matches neither and
        /// returns Default.
        /// </summary>
        public static bool ToBool(object Value, bool Default = false)
        {
            if (Value == null || Value == DBNull.Value)
            {
                return Default;
            }

            if (Value is bool || Value is bool)
            {
                return (bool)Value;
            }
            if (Value is long)
            {
                return (long)Value > 0;
            }
            if (Value is int)
            {
                return (int)Value > 0;
            }

            // Convert back to string to handle all string scenarios.
            var tempString = Value.ToString();
            if (tempString == null) return Default;
            var trimString = tempString.Trim();
            if (trimString.Length == 0)
            {
                return Default;
            }
            if (trimString[0] == '0')
            {
                return false;
            }
            if (trimString[0] == '1')
            {
                return true;
            }
            bool answer;
            if (bool.TryParse(tempString, out answer))
            {
                return answer;
            }
            return Default;
        }
        /// <summary>
        /// Numbers are read as ARGB, so alpha comes from the high byte: 255 gives a fully
        /// transparent blue. ToInt first cuts a long to its low 32 bits.
        /// </summary>
        public static Color ToColor(object Value)
        {
            if (Value == null || Value == System.DBNull.Value)
            {
                return System.Drawing.Color.Empty;
            }

            if (Value is Color)
            {
                return (Color)Value;
            }
            if (IsInt(Value))
            {
                return UIntToColor(SafeDataCaster.ToInt(Value, 0));
            }
            return Color.Empty;
        }
        /// <summary>
        /// Null is neither a Color nor a number, so it returns Default.
        /// </summary>
        public static Color ToColor(object Value, Color Default)
        {
            if (Value is Color)
            {
                return (Color)Value;
            }
            if (IsInt(Value))
            {
                return UIntToColor(SafeDataCaster.ToInt(Value, 0));
            }
            return Default;
        }
        /// <summary>
        /// Color.FromArgb(int, int, int) takes red, green, blue, so the low byte becomes red: 255
        /// gives opaque red, 0xFF0000 opaque blue. Alpha is always 255. Non-numbers give
        /// Color.Empty.
        /// </summary>
        public static Color ToColorVB(object Value)
        {
            if (IsInt(Value))
            {
                var value = SafeDataCaster.ToInt(Value, 0);
                var b = (byte)((value));
                var g = (byte)((value >> 8));
                var r = (byte)((value >> 16));
                return Color.FromArgb(b, g, r);
            }
            return Color.Empty;
        }

        public static Date ToDate(object Value)
        {
            var d = ToDateTime(Value);
            return (Date)d;
        }
        /// <summary>
        /// Strings are not parsed: they, null and other types give DateTime.MinValue. Numbers are
        /// read as yyyyMMdd and throw when they do not form a valid date.
        /// </summary>
        public static System.DateTime ToDateTime(object Value)
        {
            if (Value is DateTimeOffset)
            {
                var dto = (DateTimeOffset)Value;
                dto = dto.ToLocalTime(); // sytarexCarTrack dates have been modified to be UTC dates and we want to view them as local dates.
                return dto.DateTime;
            }
            if (Value is System.DateTime)
            {
                return (System.DateTime)Value;
            }
            if (Value is Date)
            {
                return ((Date)Value).ToDateTime();
            }
            if (IsInt(Value))
            {
                return DateFromValue(SafeDataCaster.ToInt(Value, 0));
            }
            return System.DateTime.MinValue;
        }

        /// <summary>
        /// Unlike ToDateTime, a DateTimeOffset comes back unchanged, not shifted to local time. A
        /// DateTime is converted according to its Kind.
        /// </summary>
        public static DateTimeOffset ToDateTimeOffset(object Value)
        {
            if (Value is DateTimeOffset)
            {
                return (DateTimeOffset)Value;
            }
            if (Value is System.DateTime)
            {
                return (DateTimeOffset)(System.DateTime)Value;
            }
            if (Value is Date)
            {
                return (DateTimeOffset)((Date)Value).ToDateTime();
            }
            if (IsInt(Value))
            {
                return (DateTimeOffset)DateFromValue(SafeDataCaster.ToInt(Value, 0));
            }
            return DateTimeOffset.MinValue;
        }


        /// <summary>
        /// Parsing uses the current culture and allows group separators, so under en-US "1,5" reads
        /// as 15. A failed parse gives Default.
        /// </summary>
        public static decimal ToDecimal(object Value, decimal Default = 0)
        {
            if (Value == null || Value == DBNull.Value)
            {
                return Default;
            }

            if (Value is decimal)
            {
                return (decimal)Value;
            }
            try
            {
                if (Value as string == string.Empty) return Default;
                return decimal.Parse(Value.ToString());
            }
            catch { }
            return Default;
        }
        public static double ToDouble(object Value, double Default = 0)
        {
            if (Value == null || Value == DBNull.Value)
            {
                return Default;
            }

            if (Value is double || Value is double)
            {
                return (double)Value;
            }
            try
            {
                if (Value as string == string.Empty) return Default;
                return double.Parse(Value.ToString());
            }
            catch { }
            return Default;
        }

        /// <summary>
        /// Numbers are cast without checking that the enum defines them, so 99 passes through. Text
        /// goes to Enum.TryParse, which matches names case-sensitively and also accepts numeric
        /// text.
        /// </summary>
        public static T ToEnum<T>(object Value, T Default) where T : struct,IConvertible
        {

            if (!typeof(T).IsEnum)
            {
                throw new ArgumentException("T must be enum");
            }

            if (Value is T)
            {
                return (T)Value;
            }
            if (IsInt(Value))
            {
                return (T)(object)SafeDataCaster.ToInt(Value, 0);
            }

            var temp = ToString(Value);
            if (temp == string.Empty)
            {
                return Default;
            }

            T result;
            if (Enum.TryParse<T>(temp, out result))
            {
                return result;
            }
            return Default;
        }

        public static float ToFloat(object Value, float Default = 0)
        {
            if (Value == null || Value == DBNull.Value)
            {
                return Default;
            }
            if (Value is float)
            {
                return (float)Value;
            }
            try
            {
                if (Value as string == string.Empty) return Default;
                return float.Parse(Value.ToString());
            }
            catch { }
            return Default;
        }

        /// <summary>
        /// A long is cut to its low 32 bits: 4294967297 gives 1. Text that is not a whole number,
        /// including "2.5" from a double, gives Default rather than a rounded value.
        /// </summary>
        public static int ToInt(object Value, int Default = 0)
        {
            if (Value == null || Value == DBNull.Value)
            {
                return Default;
            }

            if (Value is int)
            {
                return (int)Value;
            }
            if (Value is short)
            {
                return (short)Value;
            }
            if (Value is int)
            {
                return (int)Value;
            }
            if (Value is long)
            {
                return (int)(long)Value;
            }
            if (Value is long)
            {
                return (int)(long)Value;
            }

            // Second to last chance for ints
            if (Value.GetType().IsEnum)
            {
                return (int)Value;
            }
            if (Value.ToString().Length == 0)
            {
                return Default;
            }
            try
            {
                if (Value as string == string.Empty) return Default;
                return int.Parse(Value.ToString());
            }
            catch { }
            return Default;
        }
        public static long ToLong(object Value, long Default = 0)
        {
            if (Value == null || Value == DBNull.Value)
            {
                return Default;
            }

            if (Value is long)
            {
                return (long)Value;
            }
            if (Value is short)
            {
                return (short)Value;
            }
            try
            {
                if (Value as string == string.Empty) return Default;
                return long.Parse(Value.ToString());
            }
            catch { }
            return Default;
        }

        /// <summary>
        /// Same rules as ToBool, but an unrecognised value returns null unless a Default is given.
        /// </summary>
        public static bool? ToNullableBool(object Value, bool? Default = null)
        {

            if (Value == null || Value == DBNull.Value)
            {
                return Default;
            }

            if (Value is bool || Value is bool)
            {
                return (bool)Value;
            }
            if (Value is long)
            {
                return (long)Value > 0;
            }
            if (Value is int)
            {
                return (int)Value > 0;
            }
            // Convert back to string to handle all string scenarios.
            var tempString = Value.ToString();
            if (tempString == null) return Default;
            var trimString = tempString.Trim();
            if (trimString.Length == 0)
            {
                return Default;
            }
            if (trimString[0] == '0')
            {
                return false;
            }
            if (trimString[0] == '1')
            {
                return true;
            }
            bool answer;
            if (bool.TryParse(tempString, out answer))
            {
                return answer;
            }
            return Default;

        }

        public static decimal? ToNullableDecimal(object Value, decimal? Default = null)
        {
            if (Value == null || Value == DBNull.Value)
            {
                return Default;
            }

            if (Value is decimal?)
            {
                return (decimal?)Value;
            }
            decimal answer;
            if (decimal.TryParse(Value.ToString(), out answer))
            {
                return answer;
            }
            return Default;
        }

        /// <summary>
        /// Wider values are cut to their low 16 bits: 70000 gives 4464.
        /// </summary>
        public static short ToShort(object Value, short Default = 0)
        {
            if (Value == null || Value == DBNull.Value)
            {
                return Default;
            }

            if (Value is int)
            {
                return (short)(int)Value;
            }
            if (Value is short)
            {
                return (short)Value;
            }
            if (Value is int)
            {
                return (short)(int)Value;
            }
            if (Value is long)
            {
                return (short)(long)Value;
            }
            if (Value is long)
            {
                return (short)(long)Value;
            }
            if (Value.ToString().Length == 0)
            {
                return Default;
            }
            try
            {
                if (Value as string == string.Empty)
                 {
                     
                     return Default;
                }
                return short.Parse(Value.ToString());
            }
            catch { }
            return Default;
        }

        public static float ToSingle(object Value, float Default = 0)
        {
            if (Value == null || Value == DBNull.Value)
            {
                return Default;
            }
            if (Value is float)
            {
                return (float)Value;
            }
            try
            {
                if (Value as string == string.Empty) return Default;
                return float.Parse(Value.ToString());
            }
            catch { }
            return Default;
        }

        /// <summary>
        /// Null and DBNull give Default, as does a ToString override that throws.
        /// </summary>
        public static string ToString(object Value, string Default = "")
        {
            if (Value is DBNull || Value == null)
            {
                return Default;
            }
            try
            {
                return Value.ToString();
            }
            catch { }
            return Default;
        }

        /// <summary>
        /// Inverse of ColorToUInt: 0xFF00FF00 gives opaque green.
        /// </summary>
        public static Color UIntToColor(uint color)
        {
            var a = (byte)(color >> 24);
            var r = (byte)(color >> 16);
            var g = (byte)(color >> 8);
            var b = (byte)(color >> 0);
            return Color.FromArgb(a, r, g, b);
        }

        /// <summary>
        /// Each byte cast keeps only the low 8 bits of the shift, so a negative int still carries
        /// its alpha: -16777216 (0xFF000000) gives opaque black.
        /// </summary>
        public static Color UIntToColor(int color)
        {
            var a = (byte)(color >> 24);
            var r = (byte)(color >> 16);
            var g = (byte)(color >> 8);
            var b = (byte)(color >> 0);
            return Color.FromArgb(a, r, g, b);
        }

    }
}
