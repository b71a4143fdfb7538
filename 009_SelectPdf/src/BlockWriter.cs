/// <summary>
/// Produces pseudo-random bytes by feeding a counter, the state block and the seed through the sink
/// and finishing into the state block, which WriteRange then hands out. WriteBytes and WriteOffset
/// mix extra material into the seed. Every public method that touches the arrays locks on this
/// instance.
/// </summary>
internal sealed class BlockWriter : IStreamWriter
{
    private long stateCounter;
    private long seedCounter;
    private ByteSink sink;
    private byte[] state;
    private byte[] seed;

    internal BlockWriter(ByteSink sink)
    {
        this.sink = sink;
        this.seed = new byte[sink.ReadInt32()];
        this.seedCounter = 1L;
        this.state = new byte[sink.ReadInt32()];
        this.stateCounter = 1L;
    }

    public void WriteBytes(byte[] text)
    {
        lock (this)
        {
            this.Update(text);
            this.Update(this.seed);
            this.Finish(this.seed);
        }
    }

    public void WriteOffset(long path)
    {
        lock (this)
        {
            this.Update(path);
            this.Update(this.seed);
            this.Finish(this.seed);
        }
    }

    public void AppendBytes(byte[] text)
    {
        this.WriteRange(text, 0, text.Length);
    }

    public void WriteRange(byte[] source, int from, int to)
    {
        lock (this)
        {
            int i = 0;
            this.NextState();
            // to acts as a count: with from 2 and to 5, indices 2 through 6 are overwritten. Every
            // call starts a fresh state block, so leftover bytes from an earlier call are never
            // reused.
            int end = from + to;
            int j = from;
            while (j < end)
            {
                if (i == this.state.Length)
                {
                    this.NextState();
                    i = 0;
                }
                source[j] = this.state[i++];
                j++;
            }
        }
    }

    private void NextState()
    {
        long num = this.stateCounter;
        this.stateCounter = num + 1L;
        long blocks = num;
        this.Update(blocks);
        this.Update(this.state);
        this.Update(this.seed);
        this.Finish(this.state);
        // The counter is checked after it is incremented, so the seed is remixed on the ninth call
        // (counter 9 becomes 10), then on the 19th, and so on.
        if (this.stateCounter % 10L == 0L)
        {
            this.Update(this.seed);
            long num2 = this.seedCounter;
            this.seedCounter = num2 + 1L;
            long offset = num2;
            this.Update(offset);
            this.Finish(this.seed);
        }
    }

    private void Update(long value)
    {
        // Little-endian: the lowest byte goes first, eight bytes in all, including the sign bits
        // of negative values.
        ulong val = (ulong)value;
        for (int i = 0; i < 8; i++)
        {
            this.sink.WriteByte((byte)val);
            val = val >> 8;
        }
    }

    private void Update(byte[] v)
    {
        this.sink.WriteBytes(v, 0, v.Length);
    }

    private void Finish(byte[] v)
    {
        this.sink.WriteFrom(v, 0);
    }
}
