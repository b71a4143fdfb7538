/*
 * Holds a DateTime and a TimeZoneInfo side by side without converting between them, so either can
 * be replaced on its own; the tick accessors read and write only the DateTime.
 */
using System;

/// <summary>A date and time together with its time zone.</summary>
public sealed class ZonedDateTime {
    private DateTime dateTime;
    private TimeZoneInfo timeZone;

    public ZonedDateTime(DateTime dateTime, TimeZoneInfo timeZone) {
        this.dateTime = dateTime;
        this.timeZone = timeZone;
    }

    public DateTime GetDateTime() {
        return dateTime;
    }

    public void SetDateTime(DateTime value) {
        dateTime = value;
    }

    public void SetTimeZone(TimeZoneInfo value) {
        timeZone = value;
    }

    public TimeZoneInfo GetTimeZone() {
        return timeZone;
    }

    public long GetTicks() {
        return dateTime.Ticks;
    }

    public void SetTicks(long ticks) {
        // new DateTime(ticks) has Kind Unspecified, so a Utc or Local kind on the previous value
        // is lost, while the zone is kept.
        dateTime = new DateTime(ticks);
    }
}
