/// <summary>
/// Base for stream codecs: subclasses supply Reset and Transform and set Finished, which IsFinished
/// reports.
/// </summary>
abstract class StreamCodec
{
    protected bool Finished;

    public abstract void Reset();

    public abstract void Transform(LookupTable[] tables, ref int tableIndex, int tableEnd, byte[][] buffers, ref int bufferIndex, int bufferEnd);

    public bool IsFinished()
    {
        return this.Finished;
    }
}
