/*
 * Collects amendment strings under one lock and renders them in insertion order between a fixed
 * header and wrapper strings. A dirty flag records every add or remove. FlushAsync passes the
 * rendered text to the caller's inject delegate only when that flag is set or force is true, and
 * then clears the flag. A shared instance is available through Default.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;

/// <summary>
/// Thread-safe log of amendments that can be flushed to a consumer.
/// </summary>
internal sealed partial class AmendmentLog
{
    /// <summary>
    /// Set by every add or remove and cleared only at the end of FlushAsync.
    /// </summary>
    private bool _updated;
    private int _version;
    private readonly object _lock = new object();
    private readonly List<string> _amendments = new List<string>();

    internal static AmendmentLog Default { get; } = new AmendmentLog();

    public void AddAmendment(string amendment)
    {
        lock (_lock)
        {
            _amendments.Add(amendment);
            _updated = true;
            _version++;
        }
    }

    public void RemoveAmendment(string amendment)
    {
        lock (_lock)
        {
            _amendments.Remove(amendment);
            // Set even when the string was not present. List.Remove drops only the first equal
            // entry, so duplicates need one call each.
            _updated = true;
            _version++;
        }
    }

    public string Summarize()
    {
        string body;
        lock (_lock)
        {
            // Only the concatenation needs the lock, because the surrounding strings are constant.
            body = string.Concat(_amendments.Select(FormatAmendment));
        }
        return StringResolver.Decode(-75655902) + GetHeader() + StringResolver.Decode(-75656479) + body + StringResolver.Decode(-75656567);
    }

    public async Task FlushAsync(Func<string, Task> inject, bool force)
    {
        bool update;
        int version;
        lock (_lock)
        {
            // Non-short-circuit OR of the dirty flag and force, read under the lock.
            update = _updated | force;
            version = _version;
        }

        if (update)
        {
            // If inject throws, control never reaches the reset below, so the flag stays set.
            await inject(Summarize()).ConfigureAwait(false);
        }

        lock (_lock)
        {
            if (_version == version)
            {
                _updated = false;
            }
        }
    }

    private static string GetHeader()
    {
        return StringResolver.Decode(-75656640);
    }
}
