/*
 * Holds a 32-byte private key, filled from a random source, from a buffer slice or from a stream.
 * Derive builds a SharedSecret from a 32-byte result of KeyHelper.qzh, and Verify throws when the
 * matching qzh check fails.
 */
using System;

/// <summary>
/// A 32 byte private key
/// </summary>
internal sealed class SecretKey2 : AlgorithmCore
{
    public static readonly int KeySize = 32;
    public static readonly int SecretSize = 32;

    private readonly byte[] data = new byte[KeySize];

    public SecretKey2(RandomSource2 random)
        : base(true)
    {
        KeyHelper.qzh(random, data);
    }

    public SecretKey2(byte[] buffer, int offset)
        : base(true)
    {
        Array.Copy(buffer, offset, data, 0, KeySize);
    }

    public SecretKey2(System.IO.Stream input)
        : base(true)
    {
        // The stream must supply exactly 32 bytes; a shorter read throws EndOfStreamException.
        if (KeySize != StreamReader.fnj(input, data))
            throw new System.IO.EndOfStreamException(StringTable.qdu(-1703177069));
    }

    public void CopyTo(byte[] buffer, int offset)
    {
        Array.Copy(data, 0, buffer, offset, KeySize);
    }

    public byte[] ToArray()
    {
        return ArrayUtil.umo(data);
    }

    public SharedSecret Derive()
    {
        byte[] publicKey = new byte[32];
        KeyHelper.qzh(data, 0, publicKey, 0);
        return new SharedSecret(publicKey, 0);
    }

    public void Verify(SharedSecret publicKey, byte[] buffer, int offset)
    {
        byte[] publicBytes = new byte[32];
        publicKey.xbh(publicBytes, 0);
        // A false result is turned into an InvalidOperationException instead of being returned.
        if (!KeyHelper.qzh(data, 0, publicBytes, 0, buffer, offset))
            throw new InvalidOperationException(StringTable.qdu(-1703177147));
    }
}
