/*
 * Stores a byte blob in a dictionary under key 12 and reads it back by unwrapping the stored
 * bytes. It also reads and writes big numbers on a stream and tests whether a cipher suite number
 * belongs to a fixed set. StoreBlob and ReadBlob share the key, so both must change together.
 */
using System;
using System.Collections;
using System.IO;

internal abstract class BlobCodec
{
    public static void StoreBlob(IDictionary dictionary, byte[] data)
    {
        dictionary[12] = WrapBlob(data);
    }

    public static byte[] ReadBlob(IDictionary dictionary)
    {
        byte[] blob = BinaryIO.ysh(dictionary, 12);
        // A missing entry gives null rather than an exception. A present entry is decoded by
        // ReadStreamBytes.
        return blob == null ? null : ReadStreamBytes(blob);
    }

    public static byte[] WrapBlob(byte[] data)
    {
        if (data == null)
        {
            // A null blob is reported as alert 80, not as an argument error.
            throw new AlertException((byte)80);
        }

        return BinaryIO.ysj(data);
    }

    public static byte[] ReadStreamBytes(byte[] data)
    {
        if (data == null)
        {
            throw new ArgumentNullException("'ticket' cannot be null");
        }

        MemoryStream stream = new MemoryStream(data, false);
        byte[] result = BinaryIO.ysn(stream);
        // The stream is closed after one read, so only the first encoded item in the bytes is
        // returned.
        StreamCloser.rlh(stream);

        return result;
    }

    public static BigNumber ReadPacket(Stream stream)
    {
        // Every number read this way gets sign 1.
        int sign = 1;

        return new BigNumber(sign, BinaryIO.yso(stream));
    }

    public static void WritePacket(BigNumber value, Stream stream)
    {
        BinaryIO.ysi(ModularMath.yen(value), stream);
    }

    public static bool IsTlsCipherSuite(int suite)
    {
        switch (suite)
        {
        // Accepts exactly the nine consecutive values 0xC01A through 0xC022.
        case 0xC01A:
        case 0xC01B:
        case 0xC01C:
        case 0xC01D:
        case 0xC01E:
        case 0xC01F:
        case 0xC020:
        case 0xC021:
        case 0xC022:
            return true;
        default:
            return false;
        }
    }
}
