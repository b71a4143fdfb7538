using System;
using System.Globalization;

namespace SYTAREX.Services
{
    public enum DistanceUnit { mm, cm, m, IN, ft }

    public enum PressureUnit { kPa, bar, psi }

    /// <summary>
    /// A length kept in millimetres; NaN stands for no value.
    /// </summary>
    public struct Distance
    {
        private readonly decimal? _millimetres;

        public Distance(decimal millimetres)
        {
            _millimetres = millimetres;
        }

        public static Distance AsNaN() => new Distance();

        public bool IsNaN => !_millimetres.HasValue;

        public decimal Millimetres => _millimetres ?? 0;

        /// <summary>
        /// Millimetres in one unit.
        /// </summary>
        public static decimal Factor(DistanceUnit unit)
        {
            switch (unit)
            {
                case DistanceUnit.cm: return 10m;
                case DistanceUnit.m: return 1000m;
                case DistanceUnit.IN: return 25.4m;
                case DistanceUnit.ft: return 304.8m;
                default: return 1m;
            }
        }

        public decimal In(DistanceUnit unit) => Millimetres / Factor(unit);

        /// <summary>
        /// A number of millimetres, or defaultValue when value is none.
        /// </summary>
        public static Distance FromObject(object value, decimal defaultValue = 0) => new Distance(SafeDataCaster.ToDecimal(value, defaultValue));

        /// <summary>
        /// Reads a number given in unit, optionally followed by a unit name ("12.5 in"); false leaves NaN.
        /// </summary>
        public static bool TryParse(string text, DistanceUnit unit, out Distance result)
        {
            result = AsNaN();
            if (string.IsNullOrWhiteSpace(text))
                return false;
            text = text.Trim();
            foreach (DistanceUnit named in Enum.GetValues(typeof(DistanceUnit)))
                if (text.EndsWith(named.ToString(), StringComparison.OrdinalIgnoreCase) && text.Length > named.ToString().Length && !char.IsLetter(text[text.Length - named.ToString().Length - 1]))
                {
                    unit = named;
                    text = text.Substring(0, text.Length - named.ToString().Length).Trim();
                    break;
                }
            if (!decimal.TryParse(text, NumberStyles.Number, CultureInfo.InvariantCulture, out decimal number))
                return false;
            result = new Distance(number * Factor(unit));
            return true;
        }

        /// <summary>
        /// The value in unit, rounded to decimals places, with the unit name: "12.7 mm"; "NA" for NaN.
        /// </summary>
        public string ToString(DistanceUnit unit, int decimals) => IsNaN ? "NA" : Math.Round(In(unit), decimals).ToString("0.############", CultureInfo.InvariantCulture) + " " + unit.ToString().ToLower();

        /// <summary>
        /// Millimetres as invariant text, the form the values are stored in; "NA" for NaN.
        /// </summary>
        public override string ToString() => IsNaN ? "NA" : Millimetres.ToString(CultureInfo.InvariantCulture);
    }

    /// <summary>
    /// A pressure kept in kilopascals.
    /// </summary>
    public struct Pressure
    {
        public decimal KiloPascals { get; }

        public Pressure(decimal kiloPascals)
        {
            KiloPascals = kiloPascals;
        }

        public static explicit operator Pressure(decimal kiloPascals) => new Pressure(kiloPascals);

        public static Pressure FromObject(object value, decimal defaultValue = 0) => new Pressure(SafeDataCaster.ToDecimal(value, defaultValue));

        public override string ToString() => KiloPascals.ToString(CultureInfo.InvariantCulture) + " kPa";
    }
}
