/// <summary>
/// Holds an optional idle time, null until set, and a concurrency count that starts at zero;
/// neither setter checks its value.
/// </summary>
internal sealed class ThreadSettings : SettingsBase
{
    private int? idleTime = null;
    private int concurrency;

    public int? IdleTime
    {
        get
        {
            return idleTime;
        }

        set
        {
            idleTime = value;
        }
    }

    public int Concurrency
    {
        get
        {
            return concurrency;
        }

        set
        {
            concurrency = value;
        }
    }
}
