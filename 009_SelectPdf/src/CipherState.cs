/// <summary>
/// Decrypts a byte stream with a 16-bit running key seeded in the constructor. Each byte is XORed
/// with the key's high byte, then the key is advanced from the encrypted byte. Bytes must therefore
/// pass through DecryptByte in stream order.
/// </summary>
abstract class CipherState
{
    private readonly int index;
    private readonly TokenReader2 owner;
    private ushort register;

    public abstract void ProcessItems();

    public CipherState(TokenReader2 owner, ushort key, int index)
    {
        this.owner = owner;
        register = key;
        this.index = index;
    }

    public int GetIndex()
    {
        return index;
    }

    protected TokenReader2 GetOwner()
    {
        return owner;
    }

    public byte DecryptByte(byte value)
    {
        byte plain = (byte)(value ^ register >> 8);
        register = (ushort)((value + register) * 52845 + 22719);
        return plain;
    }
}
