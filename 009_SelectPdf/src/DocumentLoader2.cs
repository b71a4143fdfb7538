/*
 * Parses a segmented black-and-white image stream. Load builds a BitReader6 over the bytes and
 * settles the file-level flags. It then builds a HuffmanDecoder, BlobTable and LzmaDecoder from
 * that reader in a fixed order, and ReadItems reads segment headers one after another, creating
 * one builder object per segment type. Each builder is constructed with this loader, whose read
 * methods (ReadInt, ReadIntAt, ReadShort, ReadShortBlock, WriteInt) and lookups (FindItemByKey,
 * FindTypedItem, FindObjectById) expose the shared reader and lists. Reset clears the flags and
 * both lists at the start of every Load, so one loader handles one stream at a time.
 */
using System;
using System.Collections;

internal sealed partial class DocumentLoader2
{
    /// <summary>
    /// Images registered through AddObject; searched by FindObjectById and emptied by Reset.
    /// </summary>
    private IList bitImages = new global::System.Collections.Generic.List<object>();
    private LzmaDecoder rootNode;
    private byte[] sourceBytes;
    private HuffmanDecoder symbolTable;
    private BlobTable blobTable;
    /// <summary>
    /// Stays -1 unless Load takes the branch where zgu() is false, which sets 1; Reset restores -1.
    /// </summary>
    private int version = -1;
    private bool compact;
    /// <summary>
    /// When true, items are initialized only after the whole item list has been read, not as each
    /// header is read.
    /// </summary>
    private bool deferred;
    private BitReader6 reader;
    /// <summary>
    /// Items in stream order, including null entries for segment codes that get no builder.
    /// </summary>
    private IList items = new global::System.Collections.Generic.List<object>();
    private ArrayAllocator allocator = new ArrayAllocator();
    /// <summary>
    /// Byte length of the buffer behind the current reader; CreateReader updates it, and
    /// ReadDepthAndGlyphIds uses it to bound a long-form depth.
    /// </summary>
    private int dataLength;
    public DocumentLoader2()
    {
    }

    internal LzmaDecoder GetRootNode()
    {
        return rootNode;
    }

    internal HuffmanDecoder GetSymbolTable()
    {
        return symbolTable;
    }

    internal BlobTable GetBlobTable()
    {
        return blobTable;
    }

    internal void AddObject(BitImage image)
    {
        bitImages.Add(image);
    }

    internal void FinishReading()
    {
        reader.AlignToByte();
    }

    internal void Load(byte[] data)
    {
        reader = CreateReader(data);
        Reset();
        // When zgu() returns false, the stream is read with fixed settings: compact, not deferred,
        // version 1.
        if (!zgu())
        {
            compact = true;
            deferred = false;
            version = 1;
            // Bytes supplied through SetSourceBytes are read first: their tables and items, and
            // then the reader points back at data. Items is not cleared in between, so items from
            // both buffers accumulate, and the tables built from data below replace the ones built
            // from the source.
            if (sourceBytes != null)
            {
                reader = CreateReader(sourceBytes);
                symbolTable = new HuffmanDecoder(reader);
                blobTable = new BlobTable(reader);
                rootNode = new LzmaDecoder(reader);
                ReadItems();
                reader = CreateReader(data);
            }
            else
            {
                // With no source bytes, the reader moves back 8 positions before the tables are
                // read.
                reader.Skip(-8);
            }
        }
        else
        {
            // Otherwise one flag byte decides the deferred and compact settings.
            ReadFileFlags();
        }
        // In every branch the three tables are built from the current reader in this order, before
        // any segment header is read.
        symbolTable = new HuffmanDecoder(reader);
        blobTable = new BlobTable(reader);
        rootNode = new LzmaDecoder(reader);
        ReadItems();
    }

    /// <summary>
    /// Every reader switch goes through here, so dataLength always matches the buffer being read.
    /// </summary>
    private BitReader6 CreateReader(byte[] bytes)
    {
        dataLength = bytes.Length;
        return new BitReader6(bytes);
    }

    /// <summary>
    /// Linear scan that returns the first image whose Marker equals id, or null.
    /// </summary>
    internal BitImage FindObjectById(int id)
    {
        for (int i = 0; i < bitImages.Count; i++)
        {
            BitImage image = (BitImage)bitImages[i];
            if (image.Marker == id)
            {
                return image;
            }
        }
        return null;
    }

    /// <summary>
    /// Returns the first item whose header has code unit 48 and a line count equal to key.
    /// ReadItems builds code 48 as CipherSession, which makes the cast hold.
    /// </summary>
    internal CipherSession FindTypedItem(int key)
    {
        for (int i = 0; i < items.Count; i++)
        {
            ArrangementBase item = (ArrangementBase)items[i];
            if (item == null)
            {
                continue;
            }
            GlyphFlags header = item.aghp;
            if (header.GetCodeUnit() == 48 && header.GetLineCount() == key)
            {
                return (CipherSession)item;
            }
        }
        return null;
    }

    /// <summary>
    /// Matches on the header's start offset, the first field ReadHeader reads for each segment;
    /// returns the first match or null.
    /// </summary>
    internal ArrangementBase FindItemByKey(int key)
    {
        for (int i = 0; i < items.Count; i++)
        {
            ArrangementBase item = (ArrangementBase)items[i];
            if (item != null && item.aghp.GetStartOffset() == key)
            {
                return item;
            }
        }
        return null;
    }

    /// <summary>
    /// Reads four units into a buffer and combines them with allocator.agdd, the same way the other
    /// four-unit header fields are read.
    /// </summary>
    private int ReadFourByteInt()
    {
        short[] array = new short[4];
        reader.ReadBytesInto(array);
        return allocator.agdd(array);
    }

    /// <summary>
    /// Looks up the code-48 item keyed 1 through FindTypedItem and returns its cipher as a
    /// BitImage.
    /// </summary>
    internal BitImage GetFirstObject(int index)
    {
        return (BitImage)FindTypedItem(1).GetCipher();
    }

    /// <summary>
    /// When header.IsItalic() is true, the line count is four units combined by agdd; otherwise it
    /// is a single byte.
    /// </summary>
    private void ReadLineCount(GlyphFlags header)
    {
        int value;
        if (header.IsItalic())
        {
            short[] array = new short[4];
            reader.ReadBytesInto(array);
            value = allocator.agdd(array);
        }
        else
        {
            value = reader.ReadByte();
        }
        header.SetLineCount(value);
    }

    /// <summary>
    /// Reads GetDepth() entries, with a width set by the start offset already read: up to 256 takes
    /// one byte, up to 65536 two units via agde, and anything larger four units via agdd. For
    /// example, start offset 1000 reads each entry as two units, and depth 0 gives an empty array.
    /// </summary>
    private void ReadClusters(GlyphFlags header)
    {
        int num = header.GetDepth();
        int[] array = new int[num];
        int num2 = header.GetStartOffset();
        int num3;
        int num4;
        int num5;
        if (num2 <= 256)
        {
            for (num3 = 0; num3 < num; num3++)
            {
                array[num3] = (int)reader.ReadByte();
            }
        }
        else if (num2 <= 65536)
        {
            short[] array2 = new short[2];
            for (num4 = 0; num4 < num; num4++)
            {
                reader.ReadBytesInto(array2);
                array[num4] = allocator.agde(array2);
            }
        }
        else
        {
            short[] array3 = new short[4];
            for (num5 = 0; num5 < num; num5++)
            {
                reader.ReadBytesInto(array3);
                array[num5] = allocator.agdd(array3);
            }
        }
        header.SetCluster(array);
    }

    private void ReadMaxWidth(GlyphFlags header)
    {
        short[] array = new short[4];
        reader.ReadBytesInto(array);
        int num = allocator.agdd(array);
        header.SetMaxWidth(num);
    }

    private void ReadFlags(GlyphFlags header)
    {
        short value = reader.ReadByte();
        header.ApplyFlags(value);
    }

    private void ReadStartOffset(GlyphFlags header)
    {
        short[] array = new short[4];
        reader.ReadBytesInto(array);
        int num = allocator.agdd(array);
        header.SetStartOffset(num);
    }

    private void ReadDepthAndGlyphIds(GlyphFlags header)
    {
        short num = reader.ReadByte();
        // The top three bits (mask 224) give the short-form depth, 0 to 7; the low five bits are
        // kept in num3.
        int num2 = (int)(num & 224) >> 5;
        short[] array = null;
        short num3 = (short)(num & 31);
        // Depths 0 to 4 store the five low bits as the single glyph id. Depths 5 and 6 match
        // neither branch and leave the ids null.
        if (num2 <= 4)
        {
            array = new short[]
            {
                num3
            };
        }
        else if (num2 == 7)
        {
            short[] array2 = new short[4];
            array2[0] = num3;
            for (int i = 1; i < 4; i++)
            {
                array2[i] = reader.ReadByte();
            }
            // Depth 7 is the long form: num3 plus three more bytes make the real depth, which must
            // lie between 0 and the buffer length.
            num2 = allocator.agdd(array2);
            if (num2 < 0 || num2 > dataLength)
            {
                throw new InvalidOperationException("Invalid segment header.");
            }
            // ceil(4 + (d+1)/8) - 4 equals ceil((d+1)/8). For example, d = 10 reads 2 entries and
            // d = 7 reads 1.
            array = new short[(int)Math.Ceiling(4.0 + (double)(num2 + 1) / 8.0) - 4];
            reader.ReadBytesInto(array);
        }
        header.SetDepth(num2);
        header.SetGlyphIds(array);
    }

    /// <summary>
    /// Moves the shared reader by count positions through Skip; nothing is written.
    /// </summary>
    internal void WriteInt(int count)
    {
        reader.Skip(count);
    }

    /// <summary>
    /// These read methods advance the same reader position that Load and ReadItems use, so items
    /// calling them move the header cursor too.
    /// </summary>
    internal int ReadInt()
    {
        return reader.ReadBit();
    }

    internal int ReadIntAt(int count)
    {
        return reader.ReadBits(count);
    }

    internal short ReadShort()
    {
        return reader.ReadByte();
    }

    internal void ReadShortBlock(short[] buffer)
    {
        reader.ReadBytesInto(buffer);
    }

    /// <summary>
    /// Reads fields in stream order: start offset, flags, depth with glyph ids, clusters, line
    /// count, then max width unless the code unit is 51. Clusters must follow the start offset and
    /// depth, because their width and count come from those two values.
    /// </summary>
    private void ReadHeader(GlyphFlags header)
    {
        ReadStartOffset(header);
        ReadFlags(header);
        ReadDepthAndGlyphIds(header);
        ReadClusters(header);
        ReadLineCount(header);
        if (header.GetCodeUnit() != 51)
        {
            ReadMaxWidth(header);
        }
    }

    private void ReadItems()
    {
        bool flag = false;
        // The loop stops at the end of the reader or after a code 51 header.
        while (!reader.IsAtEnd() && !flag)
        {
            GlyphFlags header = new GlyphFlags();
            ReadHeader(header);
            ArrangementBase item = null;
            int num = header.GetCodeUnit();
            int[] array = header.GetCluster();
            int num2 = header.GetDepth();
            // The code unit chooses the builder. Codes 6/7, 22/23, 38/39 and 42/43 each get the
            // same builder with a true flag, while 4, 20, 36 and 40 pass false; the IndexedSegment
            // codes also receive the clusters and depth.
            switch (num)
            {
                case 0:
                    item = new ScanDecoder2(this);
                    item.aghp = header;
                    break;
                case 4:
                    item = new PageBuilder(this, false);
                    item.aghp = header;
                    break;
                case 5:
                    break;
                case 6:
                    item = new PageBuilder(this, true);
                    item.aghp = header;
                    break;
                case 7:
                    item = new PageBuilder(this, true);
                    item.aghp = header;
                    break;
                case 16:
                    item = new TiledStripBuilder(this);
                    item.aghp = header;
                    break;
                default:
                    switch (num)
                    {
                        case 20:
                            item = new QrCodeWriter(this, false);
                            item.aghp = header;
                            break;
                        default:
                            switch (num)
                            {
                                case 22:
                                    item = new QrCodeWriter(this, true);
                                    item.aghp = header;
                                    break;
                                case 23:
                                    item = new QrCodeWriter(this, true);
                                    item.aghp = header;
                                    break;
                                default:
                                    if (num != 36)
                                    {
                                        switch (num)
                                        {
                                            case 38:
                                                item = new BlockEncoder(this, true);
                                                item.aghp = header;
                                                break;
                                            case 39:
                                                item = new BlockEncoder(this, true);
                                                item.aghp = header;
                                                break;
                                            default:
                                                if (num == 40)
                                                {
                                                    item = new IndexedSegment(this, false, array, num2);
                                                    item.aghp = header;
                                                }
                                                else
                                                {
                                                    switch (num)
                                                    {
                                                        case 42:
                                                            item = new IndexedSegment(this, true, array, num2);
                                                            item.aghp = header;
                                                            break;
                                                        case 43:
                                                            item = new IndexedSegment(this, true, array, num2);
                                                            item.aghp = header;
                                                            break;
                                                        default:
                                                            if (num == 48)
                                                            {
                                                                item = new CipherSession(this);
                                                                item.aghp = header;
                                                            }
                                                            else if (num == 49)
                                                            {
                                                                // Code 49 jumps straight to the next header, so
                                                                // nothing is added to items.
                                                                continue;
                                                            }
                                                            else if (num == 50)
                                                            {
                                                                item = new ell(this);
                                                                item.aghp = header;
                                                            }
                                                            else if (num == 51)
                                                            {
                                                                // Code 51 ends the loop without adding an item.
                                                                flag = true;
                                                                continue;
                                                            }
                                                            else if (num == 62)
                                                            {
                                                                item = new ArrangementRefresher(this);
                                                                item.aghp = header;
                                                            }
                                                            break;
                                                    }
                                                }
                                                break;
                                        }
                                    }
                                    else
                                    {
                                        item = new BlockEncoder(this, false);
                                        item.aghp = header;
                                    }
                                    break;
                            }
                            break;
                    }
                    break;
            }
            // Code 5 and unlisted codes leave item null, which skips initialization here but is
            // still appended below.
            if (!deferred && item != null)
            {
                item.Initialize();
            }
            items.Add(item);
        }
        // In deferred mode every item is initialized in list order, after the whole items list
        // exists.
        if (deferred)
        {
            foreach (ArrangementBase deferredItem in items)
            {
                if (deferredItem != null)
                {
                    deferredItem.Initialize();
                }
            }
        }
    }
    private void Reset()
    {
        compact = false;
        deferred = false;
        version = -1;
        items.Clear();
        bitImages.Clear();
    }

    /// <summary>
    /// Reads one flag byte: deferred is true when bit 0 is clear, and compact is true when bit 1 is
    /// clear. For example, byte 1 gives deferred false and compact true.
    /// </summary>
    private void ReadFileFlags()
    {
        int num = 0;
        short num2 = reader.ReadByte();
        int num3 = (int)(num2 & 1);
        int num4;
        if (num3 == 0)
        {
            num4 = num;
        }
        else
        {
            num4 = num3;
        }
        deferred = (num4 == 0);
        int num5 = (int)(num2 & 2);
        int num6;
        if (num5 == 0)
        {
            num6 = num;
        }
        else
        {
            num6 = num5;
        }
        compact = (num6 == 0);
    }

    internal IList GetItemList()
    {
        return items;
    }

    /// <summary>
    /// Only takes effect if called before Load; Reset does not clear it, so it is reused by later
    /// loads.
    /// </summary>
    internal void SetSourceBytes(byte[] data)
    {
        sourceBytes = data;
    }

    internal int GetVersion()
    {
        return version;
    }

    internal bool IsCompact()
    {
        return compact;
    }

    internal bool IsDeferred()
    {
        return deferred;
    }
}
