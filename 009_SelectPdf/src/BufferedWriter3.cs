/// <summary>
/// Input buffer fed by an OutputSink: TryRefill calls gbu and then gbt, and installs the returned
/// array and length.
/// </summary>
internal sealed class BufferedWriter3 : InputBuffer
{
    protected OutputSink Writer;

    public BufferedWriter3(OutputSink sink)
    {
        // The buffer starts empty until TryRefill runs.
        SetBuffer(null, 0);
        Writer = sink;
    }

    public override void Refill()
    {
    }

    public override bool TryRefill()
    {
        Writer.gbu();
        byte[] data = null;
        uint length = 0u;
        Writer.gbt(out data, out length);
        // Always reports success, whatever the sink returned.
        SetBuffer(data, (int)length);
        return true;
    }

    public override void Skip(int count)
    {
        // The count argument is not used.
        Writer.gbu();
    }

    public override bool ReadSymbol(DecoderContext context, int count)
    {
        Writer.gbu();
        return false;
    }

    public override void Reset()
    {
    }
}
