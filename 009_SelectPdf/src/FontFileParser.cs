/*
 * Parses a CFF font program held in a byte array into a ModelData. ParseBuffer walks the header
 * and then the Name, Top DICT, String and Global Subr INDEX structures in file order. It then
 * follows the offsets that ParseDict stores to the charset, encoding, CharStrings and local
 * subroutines. All readers share one cursor, position, so each one expects it where the previous
 * one left it, and ParseBuffer resets it before the CharStrings and Private steps. Charstrings and
 * subroutines are collected as byte arrays in blobs, glyph names by character code in glyphNames,
 * and both are handed to fontResult at the end.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

internal sealed class FontFileParser
{
    /// <summary>
    /// Entry count of the CharStrings INDEX, used as the glyph count by the charset, encoding and
    /// charstring readers.
    /// </summary>
    private int glyphCount;
    /// <summary>
    /// Indexed by nibble values 0 to 14 when ReadNumber turns a DICT real into text. Nibble 15 ends
    /// the number and is never looked up.
    /// </summary>
    private char[] nibbleChars;
    private int rosRegistry;
    private int cidFontVersion;
    private int cidFontRevision;
    private int cidFontType;
    private int cidCount;
    private int uidBase;
    private int fdArrayOffset;
    private int fdSelectOffset;
    /// <summary>
    /// Shared byte cursor into the font data. Most readers start at it and leave it at the start of
    /// the next structure, so the call order in ParseBuffer matters.
    /// </summary>
    private int position;
    private string copyright;
    private string fullName;
    private int charsetOffset;
    /// <summary>
    /// Receives the six operands of the first FontMatrix operator seen. ParseDict copies into it
    /// without allocating, so it must already hold at least six elements.
    /// </summary>
    public double[] fontMatrix;
    private int encodingOffset;
    /// <summary>
    /// Set after the first FontMatrix operator, so a later one, such as one in a Font DICT, does
    /// not overwrite the matrix.
    /// </summary>
    internal bool fontMatrixSet;
    private int italicAngle;
    private int charStringsOffset;
    /// <summary>
    /// Set by the ROS operator. Charstrings are then keyed by the decimal charset value instead of
    /// a string lookup, and SetGlyphName skips its TrySetGlyphName call.
    /// </summary>
    internal bool hasPredefinedNames;
    /// <summary>
    /// This field, stringDataBase and stringOffSize hold the String INDEX layout saved by
    /// ReadStringIndex. GetString needs them for every custom SID.
    /// </summary>
    private int stringOffsetsStart;
    private bool flag;
    private int stringDataBase;
    /// <summary>
    /// Charstrings are keyed by glyph name, and subroutines by a decoded prefix plus a zero-based
    /// index. Add throws ArgumentException on a repeated key.
    /// </summary>
    private Dictionary<string, byte[]> blobs;
    private int stringOffSize;
    /// <summary>
    /// Bias chosen by GetSubrBias for the global subroutine count, passed to fontResult as its
    /// count.
    /// </summary>
    public int resourceLimit;
    /// <summary>
    /// Filled with six values by the text scan in ParseBuffer and passed to fontResult. It must
    /// hold six elements before that scan runs.
    /// </summary>
    internal double[] fontBBox;
    internal ModelData fontResult;
    /// <summary>
    /// privateOffset and privateSize come from operator 18. ParseBuffer skips the Private step when
    /// the offset is -1.
    /// </summary>
    private int privateOffset;
    private int privateSize;
    private int defaultWidthX;
    private int nominalWidthX;
    /// <summary>
    /// Takes the four operands of operator 5.
    /// </summary>
    public float[] fontBBoxValues;
    public string[] glyphNames;
    /// <summary>
    /// Size given to glyphNames when it is first allocated. Codes at or beyond it are dropped.
    /// </summary>
    private int glyphNameCapacity;
    private static int[] expertSubsetCharset;
    /// <summary>
    /// Strings for SIDs 0 to 390. GetString reads any SID below 391 from here.
    /// </summary>
    private static string[] standardStrings;
    /// <summary>
    /// ReadCharset returns the three static charsets for charset offsets 0, 1 and 2. They are
    /// indexed by glyph number, so they need an entry for each glyph read.
    /// </summary>
    private static int[] isoAdobeCharset;
    private static int[] expertCharset;
    /// <summary>
    /// Bias for the local subroutine count, set by ReadLocalSubrs.
    /// </summary>
    public int lastCount;

    /// <summary>
    /// Runs the text scan and then the binary walk over the same bytes. Returns fontResult after
    /// giving it the blobs, bounding box values, glyph names and global subroutine bias.
    /// </summary>
    internal ModelData ParseBuffer(byte[] data)
    {
        // The text scan reads the bytes through a StreamReader, which decodes them as UTF-8 unless
        // a byte order mark says otherwise. Only lines that contain the decoded marker are used.
        StreamReader reader = new StreamReader(new MemoryStream(data));

        string line;
        while ((line = reader.ReadLine()) != null)
        {
            if (line.IndexOf(StringResolver.Decode(-75517331)) != -1)
            {
                // Takes the text between the first '[' and the first ']', or failing that between
                // '{' and '}'. With neither bracket, values stays empty.
                string values = string.Empty;
                int start = line.IndexOf('[');
                if (start != -1)
                {
                    int end = line.IndexOf(']');
                    values = line.Substring(start + 1, end - (start + 1));
                }
                else
                {
                    start = line.IndexOf('{');
                    if (start != -1)
                    {
                        int end = line.IndexOf('}');
                        values = line.Substring(start + 1, end - (start + 1));
                    }
                }

                string[] parts =
                    values.Split(new string[] { StringResolver.Decode(-75665965) }, StringSplitOptions.RemoveEmptyEntries);
                for (int k = 0; k < 6; k++)
                {
                    fontBBox[k] = System.Convert.ToDouble(parts[k], System.Globalization.CultureInfo.InvariantCulture);
                }
            }
        }

        // Every INDEX count here is two bytes long and is followed by a one-byte offset size.
        int sizeLength = 2;
        _ = data[0];
        _ = data[1];
        int offSize = 0,
            dataBase = 0,
            count = 0;
        // Byte 2 of the header gives the header size, so the first INDEX, which holds the font
        // names, starts there.
        position = data[2];
        count = 0;
        offSize = 0;
        count = ReadOffset(data, position, sizeLength);
        offSize = data[position + sizeLength];
        position += sizeLength + 1;
        // INDEX offsets count from 1, relative to the byte before the data, and the data starts
        // right after the count + 1 offsets. Example: with position p at the offsets, count 1 and
        // offSize 1, the offsets take bytes p and p+1. dataBase is then p+1, and an offset of 1
        // points at p+2, the first data byte.
        dataBase = position + (count + 1) * offSize - 1;
        // The last offset marks the end of the name data, which is where the Top DICT INDEX
        // begins.
        position = dataBase + ReadOffset(data, position + count * offSize, offSize);
        count = ReadOffset(data, position, sizeLength);
        offSize = data[position + sizeLength];
        position += sizeLength + 1;
        dataBase = position + (count + 1) * offSize - 1;
        int dictStart = 0,
            dictEnd = 0;
        // Only the first Top DICT is used. Its bounds come from the first two offsets.
        dictStart = dataBase + ReadOffset(data, position, offSize);
        dictEnd = dataBase + ReadOffset(data, position + offSize, offSize);
        // position still points at the Top DICT offsets here, which ReadStringIndex needs to find
        // the end of the Top DICT data. It leaves position at the Global Subr INDEX, which
        // ReadGlobalSubrs reads next.
        string[] strings = ReadStringIndex(data, dataBase, offSize, count);
        ReadGlobalSubrs(data);
        // The Top DICT is parsed after the strings are read, so its name operators can index the
        // string array.
        ParseDict(data, dictStart, dictEnd, strings);
        // fdSelectOffset stays set only when the Top DICT held FDSelect. In that case the first
        // Font DICT of the FDArray is parsed too, so its Private operator can set privateOffset
        // and privateSize.
        if (fdSelectOffset != -1)
        {
            int fdPosition = fdArrayOffset;
            count = ReadOffset(data, fdPosition, sizeLength);
            offSize = data[fdPosition + sizeLength];
            fdPosition += sizeLength + 1;
            dataBase = fdPosition + (count + 1) * offSize - 1;
            dictStart = dataBase + ReadOffset(data, fdPosition, offSize);
            dictEnd = dataBase + ReadOffset(data, fdPosition + offSize, offSize);
            ParseDict(data, dictStart, dictEnd, strings);
        }

        position = charStringsOffset;
        glyphCount = ReadOffset(data, position, sizeLength);
        int[] charset = ReadCharset(charsetOffset, glyphCount, charStringsOffset, data);
        ReadEncoding(data, glyphCount, charset);
        // ReadEncoding moves position, so it is reset here. ReadCharStrings expects the
        // CharStrings INDEX at position.
        position = charStringsOffset;
        ReadCharStrings(data, glyphCount, charset);
        if (privateOffset != -1)
        {
            // Any ParseDict run that ends without FDSelect sets fdSelectOffset to -1. So when that
            // was the last dict parsed, every escaped operator in the Private DICT is applied.
            ParseDict(data, privateOffset, privateSize + privateOffset, strings);
            // The local subroutine INDEX is read from the bytes right after the Private DICT.
            position = privateOffset + privateSize;
            int length = 0;
            int subrCount = 0;
            length = data.Length;
            // position + 2 must lie inside data because ReadLocalSubrs reads the offset size byte
            // there. A zero count reads nothing.
            if (position + 2 < length)
            {
                subrCount = ReadOffset(data, position, sizeLength);
                if (subrCount > 0)
                {
                    ReadLocalSubrs(data, subrCount);
                }
            }
        }

        fontResult.SetBlobs(blobs);
        fontResult.SetValues(fontBBox);
        fontResult.SetLabels(glyphNames);
        fontResult.SetCount(resourceLimit);
        return fontResult;
    }

    /// <summary>
    /// Fills glyphNames by character code. The charset gives each glyph's SID, and GetString turns
    /// the SID into a name. Encoding offsets 0 and 1 return at once and leave glyphNames as it is.
    /// </summary>
    private void ReadEncoding(byte[] data, int count, int[] charset)
    {
        bool hasData = data != null;
        if (encodingOffset == 0 || encodingOffset == 1)
        {
            return;
        }

        position = encodingOffset;
        int code = 0;
        string name;
        int format = 0;
        if (hasData)
        {
            // The low seven bits select format 0 or 1. Bit 7 (value 128) says that a supplement
            // table follows. Any other low value skips both tables, but supplements are still
            // read.
            format = data[position++] & 255;
        }

        name = null;
        if ((format & 127) == 0)
        {
            int codeCount = 0;
            if (hasData)
            {
                // Format 0 lists one code per glyph, starting at glyph 1. codeCount is the listed
                // count plus one for glyph 0, capped at the glyph count. With 3 codes, glyphs 1 to
                // 3 get the codes read in turn.
                codeCount = 1 + (data[position++] & 255);
            }

            if (codeCount > count)
            {
                codeCount = count;
            }

            int index;
            for (index = 1; index < codeCount; index++)
            {
                if (hasData)
                {
                    code = data[position++] & 255;
                    name = GetString(data, charset[index], stringOffsetsStart, stringDataBase, stringOffSize);
                }

                SetGlyphName(code, name);
            }
        }
        else if ((format & 127) == 1)
        {
            // Format 1 lists ranges, each a first code and a count of further codes, and glyph
            // numbers continue across ranges from 1. Example: a first range with code 65 and left
            // 2 names glyphs 1, 2 and 3 under codes 65, 66 and 67.
            int rangeCount = 0;
            if (hasData)
            {
                rangeCount = data[position++] & 255;
            }

            int glyph = 1;
            int left = 0;
            for (int range = 0; range < rangeCount; range++)
            {
                if (hasData)
                {
                    code = data[position++] & 255;
                    left = data[position++] & 255;
                }

                for (int step = 0; step <= left && glyph < count; glyph++, code++, step++)
                {
                    if (hasData)
                    {
                        name = GetString(data, charset[glyph], stringOffsetsStart, stringDataBase, stringOffSize);
                    }

                    SetGlyphName(code, name);
                }
            }
        }

        // Each supplement maps one more code to a name given directly as a two-byte SID, so one
        // glyph can be reached through several codes.
        if ((format & 128) != 0)
        {
            int supplementCount = 0;
            if (hasData)
            {
                supplementCount = data[position++] & 255;
            }

            for (int supplement = 0; supplement < supplementCount; supplement++)
            {
                if (hasData)
                {
                    code = data[position++] & 255;
                }

                int sid = 0;
                if (hasData)
                {
                    sid = ReadOffset(data, position, 2);
                }

                position += 2;
                if (hasData)
                {
                    name = GetString(data, sid, stringOffsetsStart, stringDataBase, stringOffSize);
                }

                SetGlyphName(code, name);
            }
        }
    }

    /// <summary>
    /// Allocates glyphNames with glyphNameCapacity entries on first use. A code at or beyond that
    /// size is dropped without error, and a null name clears the slot.
    /// </summary>
    internal void SetGlyphName(int code, string name)
    {
        if (glyphNames == null)
        {
            glyphNames = new string[glyphNameCapacity];
        }

        if (glyphNames.Length > code)
        {
            glyphNames[code] = name;
        }

        if (!hasPredefinedNames)
        {
            TrySetGlyphName(code, name);
        }
    }

    /// <summary>
    /// Writes only into an empty slot, and only a non-null name that does not start with the
    /// decoded prefix. If the array is not yet allocated, it is allocated and the method returns
    /// without storing the name.
    /// </summary>
    public void TrySetGlyphName(int code, string name)
    {
        if (glyphNames == null)
        {
            glyphNames = new string[glyphNameCapacity];
            return;
        }

        if (glyphNames.Length > code && glyphNames[code] == null && name != null && !name.StartsWith(StringResolver.Decode(-75517466)))
        {
            glyphNames[code] = name;
        }
    }

    /// <summary>
    /// Reads size bytes at offset as a big-endian unsigned number; for example, bytes 0x01 0x2C
    /// with size 2 give 300. Bytes past the end of data are skipped rather than read as zero, so a
    /// cut-off value keeps only the bytes that exist.
    /// </summary>
    private int ReadOffset(byte[] data, int offset, int size)
    {
        int value = 0;
        for (int k = 0; k < size; k++)
        {
            if (offset + k < data.Length)
            {
                value = (value << 8) + (data[offset + k] & 255);
            }
        }

        return value;
    }

    /// <summary>
    /// Takes the Top DICT INDEX's dataBase, offSize and count, with position at its offset array,
    /// so the last Top DICT offset locates the String INDEX. Saves that INDEX's layout in the
    /// string fields and leaves position at the end of its data. In the returned array, entry i
    /// from 1 upward holds the string for SID 390 + i.
    /// </summary>
    private string[] ReadStringIndex(byte[] data, int dataBase, int offSize, int count)
    {
        int stringCount = 0;
        bool hasData = data != null;
        if (hasData)
        {
            position = dataBase + ReadOffset(data, position + count * offSize, offSize);
            stringCount = ReadOffset(data, position, 2);
            stringOffSize = data[position + 2];
        }

        position += 3;
        stringOffsetsStart = position;
        stringDataBase = position + (stringCount + 1) * stringOffSize - 1;
        if (hasData)
        {
            position = stringDataBase + ReadOffset(data, position + stringCount * stringOffSize, stringOffSize);
        }

        int[] offsets = new int[stringCount + 2];
        string[] strings = new string[stringCount + 2];
        int offsetPosition = stringOffsetsStart;
        
        int index;
        for (index = 0; index < stringCount + 1; index++)
        {
            if (hasData)
            {
                offsets[index] = ReadOffset(data, offsetPosition, stringOffSize);
            }

            offsetPosition += stringOffSize;
        }

        // The extra slot records the data end relative to stringDataBase. The loop below does not
        // reach it.
        offsets[stringCount + 1] = position - stringDataBase;
        int previous = 0;
        int item;
        // Entry 0 covers the bytes from stringDataBase up to the first offset, normally just one
        // byte, and the last array entry stays null. With offsets 1, 4 and 6, entry 1 takes
        // relative bytes 1 to 3 and entry 2 takes bytes 4 and 5.
        for (item = 0; item < stringCount + 1; item++)
        {
            int stop = offsets[item];
            // An end past the data is clipped. Each byte becomes one char, with no text decoding.
            if (hasData && stringDataBase + stop > data.Length)
            {
                stop = data.Length - stringDataBase;
            }

            StringBuilder builder = new StringBuilder(Math.Max(stop - previous, 0));
            int k;
            for (k = previous; k < stop; k++)
            {
                if (hasData)
                {
                    builder.Append((char)data[stringDataBase + k]);
                }
            }

            strings[item] = builder.ToString();
            previous = offsets[item];
        }

        return strings;
    }

    /// <summary>
    /// Reads the INDEX at position and leaves position after it. Each subroutine is stored in blobs
    /// under the decoded prefix plus its zero-based index, and resourceLimit gets the bias for the
    /// count. With a count of zero, only the three header bytes are passed.
    /// </summary>
    private void ReadGlobalSubrs(byte[] data)
    {
        bool hasData = data != null;
        int offSize = 0;
        int count = 0;
        if (hasData)
        {
            offSize = data[position + 2] & 255;
            count = ReadOffset(data, position, 2);
        }

        position += 3;
        if (count > 0)
        {
            int offsetsStart = position;
            int dataBase = position + (count + 1) * offSize - 1;
            if (hasData)
            {
                position = dataBase + ReadOffset(data, position + count * offSize, offSize);
            }

            int[] offsets = new int[count + 2];
            int offsetPosition = offsetsStart;
            int index;
            for (index = 0; index < count + 1; index++)
            {
                if (hasData)
                {
                    // These offsets are stored as absolute positions in data, unlike those in
                    // ReadStringIndex.
                    offsets[index] = dataBase + ReadOffset(data, offsetPosition, offSize);
                }

                offsetPosition += offSize;
            }

            offsets[count + 1] = position;
            resourceLimit = GetSubrBias(count);
            int previous = offsets[0];
            int subr;
            // Subroutine n spans from offset n to offset n + 1, so the loop starts at 1 and names
            // each blob by subr - 1.
            for (subr = 1; subr < count + 1; subr++)
            {
                MemoryStream buffer = new MemoryStream();
                int k;
                for (k = previous; k < offsets[subr]; k++)
                {
                    if (hasData)
                    {
                        buffer.WriteByte(data[k]);
                    }
                }

                buffer.Close();
                blobs.Add(StringResolver.Decode(-75517454) + (subr - 1).ToString(), buffer.ToArray());
                previous = offsets[subr];
            }
        }
    }

    /// <summary>
    /// Walks the DICT bytes from start up to end. Number bytes push operands, and an operator byte
    /// applies the collected operands to a field and resets the count. Byte 12 escapes to a second
    /// operator byte. At the end fdSelectOffset becomes -1 unless this dict held FDSelect.
    /// </summary>
    private void ParseDict(byte[] data, int start, int end, string[] strings)
    {
        bool hasFdSelect = false;
        bool hasData = data != null;
        int cursor = start;
        int current = 0;
        int operandCount = 0;
        // Operands are kept in a fixed array of 48. More operands before one operator make
        // ReadNumber throw IndexOutOfRangeException.
        double[] operands = new double[48];
        int op;
        while (cursor < end)
        {
            if (hasData)
            {
                current = data[cursor] & 255;
            }

            // Bytes 0 to 27 and 31 are operators. Bytes 28, 29, 30 and 32 to 255 start numbers
            // that ReadNumber decodes.
            if (current <= 27 || current == 31)
            {
                op = current;
                cursor++;
                if (op == 12)
                {
                    if (hasData)
                    {
                        op = data[cursor] & 255;
                    }

                    cursor++;
                    // Once fdSelectOffset is anything but -1, escaped operators other than
                    // FontMatrix, FDArray and FDSelect are ignored. While it is -1, all of them
                    // are applied.
                    if (op == 36 || op == 37 || op == 7 || fdSelectOffset == -1)
                    {
                        switch (op)
                        {
                            case 2:
                            {
                                italicAngle = (int)operands[0];
                                break;
                            }

                            case 7:
                            {
                                if (!fontMatrixSet)
                                {
                                    Array.Copy(operands, 0, fontMatrix, 0, 6);
                                }

                                fontMatrixSet = true;
                                break;
                            }

                            // ROS marks a CID-keyed font, which switches charstring naming to
                            // numbers.
                            case 30:
                            {
                                rosRegistry = (int)operands[0];
                                hasPredefinedNames = true;
                                break;
                            }

                            case 31:
                            {
                                cidFontVersion = (int)operands[0];
                                break;
                            }

                            case 32:
                            {
                                cidFontRevision = (int)operands[0];
                                break;
                            }

                            case 33:
                            {
                                cidFontType = (int)operands[0];
                                break;
                            }

                            case 34:
                            {
                                cidCount = (int)operands[0];
                                break;
                            }

                            case 35:
                            {
                                uidBase = (int)operands[0];
                                break;
                            }

                            case 36:
                            {
                                fdArrayOffset = (int)operands[0];
                                break;
                            }

                            case 37:
                            {
                                fdSelectOffset = (int)operands[0];
                                hasFdSelect = true;
                                break;
                            }

                            case 0:
                            {
                                int sid = (int)operands[0];
                                // SIDs above 390 are shifted down by 390 to index the array from
                                // ReadStringIndex, in which entry 1 is SID 391.
                                if (sid > 390)
                                {
                                    sid -= 390;
                                }

                                copyright = strings[sid];
                                break;
                            }
                        }
                    }
                }
                else
                {
                    switch (op)
                    {
                        case 2:
                        {
                            int sid = (int)operands[0];
                            if (sid > 390)
                            {
                                sid -= 390;
                            }

                            fullName = strings[sid];
                            break;
                        }

                        case 5:
                        {
                            int k;
                            for (k = 0; k < 4; k++)
                            {
                                fontBBoxValues[k] = (float)operands[k];
                            }

                            break;
                        }

                        case 15:
                        {
                            charsetOffset = (int)operands[0];
                            break;
                        }

                        case 16:
                        {
                            encodingOffset = (int)operands[0];
                            break;
                        }

                        case 17:
                        {
                            charStringsOffset = (int)operands[0];
                            break;
                        }

                        case 18:
                        {
                            // Private takes two operands, size first and offset second.
                            privateOffset = (int)operands[1];
                            privateSize = (int)operands[0];
                            break;
                        }

                        case 20:
                        {
                            defaultWidthX = (int)operands[0];
                            break;
                        }

                        case 21:
                        {
                            nominalWidthX = (int)operands[0];
                            break;
                        }
                    }
                }

                // Only the count is reset. Values left in the array from earlier operators stay
                // until they are overwritten.
                operandCount = 0;
            }
            else
            {
                if (hasData)
                {
                    // ReadNumber stores the value at operandCount and returns the cursor just
                    // after the number.
                    cursor = ReadNumber(data, cursor, operands, operandCount, false);
                }

                operandCount++;
            }
        }

        if (!hasFdSelect)
        {
            fdSelectOffset = -1;
        }
    }

    /// <summary>
    /// Decodes one number at offset, writes it to operands[index] and returns the offset after it.
    /// With trace set, fixed-point values and their raw bytes are written to the console.
    /// </summary>
    public int ReadNumber(byte[] data, int offset, double[] operands, int index, bool trace)
    {
        double value = 0.0;
        int first = data[offset] & 255;
        // An operator byte only prints an error and stores 0, without moving offset.
        if (first < 28 | first == 31)
        {
            Console.Error.WriteLine(StringResolver.Decode(-75517553));
        }
        else if (first == 28)
        {
            // Byte 28 takes the next two bytes as a signed 16-bit value, so 28, 0x01, 0x00 gives
            // 256.
            value = (short)((data[offset + 1] << 8) + (data[offset + 2] & 255));
            offset += 3;
        }
        else
        {
            int digits,
                k;
            char[] chars;
            int whole,
                high,
                low;
            // Byte 255 holds a 16.16 fixed-point value. Example: for FF FF FE 80 00, the integer
            // bytes give 65534, which folds to 2, and fraction 0x8000 gives 0.5. With the sign bit
            // set, the result is 0.5 - 2 = -1.5.
            if (first == 255)
            {
                whole = ((data[offset + 1] & 255) << 8) + (data[offset + 2] & 255);
                if (whole > 32768)
                {
                    whole = 65536 - whole;
                }

                double integerPart = whole;
                double fraction = ((data[offset + 3] & 255) << 8) + (data[offset + 4] & 255);
                value = integerPart + fraction / 65536.0;

                if ((data[offset + 1] & 128) != 0)
                {
                    if (trace)
                    {
                        Console.WriteLine(StringResolver.Decode(-75517534) + value.ToString());
                    }

                    value = fraction / 65536.0 - integerPart;
                }

                if (trace)
                {
                    Console.WriteLine(StringResolver.Decode(-75517518) + value.ToString());
                    for (k = 0; k < 5; k++)
                    {
                        Console.WriteLine(
                            k.ToString()
                            + StringResolver.Decode(-75665965)
                            + data[offset + k].ToString()
                            + StringResolver.Decode(-75665965)
                            + (data[offset + k] & 255).ToString()
                            + StringResolver.Decode(-75665965)
                            + (data[offset + k] & 127).ToString()
                        );
                    }
                }

                offset += 5;
            }
            else if (first == 29)
            {
                // Byte 29 takes four bytes as a big-endian 32-bit integer.
                value =
                    ((data[offset + 1] & 255) << 24)
                    + ((data[offset + 2] & 255) << 16)
                    + ((data[offset + 3] & 255) << 8)
                    + (data[offset + 4] & 255);
                offset += 5;
            }
            else if (first == 30)
            {
                // Byte 30 starts a real packed as two nibbles per byte, high nibble first. It ends
                // at nibble 15 or after 64 characters, and offset finishes just past the last byte
                // read.
                offset++;
                chars = new char[65];
                for (digits = 0; digits < 64;)
                {
                    int packed = data[offset++] & 255;
                    high = (packed >> 4) & 15;
                    low = packed & 15;
                    if (high == 15)
                    {
                        break;
                    }

                    chars[digits++] = nibbleChars[high];
                    if (digits == 64)
                    {
                        break;
                    }

                    // After nibble 12, a '-' is inserted following that nibble's character.
                    if (high == 12)
                    {
                        chars[digits++] = '-';
                    }

                    if (digits == 64 || low == 15)
                    {
                        break;
                    }

                    chars[digits++] = nibbleChars[low];
                    if (digits == 64)
                    {
                        break;
                    }

                    if (low == 12)
                    {
                        chars[digits++] = '-';
                    }
                }

                value = (double)System.Convert.ToDouble(new string(chars, 0, digits), System.Globalization.CultureInfo.InvariantCulture);
            }
            else if (first < 247)
            {
                // Bytes 32 to 246 encode b - 139, so 139 gives 0.
                value = first - 139;
                offset++;
            }
            else if (first < 251)
            {
                // Bytes 247 to 250 give (b - 247) * 256 + next byte + 108, so 247, 0 gives 108.
                value = ((first - 247) << 8) + (data[offset + 1] & 255) + 108;
                offset += 2;
            }
            else
            {
                // Bytes 251 to 254 give the negative counterpart, so 251, 0 gives -108.
                value = -((first - 251) << 8) - (data[offset + 1] & 255) - 108;
                offset += 2;
            }
        }

        operands[index] = value;
        return offset;
    }

    /// <summary>
    /// Returns the SID for each glyph number. Offsets 0, 1 and 2 select the shared static charsets;
    /// any other offset is read as a table in which glyph 0 is fixed to SID 0. The cursor argument
    /// is overwritten before use.
    /// </summary>
    private int[] ReadCharset(int offset, int count, int cursor, byte[] data)
    {
        bool hasData = data != null;
        int[] charset;
        if (offset == 0)
        {
            charset = isoAdobeCharset;
        }
        else if (offset == 1)
        {
            charset = expertCharset;
        }
        else if (offset == 2)
        {
            charset = expertSubsetCharset;
        }
        else
        {
            charset = new int[count + 1];
            charset[0] = 0;
            cursor = offset;
            int format = 0,
                glyph,
                k;
            if (hasData)
            {
                format = data[cursor++] & 255;
            }

            // Format 0 gives one two-byte SID per glyph from glyph 1. A format other than 0, 1 or
            // 2 leaves every entry at 0.
            if (format == 0)
            {
                glyph = 1;
                for (; glyph < count; glyph++)
                {
                    if (hasData)
                    {
                        charset[glyph] = ReadOffset(data, cursor, 2);
                    }

                    cursor += 2;
                }
            }
            else if (format == 1)
            {
                // Format 1 ranges are a two-byte first SID plus a one-byte count of further
                // glyphs. Example: with count 5, a range of first 100 and left 3 gives glyphs 1 to
                // 4 the SIDs 100 to 103.
                glyph = 1;
                int first = 0,
                    left = 0;
                while (glyph < count)
                {
                    if (hasData)
                    {
                        first = ReadOffset(data, cursor, 2);
                    }

                    cursor += 2;
                    if (hasData)
                    {
                        left = data[cursor++] & 255;
                    }

                    k = 0;
                    // The loop stops at the array end, so a range longer than the remaining glyphs
                    // is cut short.
                    for (; k <= left && glyph < charset.Length; k++)
                    {
                        charset[glyph++] = first++;
                    }
                }
            }
            else if (format == 2)
            {
                // Format 2 has the same layout as format 1 but with a two-byte count.
                glyph = 1;
                int first = 0,
                    left = 0;
                while (glyph < count)
                {
                    if (hasData)
                    {
                        first = ReadOffset(data, cursor, 2);
                    }

                    cursor += 2;
                    if (hasData)
                    {
                        left = ReadOffset(data, cursor, 2);
                    }

                    cursor += 2;
                    k = 0;
                    for (; k <= left && glyph < charset.Length; k++)
                    {
                        charset[glyph++] = first++;
                    }
                }
            }
        }

        return charset;
    }

    /// <summary>
    /// Chooses the bias from the subroutine count: below 1240 gives 107, below 33900 gives 1131,
    /// and anything higher gives 32768. So 1239 gives 107 and 1240 gives 1131.
    /// </summary>
    private int GetSubrBias(int count)
    {
        int bias;
        if (count < 1240)
        {
            bias = 107;
        }
        else if (count < 33900)
        {
            bias = 1131;
        }
        else
        {
            bias = 32768;
        }

        return bias;
    }

    /// <summary>
    /// Reads the INDEX at position, leaves position after its data, and stores each glyph's bytes
    /// in blobs under the glyph's name.
    /// </summary>
    internal void ReadCharStrings(byte[] data, int count, int[] charset)
    {
        int glyph,
            offSize,
            k;
        int[] offsets;
        bool hasData = data != null;
        offSize = 0;
        if (hasData)
        {
            offSize = data[position + 2];
        }

        position += 3;
        int offsetsStart = position;
        int dataBase = position + (count + 1) * offSize - 1;
        if (hasData)
        {
            position = dataBase + ReadOffset(data, position + count * offSize, offSize);
        }

        offsets = new int[count + 2];
        int offsetPosition = offsetsStart,
            previous,
            index;
        for (index = 0; index < count + 1; index++)
        {
            if (hasData)
            {
                offsets[index] = dataBase + ReadOffset(data, offsetPosition, offSize);
            }

            offsetPosition += offSize;
        }

        offsets[count + 1] = position;
        previous = offsets[0];
        string name;
        name = string.Empty;
        int limit = hasData ? data.Length : 0;
        // Glyph n - 1 spans offsets n - 1 to n. The bounds are clipped to the data, and an
        // inverted span gives an empty array.
        for (glyph = 1; glyph < count + 1; glyph++)
        {
            int start = Math.Max(previous, 0);
            int end = Math.Min(offsets[glyph], limit);
            byte[] charString = new byte[Math.Max(end - start, 0)];
            for (k = start; k < end; k++)
            {
                if (hasData)
                {
                    charString[k - start] = data[k];
                }
            }

            // For CID-keyed fonts the name is the decimal charset value; for other fonts GetString
            // looks the SID up. Without data, the previous name is used again.
            if (hasPredefinedNames)
            {
                name = System.Convert.ToString(charset[glyph - 1]);
            }
            else if (hasData)
            {
                name = GetString(data, charset[glyph - 1], stringOffsetsStart, stringDataBase, stringOffSize);
            }

            // Two glyphs that resolve to the same name make Add throw ArgumentException.
            blobs.Add(name, charString);
            previous = offsets[glyph];
        }
    }

    /// <summary>
    /// SIDs below 391 come from standardStrings. Higher SIDs are read from the String INDEX using
    /// the saved layout; for example, SID 393 uses offsets 2 and 3. The length is clamped to 0 to
    /// 255 and to the end of the data, a start outside the data gives an empty string, and the
    /// bytes are decoded as UTF-8.
    /// </summary>
    private string GetString(byte[] data, int sid, int offsetsStart, int dataBase, int offSize)
    {
        int length;
        string value;
        if (sid < 391)
        {
            value = standardStrings[sid];
        }
        else
        {
            sid -= 391;
            int start = dataBase + ReadOffset(data, offsetsStart + sid * offSize, offSize);
            int end = dataBase + ReadOffset(data, offsetsStart + (sid + 1) * offSize, offSize);
            if ((length = end - start) > 255)
            {
                length = 255;
            }
            else if ((length = end - start) < 0)
            {
                length = 0;
            }

            if (start < 0 || start > data.Length)
            {
                start = data.Length;
                length = 0;
            }
            else if (length > data.Length - start)
            {
                length = data.Length - start;
            }

            value = Encoding.UTF8.GetString(data, start, length);
        }

        return value;
    }

    /// <summary>
    /// Reads the local subroutine INDEX at position and sets lastCount to its bias. Each non-empty
    /// entry is stored in blobs under a second decoded prefix plus its zero-based index.
    /// </summary>
    internal void ReadLocalSubrs(byte[] data, int count)
    {
        int offSize,
            subr,
            length;
        int[] offsets;
        bool hasData = data != null;
        offSize = 0;
        if (hasData)
        {
            offSize = data[position + 2];
        }

        position += 3;
        int offsetsStart = position;
        int offsetPosition,
            index;
        int dataBase = position + (count + 1) * offSize - 1;
        int lastOffset = position + count * offSize;
        if (hasData)
        {
            // If the last offset lies beyond the data, position is set to the final byte instead.
            if (lastOffset < data.Length)
            {
                position = dataBase + ReadOffset(data, lastOffset, offSize);
            }
            else
            {
                position = data.Length - 1;
            }
        }

        offsets = new int[count + 2];
        offsetPosition = offsetsStart;
        for (index = 0; index < count + 1; index++)
        {
            // An offset that does not end before the last byte of the data is left as 0.
            if (hasData && offsetPosition + offSize < data.Length)
            {
                offsets[index] = dataBase + ReadOffset(data, offsetPosition, offSize);
            }

            offsetPosition += offSize;
        }

        offsets[count + 1] = position;
        lastCount = GetSubrBias(count);
        int previous = offsets[0];
        for (subr = 1; subr < count + 1; subr++)
        {
            // An entry is stored only when its start is nonzero and its end is nonzero and within
            // the data. If the check fails, previous is not advanced, so the next entry is
            // measured from the same start.
            if (previous != 0 && offsets[subr] <= data.Length && offsets[subr] >= 0 && offsets[subr] != 0)
            {
                if (hasData)
                {
                    byte[] subrData;
                    length = offsets[subr] - previous;
                    if (length > 0)
                    {
                        subrData = new byte[length];
                        Array.Copy(data, previous, subrData, 0, length);
                        blobs.Add(StringResolver.Decode(-75517439) + (subr - 1).ToString(), subrData);
                    }
                }

                previous = offsets[subr];
            }
        }
    }
}
