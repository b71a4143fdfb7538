/*
 * Holds a date and time as separate year, month, day, hour, minute, second and sub-second fields
 * plus a time zone, clamping most fields in its setters and rebuilding a ZonedDateTime from them
 * in Kind. Kind is the one path from the fields back to a date value, and CompareTo depends on it.
 * Three change flags record whether the date part, the time part or the zone has been set; both
 * constructors set all three, and no member of this class ever clears them. Month is stored as
 * DateTime numbers it, 1 to 12.
 */
using System;
using System.Xml.Serialization;
using System.Xml.Schema;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Runtime.Serialization;
using System.Security.Permissions;
using System.Security;
using System.Linq;

internal sealed class Timestamp : IDateValue, IComparable
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int year;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int month;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int day;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int hour;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int minute;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int second;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private TimeZoneInfo timeZone;
    /// <summary>
    /// Sub-second part in nanoseconds; the constructors fill it as milliseconds times 1,000,000, so
    /// 999 ms becomes 999,000,000, which still fits in an int.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int fraction;
    /// <summary>
    /// Set by the year, month and day setters and returned by IsValid.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool dateChanged;
    /// <summary>
    /// Set by the hour, minute, second and fraction setters and by the TimeZone setter, and
    /// returned by IsUtc.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool timeChanged;
    /// <summary>
    /// Set only by the constructors and the TimeZone setter; Kind uses it to choose between
    /// timeZone and the local zone, and IsLocal returns it.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool timeZoneChanged;

    #region Constructors

    /// <summary>
    /// Creates a new timestamp value
    /// </summary>
    /// 
    /// <param name="value">
    /// A date and time value with its timezone
    /// </param>
    public Timestamp(ZonedDateTime value)
    {
        // Copies each DateTime field, scaling milliseconds to nanoseconds; Kind reverses that
        // step.
        DateTime dt = value.GetDateTime(); // the original value
        TimeZoneInfo tz = value.GetTimeZone(); // original timezone of value
        year = dt.Year;
        month = dt.Month;
        day = dt.Day;
        hour = dt.Hour;
        minute = dt.Minute;
        second = dt.Second;
        fraction = dt.Millisecond * 1000000;
        timeZone = tz;
        // Because all flags start true, Kind passes the given zone rather than the local one from
        // the start.
        dateChanged = timeChanged = timeZoneChanged = true;
    }

    /// <summary>
    /// Creates a new timestamp value
    /// </summary>
    /// 
    /// <param name="value">
    /// A .Net datetime value
    /// </param>
    /// 
    /// <param name="tz">
    /// Timezone info of <paramref name="value"/>
    /// </param>
    public Timestamp(DateTime value, TimeZoneInfo tz)
    {
        // Uses the same field mapping as the ZonedDateTime constructor, with the zone given
        // separately; the Kind property of the DateTime plays no part.
        year = value.Year;
        month = value.Month;
        day = value.Day;
        hour = value.Hour;
        minute = value.Minute;
        second = value.Second;
        fraction = value.Millisecond * 1000000;
        timeZone = tz;
        dateChanged = timeChanged = timeZoneChanged = true;
    }

    #endregion

    #region Properties

    /// <summary>
    /// The year
    /// </summary>
    public int Year()
    {
        return this.year;
    }

    /// <summary>
    /// Sets the year. Use absolute value <paramref name="value"/>. Values greater
    /// than 9999 are changed to 9999.
    /// </summary>
    public void Year(int value)
    {
        // Example: -2024 becomes 2024, 12000 becomes 9999, and 0 becomes 1.
        this.year = Math.Max(1, Math.Min(Math.Abs(value), 9999)); ;
        this.dateChanged = true;
    }

    /// <summary>
    /// The month
    /// </summary>
    public int Month()
    {
        return this.month;
    }

    /// <summary>
    /// Sets the month. Values less than 1 and greater than 12 are
    /// changed to 1 or 12 appropriately.
    /// </summary>
    /// <param name="value"></param>
    public void Month(int value)
    {
        // Stores the clamped value directly, so 0 becomes 1 and 15 becomes 12; Kind uses it as
        // stored.
        if (value < 1)
            month = 1;
        else if (value > 12)
            month = 12;
        else
            month = value;
        this.dateChanged = true;
    }

    /// <summary>
    /// The day of month (from 1 to 31)
    /// </summary>
    public int Day()
    {
        return this.day;
    }

    /// <summary>
    /// Sets the day. Values less than 1 and greater than 31 are
    /// changed to 1 or 31 appropriately.
    /// </summary>
    public void Day(int value)
    {
        // Nothing checks the length of the month, so 31 is kept for any month, and 0 becomes 1.
        if (value < 1)
            day = 1;
        else if (value > 31)
            day = 31;
        else
            day = value;
        this.dateChanged = true;
    }

    /// <summary>
    /// The hour (from 0 to 23)
    /// </summary>
    public int Hour()
    {
        return this.hour;
    }

    /// <summary>
    /// Sets the hour. Use absolute value <paramref name="value"/>. Values greater
    /// than 23 are changed to 23.
    /// </summary>
    public void Hour(int value)
    {
        // Example: -5 becomes 5 and 30 becomes 23.
        this.hour = Math.Min(Math.Abs(value), 23);
        this.timeChanged = true;
    }

    /// <summary>
    /// The minute (from 0 to 59)
    /// </summary>
    public int Minute()
    {
        return this.minute;
    }

    /// <summary>
    /// Sets the minute. Use absolute value <paramref name="value"/>. Values 
    /// greater than 59 are changed to 59.
    /// </summary>
    public void Minute(int value)
    {
        // Example: -10 becomes 10 and 75 becomes 59.
        this.minute = Math.Min(Math.Abs(value), 59);
        this.timeChanged = true;
    }
    /// <summary>
    /// The second (from 0 to 59)
    /// </summary>
    public int Second()
    {
        return this.second;
    }

    /// <summary>
    /// Sets the second. Use absolute value <paramref name="value"/>. Values 
    /// greater than 59 are changed to 59.
    /// </summary>
    public void Second(int value)
    {
        this.second = Math.Min(Math.Abs(value), 59);
        this.timeChanged = true;
    }

    /// <summary>
    /// The fraction of second in nanoseconds
    /// </summary>
    public int Millisecond()
    {
        // Returns the nanosecond field as stored; Kind divides it by 1,000,000 to get
        // milliseconds.
        return this.fraction;
    }

    /// <summary>
    /// Sets the fraction of second in nanoseconds
    /// </summary>
    public void Millisecond(int value)
    {
        // The value is kept within 0 to 999,999,999, and Kind later divides it by 1,000,000.
        this.fraction = Math.Max(0, Math.Min(value, 999999999));
        this.timeChanged = true;
    }
    #endregion

    #region GenericValue Members

    #region IComparable Members

    /// <summary>
    /// Compares the current instance with another object of the same type.
    /// </summary>
    /// <param name="obj">
    /// An object to compare with this instance.
    /// </param>
    public int CompareTo(object obj)
    {            
        /**
         * Here we compare the epoch times of the two instances
         */
        long cmp = 
            this.Kind().GetTicks() - 
            ((IDateValue)obj).Kind().GetTicks();
        // The cast throws InvalidCastException when obj is not an IDateValue. Ticks come from
        // Kind, which truncates the fraction to whole milliseconds, so two values that differ only
        // below a millisecond reach the fraction comparison below.
        if (cmp != 0)
            return Math.Sign(cmp);

        /**
         * At this point we continue comparing the current instance and 
         * <paramref name="obj"/> in case the time is same.
         */
        cmp = this.fraction - ((IDateValue)obj).Millisecond();
        // Compares this nanosecond field with the other value's Millisecond(), which for another
        // Timestamp is its nanosecond field. Example: 1,500,000 against 1,200,000 gives 1.
        return Math.Sign(cmp);
    }
    #endregion

    #region IDateValue Members

    /// <summary>
    /// Timezone of the value
    /// </summary>
    public TimeZoneInfo TimeZone()
    {
        return this.timeZone;
    }

    /// <summary>
    /// Sets timezone of the value.
    /// </summary>
    public void TimeZone(TimeZoneInfo value)
    {
        // Also marks the time part as changed, and from then on Kind uses this zone instead of the
        // local one.
        this.timeZone = value;
        this.timeChanged = true;
        this.timeZoneChanged = true;
    }

    /// <summary>
    /// True if year, month or day fields have been modified
    /// after serialization.
    /// </summary>
    public bool IsValid()
    {
        // Returns the date flag, which is true from construction on.
        return this.dateChanged;
    }

    /// <summary>
    /// True if hour, minute, second or ticks fields have been 
    /// modified after serialization.
    /// </summary>
    public bool IsUtc()
    {
        return this.timeChanged;
    }

    /// <summary>
    /// True if the timezone has been changed after this value
    /// was created.
    /// </summary>
    public bool IsLocal()
    {
        return this.timeZoneChanged;
    }

    /// <summary>
    /// Converts this value to <see cref="ZonedDateTime"/>.
    /// The value's own timezone is used when it has been set,
    /// otherwise the local timezone.
    /// </summary>
    public ZonedDateTime Kind()
    {
        // Example: a stored month of 3 and a fraction of 250,000,000 give a DateTime in March with
        // 250 ms. The DateTime constructor throws ArgumentOutOfRangeException when the fields form
        // no real date, such as day 31 in a 30-day month.
        return new ZonedDateTime(new DateTime(
            this.year,
            this.month,
            this.day,
            this.hour,
            this.minute,
            this.second,
            this.fraction / 1000000), this.timeZoneChanged ? this.timeZone :
            TimeZoneInfo.Local);
    }

    /// <summary>
    /// Converts this value into string
    /// </summary>
    public string Format()
    {
        // All formatting is handed to Formatter.tef, which receives this instance.
        return Formatter.tef(this);
    }

    /// <summary>
    /// Converts this value into string
    /// </summary>
    public override string ToString()
    {
        return this.Format();
    }
    #endregion

    #endregion
}
