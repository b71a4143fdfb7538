/*
 * Adds calendar helpers to DateTime: packing dates into yyyyMMdd-style numbers, day differences,
 * month and week boundaries, range checks, and conversion between a time of day and a decimal hour
 * count. SetTimeAsNumber also records its input in OperationalContext.OpInfo before rethrowing a
 * failure.
 */
using SYTAREX.Services;
using System;

namespace SYTAREX.Extensions
{
    public static class DateTimeExtensions
    {
        public static int AsDateInt(this DateTime value)
        {
            // Eight digits fit an int; the string goes through SafeDataCaster.ToInt with 0 as the
            // fallback.
            string dtStr = value.ToString("yyyyMMdd");
            return SafeDataCaster.ToInt(dtStr, 0);
        }

        public static long AsInt(this DateTime value)
        {
            // Fourteen digits exceed the int range, hence the long result.
            string dtStr = value.ToString("yyyyMMddHHmmss");
            return SafeDataCaster.ToLong(dtStr, 0);
        }

        public static int DiffDays(this DateTime value1, DateTime value2)
        {
            // The result is positive when value2 is the later day; comparing only the Date parts
            // ignores time of day.
            return (value2.Date - value1.Date).Days;
        }

        public static DateTime FirstDayOfMonth(this DateTime date)
        {
            return new DateTime(date.Year, date.Month, 1);
        }

        public static DateTime FirstDayOfWeek(this DateTime date)
        {
            // Offsets by the days since Monday, where Sunday counts as 6, so any date moves back
            // to its Monday.
            return date.AddDays(-1 * (((int)date.DayOfWeek + 6) % 7));
        }

        public static DateTime Highest(this DateTime date, DateTime thatDate)
        {
            // Building from ticks keeps the instant but leaves Kind as Unspecified.
            return new DateTime(Math.Max(date.Ticks, thatDate.Ticks));
        }

        public static bool IsBetween(this DateTime date, DateTime start, DateTime end, bool inclusive)
        {
            bool retVal = false;
            // Either argument may be the earlier bound, so start and end can come in any order.
            DateTime lowDate = start.Lowest(end);
            DateTime hiDate = start.Highest(end);
            if (inclusive)
            { retVal = date >= lowDate && date <= hiDate; }
            else
            { retVal = date > lowDate && date < hiDate; }
            return retVal;
        }

        public static bool IsEmpty(this DateTime value)
        {
            return value == DateTime.MinValue;
        }

        public static bool IsMin(this DateTime value)
        {
            return value == DateTime.MinValue;
        }

        public static DateTime LastDayOfMonth(this DateTime date)
        {
            // Steps to the first of the next month and back one day, so month length and leap
            // years come from AddMonths; time of day is dropped.
            DateTime result = new DateTime(date.Year, date.Month, 1);
            result = result.AddMonths(1);
            return result.AddDays(-1);
        }

        public static DateTime Lowest(this DateTime date, DateTime thatDate)
        {
            return new DateTime(Math.Min(date.Ticks, thatDate.Ticks));
        }
        public static DateTime PreviousSunday(this DateTime date)
        {
            var result = DateTime.MinValue;
            try
            {
                result = date.Date;
                // DayOfWeek counts Sunday as 0, so a Sunday returns itself; stepping before
                // DateTime.MinValue throws, and the catch returns MinValue.
                result = result.AddDays(-(int)date.DayOfWeek);
            }
            catch
            { result = DateTime.MinValue; }
            return result;
        }
        public static bool SameDay(this DateTime value1, DateTime value2)
        {
            return value1.DiffDays(value2) == 0;
        }

        public static DateTime SetTimeAsNumber(this DateTime value, float time)
        {
            try
            {
                int hour = (int)(Math.Truncate(time));
                // The fraction becomes minutes, so 8.5 gives 8:30; 9.999 rounds to 60 minutes and
                // is clamped to 59, and -1.5 clamps to 0:00.
                int minute = (int)Math.Round((time - hour) * 60);
                if (hour > 23) { hour = 23; }
                if (minute > 59) { minute = 59; }
                if (hour < 0) { hour = 0; }
                if (minute < 0) { minute = 0; }

                return new DateTime(value.Year, value.Month, value.Day, hour, minute, 0);
            }
            catch (Exception ex)
            {
                OperationalContext.OpInfo = $"DateTime.SetTimeAsNumber - time={time}";
                throw ex;
            }

        }

        public static float TimeAsNumber(this DateTime value)
        {
            // Minutes become a fraction of an hour, so 14:45 gives 14.75; seconds are ignored.
            int hour = value.Hour;
            float ratio = (float)value.Minute / ((float)60);
            return hour + ratio;
        }

        public static int WeekOfYear(this DateTime date)
        {
            // Week numbering follows the current culture's week rule and first weekday, so results
            // differ between cultures.
            System.Globalization.DateTimeFormatInfo ci = System.Globalization.DateTimeFormatInfo.CurrentInfo;
            return ci.Calendar.GetWeekOfYear(date, ci.CalendarWeekRule, ci.FirstDayOfWeek);
        }

        public static string YYYYMMDD(this DateTime value)
        {
            return value.ToString("yyyyMMdd");
        }
    }
}
