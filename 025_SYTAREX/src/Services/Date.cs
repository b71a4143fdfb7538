using System;

namespace SYTAREX.Services
{
    /// <summary>
    /// A calendar date without a time of day.
    /// </summary>
    public struct Date
    {
        public DateTime DateTime { get; }

        public Date(DateTime? value)
        {
            DateTime = value.HasValue ? value.Value.Date : DateTime.MinValue;
        }

        public static explicit operator Date(DateTime value) => new Date(value);

        public DateTime ToDateTime() => DateTime;

        public string ToString(string format) => DateTime.ToString(format);

        public string ToShortDateString() => DateTime.ToShortDateString();

        public override string ToString() => ToShortDateString();
    }
}
