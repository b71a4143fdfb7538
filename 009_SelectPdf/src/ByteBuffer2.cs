/// <summary>
/// Owns a byte array of the given size; subclasses define Length, and GetByte throws for an index
/// outside the array.
/// </summary>
internal abstract class ByteBuffer2
{
    internal byte[] buffer;

    public abstract int Length();

    internal ByteBuffer2(int len)
    {
        buffer = new byte[len];
    }

    public virtual byte GetByte(int index)
    {
        return buffer[index];
    }
}
