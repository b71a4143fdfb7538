using System;

namespace SYTAREX.Services
{
    /// <summary>
    /// Simple daterange class to provide for desita operations.  It will
    /// swap date fields passed in that are invalid and use them anyway.
    /// </summary>
    public class DateRange
    {
        /// <summary>
        /// Property End.  Gets or sets the End date of this object
        /// </summary>
        public DateTime End { get; set; } = DateTime.Today;
        /// <summary>
        /// Property Start.  Gets or sets the Start date of this object
        /// </summary>
        public DateTime Start { get; set; } = DateTime.Today;

        /// <summary>
        /// Initializes a new instance of DateRange via the default constructor.
        /// </summary>
        public DateRange()
        {
        }

        /// <summary>
        /// Initializes a new instance of DateRange via the overloaded constructor.
        /// </summary>
        /// <param name="start">Start Date to be used for this range</param>
        /// <param name="end">End Date to be used for this range</param>
        public DateRange(DateTime start, DateTime end)
        {
            // Equal dates take the else path, which leaves the same result, so Start <= End always
            // holds after this constructor.
            if (start < end)
            {
                Start = start;
                End = end;
            }
            else
            {
                End = start;
                Start = end;
            }
        }

        /// <summary>
        /// Return a DateRange object of the overlapping dates that occur between 
        /// one DateRange object and another passed in.
        /// </summary>
        /// <param name="range2">DateRange object to compare this DateRange object to.</param>
        /// <returns>DateRange (value or empty)</returns>
        public DateRange And(DateRange range2)
        {
            //If it doesn't overlap return empty object
            if (!Overlaps(range2))
            {
                // No overlap gives a range of MinValue to MinValue. Its Days is 1, not 0, so
                // callers have to check Overlaps themselves.
                return new DateRange(DateTime.MinValue, DateTime.MinValue);
            }

            //otherwise calculate the overlap.
            DateRange range = new DateRange();

            // The overlap is the later start and the earlier end, cut to whole dates. For 3–10 and
            // 5–12 the result is 5–10.
            if (Start.Date >= range2.Start.Date)
            {
                range.Start = Start.Date;
            }
            else
            {
                range.Start = range2.Start.Date;
            }

            if (End.Date <= range2.End.Date)
            {
                range.End = End.Date;
            }
            else
            {
                range.End = range2.End.Date;
            }

            return range;
        }

        /// <summary>
        /// Returns if this DateRange object contains the DataTime object passed in.
        /// </summary>
        /// <param name="date">DataTime object to check for membership in this range</param>
        /// <returns>Boolean (True or False)</returns>
        public bool Contains(DateTime date)
        {
            // Both ends are inclusive and times are compared exactly, so a time later on the End
            // day counts as outside when End is midnight.
            return ((date >= Start) && (date <= End));
        }

        /// <summary>
        /// Returns if this DateRange object and the DateRange object passed in overlap.
        /// </summary>
        /// <param name="range">DataRange object to determine overlap inside this DataRange</param>
        /// <returns>Boolean (True or False)</returns>
        public bool Overlaps(DateRange range)
        {
            // Two ranges that only touch, where one ends on the day the other starts, count as
            // overlapping.
            return (
                (range.Start >= Start && range.Start <= End)
                || (range.End >= Start && range.End <= End)
                || (range.Start <= Start && range.End >= End)
                || (Start <= range.Start && End >= range.End)
            );
        }

        /// <summary>
        /// Returns a integer these number of days between the start and end dates for this range.
        /// This count is given inclusive (inclusive: Value of 3 means 3 days including all of these: demo, demo+1, demo+2)
        /// </summary>
        public int Days
        {
            get
            {
                // Whole days, plus one so both ends count: from the 1st to the 3rd is 3. Part of a
                // day is dropped.
                return (End - Start).Days + 1;
            }
        }
    }
}
