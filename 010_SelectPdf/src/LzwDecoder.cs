/*
 * Decompresses LZW data with codes of 9 to 12 bits, writing each decoded string straight to a
 * stream. Decompress resets the table and the bit reader, then loops over ReadCode. Code 256
 * clears the table, while code 257 or running out of input ends decoding. Any other code emits a
 * table entry and grows the table through AddEntry or StoreEntry. The fields hold all decoder
 * state, so one instance decodes one input at a time. BitMasks must be filled before Decompress
 * runs, because ReadCode indexes it by CodeBits - 9.
 */
using System;
using System.IO;

/// <summary>
/// Decodes LZW compressed data.
/// </summary>
internal sealed class LzwDecoder
{
    #region Fields

    internal byte[][] CodeTable;
    internal byte[] InputData;
    internal Stream OutputStream;
    internal int NextCode;
    internal int CodeBits;
    internal int InputPosition;
    internal int PendingBits;
    internal int BitBuffer;
    internal int BitsInBuffer;
    internal int[] BitMasks;

    #endregion

    #region Methods

    /// <summary>
    /// Decompresses the data into the output stream.
    /// </summary>
    /// <param name="data">The compressed data.</param>
    /// <param name="output">The output stream.</param>
    public void Decompress(byte[] data, Stream output)
    {
        // Input whose first two bytes are 0 then 1 is refused outright; the input also needs at
        // least two bytes, or this check throws IndexOutOfRangeException.
        if (data[0] == 0 && data[1] == 1)
        {
            throw new CryptoException4(StringTable.qdu(-1702931155));
        }
        ResetTable();
        InputData = data;
        OutputStream = output;
        InputPosition = 0;
        PendingBits = 0;
        BitBuffer = 0;
        BitsInBuffer = 0;
        int code;
        int oldCode = 0;
        while ((code = ReadCode()) != 257)
        {
            if (code == 256)
            {
                ResetTable();
                // After a clear, the first code is written out as it is and becomes the previous
                // code without adding an entry, because there is no previous string to extend yet.
                code = ReadCode();
                if (code == 257)
                {
                    break;
                }
                WriteOutput(CodeTable[code]);
                oldCode = code;
            }
            else
            {
                byte[] entry;
                // A known code emits its entry and adds a new entry made of the previous entry
                // plus the first byte of this one.
                if (code < NextCode)
                {
                    entry = CodeTable[code];
                    WriteOutput(entry);
                    AddEntry(CodeTable[oldCode], entry[0]);
                    oldCode = code;
                }
                else
                {
                    // A code not yet in the table can only be the one about to be created: the
                    // previous entry plus its own first byte. For example, a previous entry "ab"
                    // gives "aba", which is emitted and stored.
                    entry = CodeTable[oldCode];
                    entry = AppendByte(entry, entry[0]);
                    WriteOutput(entry);
                    StoreEntry(entry);
                    oldCode = code;
                }
            }
        }
    }

    /// <summary>
    /// Resets the code table to the single byte entries.
    /// </summary>
    public void ResetTable()
    {
        // 8192 slots leave room beyond the 4096 codes that 12 bits can address; slots 256 and 257
        // stay null because they are the clear and end codes.
        CodeTable = new byte[8192][];
        for (int i = 0; i < 256; i++)
        {
            CodeTable[i] = new byte[1];
            CodeTable[i][0] = (byte)i;
        }
        // The first free code is 258, just past the clear and end codes.
        NextCode = 258;
        CodeBits = 9;
    }

    /// <summary>
    /// Writes the bytes to the output stream.
    /// </summary>
    /// <param name="bytes">The bytes.</param>
    public void WriteOutput(byte[] bytes)
    {
        try
        {
            Extensions.WriteAll(OutputStream, bytes);
        }
        catch (IOException e)
        {
            throw new CryptoException4(StringTable.qdu(-1702931252), e);
        }
    }

    /// <summary>
    /// Adds an entry made of the existing bytes and one more byte.
    /// </summary>
    /// <param name="bytes">The existing bytes.</param>
    /// <param name="value">The byte to append.</param>
    public void AddEntry(byte[] bytes, byte value)
    {
        int length = bytes.Length;
        byte[] entry = new byte[length + 1];
        Array.Copy(bytes, 0, entry, 0, length);
        entry[length] = value;
        CodeTable[NextCode++] = entry;
        // The code width grows one code early, at 511, 1023 and 2047, so the next ReadCode already
        // uses the wider width. For example, adding code 510 leaves NextCode at 511, and from then
        // on codes are read with 10 bits.
        if (NextCode == 511)
        {
            CodeBits = 10;
            return;
        }
        if (NextCode == 1023)
        {
            CodeBits = 11;
            return;
        }
        if (NextCode == 2047)
        {
            CodeBits = 12;
        }
    }

    /// <summary>
    /// Stores the entry in the code table.
    /// </summary>
    /// <param name="entry">The entry.</param>
    public void StoreEntry(byte[] entry)
    {
        // Applies the same table growth as AddEntry, for an entry that has already been built.
        CodeTable[NextCode++] = entry;
        if (NextCode == 511)
        {
            CodeBits = 10;
            return;
        }
        if (NextCode == 1023)
        {
            CodeBits = 11;
            return;
        }
        if (NextCode == 2047)
        {
            CodeBits = 12;
        }
    }

    /// <summary>
    /// Returns a copy of the bytes with one more byte appended.
    /// </summary>
    /// <param name="bytes">The bytes.</param>
    /// <param name="value">The byte to append.</param>
    public byte[] AppendByte(byte[] bytes, byte value)
    {
        int length = bytes.Length;
        byte[] result = new byte[length + 1];
        Array.Copy(bytes, 0, result, 0, length);
        result[length] = value;
        return result;
    }

    /// <summary>
    /// Reads the next code; returns the end code when the input is exhausted.
    /// </summary>
    public int ReadCode()
    {
        int code;
        try
        {
            // Each call takes one byte, and a second one if fewer than CodeBits bits are then
            // held; two bytes always supply enough bits for a code of at most 12 bits. For
            // example, an empty buffer with 9-bit codes reads two bytes, takes the top 9 of the 16
            // bits and keeps 7.
            BitBuffer = (BitBuffer << 8) | (InputData[InputPosition++] & 255);
            BitsInBuffer += 8;
            if (BitsInBuffer < CodeBits)
            {
                BitBuffer = (BitBuffer << 8) | (InputData[InputPosition++] & 255);
                BitsInBuffer += 8;
            }
            int value = (BitBuffer >> (BitsInBuffer - CodeBits)) & BitMasks[CodeBits - 9];
            BitsInBuffer -= CodeBits;
            code = value;
        }
        catch (IndexOutOfRangeException)
        {
            // Reading past the end of the input yields the end code 257, so truncated data ends
            // decoding instead of failing.
            code = 257;
        }
        return code;
    }

    #endregion
}
