/// <summary>
/// Always rejects the call by throwing AlertException with byte 80.
/// </summary>
internal class UnsupportedHandler : IRenderSource
{
    public virtual ISequenceEncoder Invoke(IObjectCodec codec, int offset, int length)
    {
        throw new AlertException((byte)80);
    }
}
