/*
 * Holds two conversion settings on a RemoteObjectId: an optional idle time that stays null until
 * set, and a concurrency count that starts at 0; neither setter checks its range.
 */
using System.Runtime.CompilerServices;

#nullable enable

internal sealed class ConcurrencySettings :
    RemoteObjectId
{
    private int? idleTime = null;
    private int concurrency;

    public int? IdleTime
    {
        get
        {
            return this.idleTime;
        }
        set
        {
            this.idleTime = value;
        }
    }

    public int Concurrency
    {
        get
        {
            return this.concurrency;
        }
        set
        {
            this.concurrency = value;
        }
    }
}
