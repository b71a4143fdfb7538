/// <summary>
/// Decodes an LZW code stream into an output stream. Decompress pulls codes through ReadCode, most
/// significant bits first, starting from the 256 single-byte strings that ResetTable seeds.
/// AddEntry grows the table and widens codes from 9 to 12 bits. The input, output, table and bit
/// state live in fields shared by these calls. Code 256 resets the table, and 257 or the end of
/// input stops decoding. The Compress methods run their input through Decompress and return what it
/// writes.
/// </summary>
internal sealed class LzwCodec : CodecBase
{
    private byte[][] table;
    private byte[] input;
    private System.IO.Stream output;
    private int nextCode;
    private int codeLength;
    private int position;
    private int bitBuffer;
    private int bitCount;
    /// <summary>
    /// Indexed by codeLength - 9: a 9-bit code is masked with 511 and a 12-bit code with 4095.
    /// </summary>
    private int[] codeMasks = { 511, 1023, 2047, 4095 };
    [System.Runtime.CompilerServices.SpecialName]
    public CompressionFormat Method()
    {
        return CompressionFormat.LZW;
    }
    public void Decompress(byte[] data, System.IO.Stream stream)
    {
        if (stream == null)
        {
            throw new System.Exception(StringResolver.Decode(-75901179));
        }
        if (data == null)
        {
            throw new System.Exception(StringResolver.Decode(-75901179));
        }
        input = data;
        output = stream;
        position = 0;
        bitBuffer = 0;
        bitCount = 0;
        ResetTable();
        int code = 0;
        int previous = 0;
        while ((code = ReadCode()) != 257)
        {
            if (code == 256)
            {
                ResetTable();
                // The first code after a clear is written directly and adds no entry, since there
                // is no previous string to extend.
                code = ReadCode();
                if (code == 257)
                {
                    break;
                }
                // After a reset only 0–255 are filled, so a first code of 256 or higher ends
                // decoding.
                if (table[code] == null)
                {
                    break;
                }
                WriteBytes(table[code]);
                previous = code;
            }
            else
            {
                byte[] entry;
                // Known code: write its string, then store the previous string plus this string's
                // first byte; e.g. previous "A" and current "B" add "AB" at nextCode.
                if (code < nextCode)
                {
                    entry = table[code];
                    WriteBytes(entry);
                    AppendByte(table[previous], entry[0]);
                    previous = code;
                }
                else
                {
                    // A code beyond the next free slot can't be resolved, so decoding stops with
                    // whatever was already written.
                    if (code != nextCode)
                    {
                        break;
                    }
                    // The code being defined right now is the previous string plus that string's
                    // own first byte; e.g. previous "AB" gives "ABA".
                    entry = table[previous];
                    entry = ExtendEntry(entry, entry[0]);
                    WriteBytes(entry);
                    AddEntry(entry);
                    previous = code;
                }
            }
        }
    }
    public void ResetTable()
    {
        // 258 is the first free code because 256 and 257 are the control codes.
        table = new byte[8192][];
        for (int index = 0; index < 256; index++)
        {
            table[index] = new byte[1];
            table[index][0] = (byte)index;
        }
        nextCode = 258;
        codeLength = 9;
    }
    public void WriteBytes(byte[] data)
    {
        output.Write(data, 0, data.Length);
    }
    public void AppendByte(byte[] entry, byte value)
    {
        int length = entry.Length;
        byte[] extended = new byte[length + 1];
        System.Array.Copy((System.Array)entry, 0, (System.Array)extended, 0, length);
        extended[length] = value;
        AddEntry(extended);
    }
    public void AddEntry(byte[] entry)
    {
        if (nextCode >= table.Length)
        {
            return;
        }
        table[nextCode] = entry;
        // The width grows one entry early: storing code 510 switches to 10 bits, so the next code
        // is read 10 bits wide although 511 still fits in 9. The same happens at 1022 and 2046.
        if (nextCode == ((1 << 9) - 2))
        {
            codeLength = 10;
        }
        else
        {
            if (nextCode == ((1 << 10) - 2))
            {
                codeLength = 11;
            }
            else
            {
                if (nextCode == ((1 << 11) - 2))
                {
                    codeLength = 12;
                }
            }
        }
        nextCode++;
    }
    public byte[] ExtendEntry(byte[] entry, byte value)
    {
        int length = entry.Length;
        byte[] extended = new byte[length + 1];
        System.Array.Copy((System.Array)entry, 0, (System.Array)extended, 0, length);
        extended[length] = value;
        return extended;
    }
    public int ReadCode()
    {
        if (position >= input.Length)
        {
            return 257;
        }
        bitBuffer = bitBuffer << 8 | input[position++];
        bitCount += 8;
        // Leftover bits plus one byte may fall short of the width; a second byte always suffices,
        // because the width is at most 12 bits.
        if (bitCount < codeLength)
        {
            if (position >= input.Length)
            {
                return 257;
            }
            bitBuffer = bitBuffer << 8 | input[position++];
            bitCount += 8;
        }
        // Takes the codeLength bits just below the unread tail of bitBuffer, and the mask drops
        // older bits shifted above them; e.g. bitCount 16 and width 9 shift right by 7 and mask
        // with 511.
        int code = (bitBuffer >> (bitCount - codeLength)) & codeMasks[codeLength - 9];
        bitCount -= codeLength;
        return code;
    }
    [System.Runtime.CompilerServices.SpecialName]
    public string Label()
    {
        return ((string)null);
    }
    public byte[] DecompressBytes(byte[] data)
    {
        return ((byte[])null);
    }
    public byte[] DecompressString(string text)
    {
        return ((byte[])null);
    }
    public System.IO.Stream DecompressStream(System.IO.Stream stream)
    {
        return ((System.IO.Stream)null);
    }
    public byte[] CompressString(string text)
    {
        byte[] result;
        byte[] data = System.Text.Encoding.ASCII.GetBytes(text);
        System.IO.MemoryStream stream = new System.IO.MemoryStream();
        Decompress(data, (System.IO.Stream)stream);
        result = new byte[stream.Length];
        stream.Position = 0;
        stream.Read(result, 0, (int)stream.Length);
        return result;
    }
    public byte[] CompressBytes(byte[] data)
    {
        System.IO.MemoryStream stream = new System.IO.MemoryStream();
        Decompress(data, (System.IO.Stream)stream);
        byte[] result = new byte[stream.Length];
        stream.Position = 0;
        stream.Read(result, 0, (int)stream.Length);
        return result;
    }
    public System.IO.Stream CompressStream(System.IO.Stream source)
    {
        System.IO.MemoryStream stream = new System.IO.MemoryStream();
        byte[] data = new byte[source.Length];
        source.Position = 0;
        source.Read(data, 0, (int)source.Length);
        Decompress(data, (System.IO.Stream)stream);
        return stream;
    }
}
