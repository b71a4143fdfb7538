using System;
using SYTAREX.Services;

namespace SYTAREX.Extensions
{
    /// <summary>
    /// Conversions of any value through SafeDataCaster.
    /// </summary>
    public static class ObjectExtensions
    {
        public static float ToFloat(this object value, float Default = 0) => SafeDataCaster.ToFloat(value, Default);
        public static float ToSingle(this object value, float Default = 0) => SafeDataCaster.ToSingle(value, Default);
        public static double ToDouble(this object value, double Default = 0) => SafeDataCaster.ToDouble(value, Default);
        public static decimal ToDecimal(this object value, decimal Default = 0) => SafeDataCaster.ToDecimal(value, Default);
        public static int ToInt(this object value, int Default = 0) => SafeDataCaster.ToInt(value, Default);
        public static short ToShort(this object value, short Default = 0) => SafeDataCaster.ToShort(value, Default);
        public static long ToLong(this object value, long Default = 0) => SafeDataCaster.ToLong(value, Default);
        public static bool ToBool(this object value, bool Default = false) => SafeDataCaster.ToBool(value, Default);

        /// <summary>
        /// Formattable values use format, others their own ToString.
        /// </summary>
        public static string ToString(this object value, string format) => value is IFormattable formattable ? formattable.ToString(format, null) : value.ToString();
    }
}
