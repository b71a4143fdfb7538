/*
 * Holds an object identifier as dotted text and converts between that text and its compact ASN.1
 * byte form. The first two arcs merge into 40*first+second. Each arc is written base-128 with the
 * high-order group first, and every byte but the last has its top bit set. Built from text, it
 * encodes on demand for WriteTo (tag 6) or Encode. Built from bytes, it decodes them to text at
 * once and keeps a copy of the input.
 */
using System;
using System.IO;
using System.Text;

sealed class ObjectIdentifierValue : EncodedValue
{
    private string identifier;
    private byte[] rawBytes;
    private char separator = '.';

    public ObjectIdentifierValue(string identifier) : base(DataKind.ObjectIdentifier)
    {
        // Both null and empty input throw ArgumentNullException.
        if (string.IsNullOrEmpty(identifier))
        {
            throw new ArgumentNullException(StringResolver.Decode(-75586533));
        }
        this.identifier = identifier;
    }

    public ObjectIdentifierValue(byte[] bytes) : base(DataKind.ObjectIdentifier)
    {
        identifier = DecodeIdentifier(bytes);
        // A copy is kept so later changes to the caller's array don't reach GetRawBytes. The
        // string constructor leaves this null.
        rawBytes = bytes == null ? null : (byte[])bytes.Clone();
    }

    public ObjectIdentifierValue AsObjectIdentifier(object value)
    {
        return (ObjectIdentifierValue)value;
    }

    internal byte[] GetRawBytes()
    {
        return rawBytes;
    }

    private byte[] EncodeContents()
    {
        // At least two arcs are required, because parts[1] is read unconditionally.
        string[] parts = identifier.Split(new char[] { separator });
        int first = int.Parse(parts[0]);
        int second = int.Parse(parts[1]);
        MemoryStream stream = new MemoryStream();
        // For example, "2.5.4" merges its first two arcs into 2*40+5 = 85, which is the single
        // byte 0x55.
        WriteSubidentifier((long)(first * 40 + second), stream);
        for (int k = 2; k < parts.Length; k++)
        {
            string part = parts[k];
            // Up to 17 digits always fits in a long; longer arcs go through the BigInteger
            // overload.
            if (part.Length < 18)
            {
                WriteSubidentifier(long.Parse(part), stream);
            }
            else
            {
                WriteSubidentifier(part, stream);
            }
        }
        byte[] result = stream.ToArray();
        stream.Dispose();
        return result;
    }

    private void WriteSubidentifier(long value, Stream stream)
    {
        // The thresholds are 2^7, 2^14, … 2^56, and each passed threshold adds one higher group
        // written first. For example, 840 gives (840>>7)|128 = 0x86, then 840&127 = 0x48; the byte
        // cast drops bits above each shifted group.
        if (value >= 128L)
        {
            if (value >= 16384L)
            {
                if (value >= 2097152L)
                {
                    if (value >= 268435456L)
                    {
                        if (value >= 34359738368L)
                        {
                            if (value >= 4398046511104L)
                            {
                                if (value >= 562949953421312L)
                                {
                                    if (value >= 72057594037927936L)
                                    {
                                        stream.WriteByte((byte)(value >> 56 | 128L));
                                    }
                                    stream.WriteByte((byte)(value >> 49 | 128L));
                                }
                                stream.WriteByte((byte)(value >> 42 | 128L));
                            }
                            stream.WriteByte((byte)(value >> 35 | 128L));
                        }
                        stream.WriteByte((byte)(value >> 28 | 128L));
                    }
                    stream.WriteByte((byte)(value >> 21 | 128L));
                }
                stream.WriteByte((byte)(value >> 14 | 128L));
            }
            stream.WriteByte((byte)(value >> 7 | 128L));
        }
        stream.WriteByte((byte)(value & 127L));
    }

    private void WriteSubidentifier(string value, Stream stream)
    {
        System.Numerics.BigInteger number = System.Numerics.BigInteger.Parse(value);
        int bitLength = 0;
        for (System.Numerics.BigInteger rest = number; rest > 0; rest >>= 1)
        {
            bitLength++;
        }
        // The byte count is the bit length divided by 7, rounded up. An arc of zero has no bits
        // and is written as the single byte 0.
        int count = (bitLength + 6) / 7;
        if (count == 0)
        {
            stream.WriteByte((byte)0);
            return;
        }
        byte[] bytes = new byte[count];
        // Bytes are filled from the end, so the lowest 7 bits land last. Every byte gets the top
        // bit, which is then cleared on the final byte to mark the end of the arc.
        for (int k = count - 1; k >= 0; k--)
        {
            bytes[k] = (byte)((int)(number & 127) | 128);
            number >>= 7;
        }
        bytes[count - 1] &= 127;
        stream.Write(bytes, 0, bytes.Length);
    }

    internal byte[] GetEncodedBytes()
    {
        return Encode(EncodeContents());
    }

    internal override void WriteTo(TlvWriter writer)
    {
        // Tag 6 is the ASN.1 OBJECT IDENTIFIER tag; the contents are the same bytes
        // GetEncodedBytes wraps.
        writer.WriteBytes(6, EncodeContents());
    }

    private string DecodeIdentifier(byte[] bytes)
    {
        StringBuilder builder = new StringBuilder();
        long value = 0L;
        System.Numerics.BigInteger bigValue = System.Numerics.BigInteger.Zero;
        bool big = false;
        bool first = true;
        for (int k = 0; k != bytes.Length; k++)
        {
            int b = bytes[k];
            // Once value reaches 2^55, another 7-bit shift could overflow a long, so the rest of
            // that arc is gathered in a BigInteger, and value is reset at the arc's last byte.
            if (value >= 36028797018963968L)
            {
                if (!big)
                {
                    bigValue = value;
                    big = true;
                }
                bigValue = bigValue * 128 + (b & 127);
                if ((b & 128) == 0)
                {
                    if (first)
                    {
                        builder.Append('2');
                        bigValue -= 80;
                        first = false;
                    }
                    builder.Append('.');
                    builder.Append(bigValue.ToString());
                    big = false;
                    value = 0L;
                }
                continue;
            }
            if (value < 36028797018963968L)
            {
                value = value * 128L + (b & 127);
                if ((b & 128) == 0)
                {
                    if (first)
                    {
                        // The first arc is split back out: below 40 gives 0, 40 to 79 gives 1, and
                        // anything higher gives 2, with the remainder as the second arc. For
                        // example, 85 becomes "2" and then ".5".
                        switch ((int)value / 40)
                        {
                            case 0:
                                builder.Append('0');
                                break;
                            case 1:
                                builder.Append('1');
                                value -= 40L;
                                break;
                            default:
                                builder.Append('2');
                                value -= 80L;
                                break;
                        }
                        first = false;
                    }
                    builder.Append('.');
                    builder.Append(value);
                    value = 0L;
                }
            }
        }
        return builder.ToString();
    }
}
