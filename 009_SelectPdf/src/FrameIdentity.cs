/*
 * Holds a fixed id and source, and maps frames to id strings. The constructor registers its own
 * frame at once. Entries live in a ConditionalWeakTable, so they do not keep a frame alive and
 * disappear once the frame is collected.
 */
using System.Runtime.CompilerServices;

internal sealed class FrameIdentity
{
    internal FrameIdentity(eaw frame, string id, string source)
    {
        this.id = id;
        this.source = source;
        RegisterFrame(frame, id);
    }

    internal string Id
    {
        get
        {
            return this.id;
        }
    }

    internal string Source
    {
        get
        {
            return this.source;
        }
    }

    /// <summary>
    /// Returns null for a frame that was never registered or whose entry is gone.
    /// </summary>
    internal string GetIdForFrame(eaw frame)
    {
        StrongBox<string> strongBox;
        if (this._frameToId.TryGetValue(frame, out strongBox))
        {
            return strongBox.Value;
        }
        return null;
    }

    internal void RegisterFrame(eaw frame, string frameId)
    {
        // ConditionalWeakTable.Add throws on an existing key, so removing first lets
        // re-registration replace the old id.
        this._frameToId.Remove(frame);
        this._frameToId.Add(frame, new StrongBox<string>(frameId));
    }

    private readonly string id;

    private readonly string source;

    private readonly ConditionalWeakTable<eaw, StrongBox<string>> _frameToId = new ConditionalWeakTable<eaw, StrongBox<string>>();
}
