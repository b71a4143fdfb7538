/// <summary>
/// Hands out increasing 64-bit sequence numbers under a lock. It also carries a capacity and an
/// encoder settings object that it only validates and returns. The counter starts at zero, never
/// wraps, and refuses to go past 2^48 - 1.
/// </summary>
internal sealed class SequenceCounter {
    private readonly int capacity;
    private readonly ISequenceEncoder settings;
    private readonly SyncLock state = new SyncLock();
    private long value;
    internal SequenceCounter(int capacity, ISequenceEncoder settings) {
        // Zero capacity is allowed; only negatives are rejected.
        if (capacity < 0) {
            throw new global::System.ArgumentException(StringTable.Get(-1703178888), StringTable.Get(-1703178995));
        }

        if (settings == null) {
            throw new global::System.ArgumentNullException(StringTable.Get(-1703178982));
        }

        this.capacity = capacity;
        this.settings = settings;
    }

    internal long NextValue() {
        // Both readers lock on this instance, not on the separate state object, so values are
        // handed out one at a time.
        lock (this) {
            // 281474976710656 is 2^48. Once the counter reaches it, every call throws alert 80
            // instead of returning, so the largest value ever returned is 2^48 - 1.
            if (value >= 281474976710656L) {
                throw new AlertException((byte)80);
            }

            return value++;
        }
    }

    internal ISequenceEncoder GetSettings() {
        SequenceCounter counter = this;
        ISequenceEncoder result = counter.settings;
        return result;
    }

    internal int GetCapacity() {
        SequenceCounter counter = this;
        int result = counter.capacity;
        return result;
    }

    internal SyncLock GetState() {
        SequenceCounter counter = this;
        SyncLock result = counter.state;
        return result;
    }

    internal long CurrentValue() {
        lock (this) {
            return value;
        }
    }
}
