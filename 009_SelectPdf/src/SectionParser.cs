/*
 * Reads the marker segments of an image code stream's main header and of each tile-part header,
 * and turns them into coding parameters held in a shared ParameterSet2 and in the ContextState
 * records. The constructor first checks the two-byte start marker. It then collects each
 * main-header segment's raw bytes into segmentData, keyed by label, until the marker that ends the
 * main header, and then decodes them in a fixed order with ParseMainHeader. For each tile part,
 * the caller runs Reset, feeds markers to WriteMarkerWithData, and then calls ParseSectionsFor,
 * which decodes the collected segments as per-tile overrides. Packed header bytes are kept per
 * tile and spliced into per-tile streams by GetOutputStream.
 */
using System;

/// <summary>
///  Reads the header marker segments of an image code stream and keeps the decoded coding parameters.
/// </summary>
internal sealed class SectionParser
{
    private static readonly string[][] labels;

    /// <summary>
    /// Receives one record per decoded segment; every geometry getter reads the alaq record that
    /// ReadImageSize stores here, so those getters only work after the main header is parsed.
    /// </summary>
    private ContextState context;
    private string description = string.Empty;
    private int blockCount;
    /// <summary>
    /// Parts per tile, indexed by tile; this class never fills it, but WriteMarkerWithData,
    /// ReadTilePartPackedHeader and GetOutputStream size or walk arrays by it, so it must be set
    /// before tile-part headers are read.
    /// </summary>
    public int[] ChunkCounts;
    /// <summary>
    /// Bitmask of the markers seen so far, one bit per marker kind; the parse methods choose which
    /// segments to decode from these bits, and Reset clears most of them between headers.
    /// </summary>
    private int markerFlags;
    /// <summary>
    /// Per-kind counts of repeatable segments; each count is appended to the label under which that
    /// segment's bytes are stored, so the parse loops rebuild the same keys from 0 to count minus
    /// 1.
    /// </summary>
    private int styleSegmentCount;
    private int quantSegmentCount;
    private int commentSegmentCount;
    private int regionSegmentCount;
    private int packedHeaderCount;
    /// <summary>
    /// Count of tile-part packed segments, indexed [tile][part], filled lazily by
    /// WriteMarkerWithData and read back when parsing and when building output streams.
    /// </summary>
    private int[][] tilePartHeaderCounts;
    /// <summary>
    /// Raw segment bytes by label, each starting with its two length bytes; created on demand by
    /// the marker readers and set to null after each parse, so every header starts with an empty
    /// store.
    /// </summary>
    private System.Collections.Generic.Dictionary<object, object> segmentData;
    private int symbolCount;
    /// <summary>
    /// Stay -1 until the first default coding style is read, and then hold 0 or 1; a later coding
    /// style that disagrees with the stored value throws.
    /// </summary>
    private int modeA = -1;
    private int modeB = -1;
    /// <summary>
    /// Per-tile and per-component parameter tables, created by ReadImageSize with the tile and
    /// component counts; every other segment reader writes into it, so ReadImageSize must run
    /// first.
    /// </summary>
    private ParameterSet2 tables;
    /// <summary>
    /// Set from bit 0x01 of a coding style's flags byte, and tested within the same coding-style
    /// reader to choose between per-level size bytes and a single default size.
    /// </summary>
    internal bool UseAlternateCodes;
    public int TotalLength;
    /// <summary>
    /// Tile index for each length-prefixed chunk in the joined packed main-header data, in the
    /// order AppendChunkIndex receives them; GetOutputStream consumes one chunk per entry.
    /// </summary>
    private System.Collections.Generic.List<object> chunkIndices;
    /// <summary>
    /// Packed main-header segment bodies, indexed by the index byte each segment carries, and sized
    /// by packedHeaderCount at the first read.
    /// </summary>
    private byte[][] packedHeaders;
    /// <summary>
    /// Tile-part packed segment bodies, indexed [tile][part][segment index].
    /// </summary>
    private byte[][][][] tilePartHeaders;
    /// <summary>
    /// One stream per tile, built once on the first GetOutputStream call and then reused.
    /// </summary>
    private System.IO.MemoryStream[] outputStreams;

    /// <summary>
    ///  Reads the main header from the given stream.
    /// </summary>
    /// <param name="globalsData">
    ///  stream holding the header data
    /// </param>
    /// <param name="data">
    ///  writer that receives the labels
    /// </param>
    /// <param name="info">
    ///  state that receives the decoded header values
    /// </param>
    internal SectionParser(BufferedStreamReader globalsData, ByteWriter data, ContextState info)
    {
        this.context = info;

        // Registers the static label table with data under the character 'H' before any parsing
        // starts.
        data.__nd886fa87c462adf3b0405369('H', ByteWriter.ndp(labels));

        // process data stream
        TotalLength = globalsData.__n1f0cece7410a2f6789c2d60b();

        // The stream must open with this two-byte marker, or construction fails before any segment
        // is read.
        if (globalsData.ReadInt16() != -177)
        {
            throw new System.ArgumentException(StringResolver.Decode(-75612341));
        }
        // The flags start at zero so that ReadMainHeaderMarker can insist that the first marker
        // after the start marker is -175.
        markerFlags = 0;
        // Each pass reads one marker code and lets ReadMainHeaderMarker buffer its segment; the
        // marker -112 sets bit 64 and returns without reading a body, which ends the loop.
        do
        {
            // read segment header
            ReadMainHeaderMarker(globalsData.ReadInt16(), globalsData);
        } while ((markerFlags & 64) == 0);
        // Passes back the value from the same reader call used for TotalLength, less 2; 2 is the
        // width of the marker code last read with ReadInt16.
        globalsData.__n2343bfad1cb561e888e583c8(globalsData.__n1f0cece7410a2f6789c2d60b() - 2);

        // Decoding happens only after every main-header segment is buffered, so the segments can
        // be processed in dependency order whatever order they had in the stream.
        ParseMainHeader();
    }

    /// <summary>
    ///  Gets the width.
    /// </summary>
    public int GetWidth()
    {
        return this.context.alaq.__n6c0350da11c0f1ac2b650926();
    }

    /// <summary>
    ///  Gets the height.
    /// </summary>
    public int GetHeight()
    {
        return this.context.alaq.__nbd113bf2e3ba45cfd2c98523();
    }


    /// <summary>
    ///  Gets the horizontal span between the size and the left offset.
    /// </summary>
    public int GetSpanX()
    {
        // Size minus left offset, e.g. a size of 1000 with an offset of 200 gives 800.
        return this.context.alaq.alda - this.context.alaq.aldc;
    }


    /// <summary>
    ///  Gets the vertical span between the size and the top offset.
    /// </summary>
    public int GetSpanY()
    {
        // Same as GetSpanX on the vertical pair: size minus top offset.
        return this.context.alaq.aldb - this.context.alaq.aldd;
    }

    /// <summary>
    ///  Gets the left offset.
    /// </summary>
    public int GetLeft()
    {
        return this.context.alaq.aldc;
    }

    /// <summary>
    ///  Gets the top offset.
    /// </summary>
    public int GetTop()
    {
        return this.context.alaq.aldd;
    }

    /// <summary>
    ///  Gets the tile width.
    /// </summary>
    public int GetTileWidth()
    {
        return this.context.alaq.alde;
    }

    /// <summary>
    ///  Gets the tile height.
    /// </summary>
    public int GetTileHeight()
    {
        return this.context.alaq.aldf;
    }

    /// <summary>
    ///  Gets the number of components.
    /// </summary>
    public int GetSymbolCount()
    {
        return this.symbolCount;
    }

    /// <summary>
    /// Returns -1 until a default coding style has been read, and 0 or 1 after that, from bit 0x08
    /// of its flags (GetModeB uses bit 0x10).
    /// </summary>
    public int GetModeA()
    {
        return this.modeA;
    }

    public int GetModeB()
    {
        return this.modeB;
    }

    /// <summary>
    ///  Gets the parameter tables.
    /// </summary>
    public ParameterSet2 GetTables()
    {
        return this.tables;
    }

    public static string[][] GetLabels()
    {
        return labels;
    }

    /// <summary>
    ///  Gets the number of tiles.
    /// </summary>
    public int GetBlockCount()
    {
        return this.blockCount;
    }

    /// <summary>
    ///  Records the index of a chunk when packed headers are present.
    /// </summary>
    public void AppendChunkIndex(int index)
    {
        // Only packed main headers make use of chunk indices, and chunkIndices exists only once
        // ReadPackedHeader has run, so calls without packed headers are ignored.
        if (this.packedHeaderCount != 0)
        {
            this.chunkIndices.Add(index);
        }
    }

    /// <summary>
    ///  Gets the flags of the markers read so far.
    /// </summary>
    public int GetFlags()
    {
        return this.markerFlags;
    }

    /// <summary>
    ///  Sets the point to the origin, or creates a new point at the origin.
    /// </summary>
    public IntPoint ApplyOrigin(IntPoint point)
    {
        // Reuses the caller's point when one is given, overwriting its two coordinates with the
        // pair ReadImageSize reads after the tile size; otherwise it allocates a new point.
        if (point != null)
        {
            point.X = this.context.alaq.aldg;
            point.alhi = this.context.alaq.aldh;

            return point;
        }
        return new IntPoint(this.context.alaq.aldg, this.context.alaq.aldh);

    }

    public bool IsSet(int index)
    {
        return this.context.alaq.__n6f0b01fe5fa9bc66f593776b(index);
    }

    public int GetOffset(int index)
    {
        return this.context.alaq.__nbe2556e77b430c123b9fa414(index);
    }

    public int GetValueA(int index)
    {
        // Second of the three bytes read for each component in ReadImageSize; GetValueB returns
        // the third.
        return this.context.alaq.aldk[index];
    }

    public int GetValueB(int index)
    {
        return this.context.alaq.aldl[index];
    }

    public ReshapedLayer CreateReader(ISurface surface, int[] values, ParameterSet2 parameters)
    {
        return new crl(surface, values, parameters);
    }

    public int MeasureRunA(int first, int second, int index)
    {
        // Looks up the size lists stored in tables.aata by the coding-style readers; MeasureRunB
        // does the same for the second-level lookup.
        return this.tables.aata.GetFirstLevelValue(first, second, index);
    }

    public int MeasureRunB(int first, int second, int index)
    {
        return this.tables.aata.GetSecondLevelValue(first, second, index);
    }

    public bool IsAdaptive()
    {
        // Reports the last value written to UseAlternateCodes; both coding-style readers set it to
        // true just before returning.
        return this.UseAlternateCodes;
    }

    /// <summary>
    /// Reads one byte, stores it in target[0] and maps it to a filter object: 0 gives
    /// Dwt97Transform and 1 gives ReversibleLiftingFilter.
    /// </summary>
    private BoundingBox2 CreateFilter(System.IO.BinaryReader reader, int[] target)
    {
        int i;
        int[] al = target;
        int j = 0;
        // Values of 128 or more are rejected before the switch; values from 2 to 127 pass this
        // check but match no case and reach the throw below.
        if ((al[j] = reader.ReadByte()) < 128)
        {
            i = al[j];
        }
        else
        {
            throw new System.ArgumentException(StringResolver.Decode(-75612413));
        }

        switch (i)
        {
            case 0:
                return new Dwt97Transform();
            case 1:
                return new ReversibleLiftingFilter();
        }
        throw new System.Exception();
    }

    public void CheckPosition(System.IO.BinaryReader reader, string name)
    {
        long length = reader.BaseStream.Length;
        long position = reader.BaseStream.Position;
    }

    /// <summary>
    /// Decodes the image size segment into a new record set as context.alaq, validating each field
    /// as it reads it; blockCount, symbolCount and tables all come from here, so every later
    /// segment reader depends on this having run first.
    /// </summary>
    private void ReadImageSize(System.IO.BinaryReader reader)
    {
        ContextState.eel mf = this.context.__n51c25199b6b8f3bf44ea8f7e();
        this.context.alaq = mf;
        mf.alcy = reader.ReadUInt16();
        mf.alcz = reader.ReadUInt16();
        mf.alda = reader.ReadInt32();
        mf.aldb = reader.ReadInt32();
        // Sizes must be positive, offsets zero or more, tile sizes positive and tile origin values
        // zero or more; each failure throws before the next field is read.
        if ((mf.alda <= 0) || (mf.aldb <= 0))
        {
            throw new System.IO.IOException(StringResolver.Decode(-75612371));
        }

        mf.aldc = reader.ReadInt32();
        mf.aldd = reader.ReadInt32();
        if ((mf.aldc < 0) || (mf.aldd < 0))
        {
            throw new System.IO.IOException(StringResolver.Decode(-75613044));
        }

        mf.alde = reader.ReadInt32();
        mf.aldf = reader.ReadInt32();
        if ((mf.alde <= 0) || (mf.aldf <= 0))
        {
            throw new System.IO.IOException(StringResolver.Decode(-75613096));
        }

        mf.aldg = reader.ReadInt32();
        mf.aldh = reader.ReadInt32();
        if ((mf.aldg < 0) || (mf.aldh < 0))
        {
            throw new System.IO.IOException(StringResolver.Decode(-75613121));
        }

        // Component count must lie in 1 to 16384; it also decides elsewhere whether component
        // indices are read as one byte or two.
        this.symbolCount = mf.aldi = reader.ReadUInt16();
        if ((this.symbolCount < 1) || (this.symbolCount > 16384))
        {
            throw new System.ArgumentException(StringResolver.Decode(-75612800)
                    + this.symbolCount);
        }
        // Three single bytes are read per component, so the segment body carries 3 × symbolCount
        // bytes after the fixed fields.
        mf.aldj = new int[this.symbolCount];
        mf.aldk = new int[this.symbolCount];
        mf.aldl = new int[this.symbolCount];
        for (int i = 0; i < this.symbolCount; i++)
        {
            mf.aldj[i] = reader.ReadByte();
            mf.aldk[i] = reader.ReadByte();
            mf.aldl[i] = reader.ReadByte();
        }

        CheckPosition(reader, StringResolver.Decode(-75612746));

        // Tile count is derived by the size record itself, and tables is sized tiles × components
        // so that per-tile and per-component values have slots.
        this.blockCount = mf.__nbe2556e77b430c123b9fa414();
        this.tables = new ParameterSet2(this.blockCount, this.symbolCount);
    }

    /// <summary>
    /// Reads two unsigned 16-bit values for each component; the count comes from symbolCount, so
    /// the image size must already be decoded.
    /// </summary>
    private void ReadComponentRegistration(System.IO.BinaryReader reader)
    {
        ContextState.eem mf = this.context.__n87022a6fab6bc5a32e2e0fe6();
        this.context.alay = mf;
        mf.aldw = reader.ReadUInt16();

        mf.aldx = new int[this.symbolCount];
        mf.aldy = new int[this.symbolCount];
        for (int i = 0; i < this.symbolCount; i++)
        {
            mf.aldx[i] = reader.ReadUInt16();
            mf.aldy[i] = reader.ReadUInt16();
        }
        CheckPosition(reader, StringResolver.Decode(-75612857));
    }

    /// <summary>
    /// Decodes a comment segment: its length, then a two-byte type field, and keeps the body only
    /// when the type is 1.
    /// </summary>
    private void ReadComment(System.IO.BinaryReader reader, bool mainHeader, int tile, int index)
    {
        ContextState.eeo mf = this.context.__n24c89000c44115a82bcb4d5e();
        mf.alek = reader.ReadUInt16();
        mf.alel = reader.ReadUInt16();
        long skipCount;

        if (mf.alel == 1)
        {
            // Body length is the segment length minus 4 (two length bytes and two type bytes);
            // e.g. a length of 12 copies 8 bytes.
            mf.alem = new byte[mf.alek - 4];
            for (int j = 0; j < (mf.alek - 4); j++)
            {
                mf.alem[j] = reader.ReadByte();
            }
        }
        else
        {
            // For any other type the body is skipped by seeking past it, so the body is not kept
            // in the record.
            System.IO.BinaryReader binaryReader = reader;
            skipCount = binaryReader.BaseStream.Position;
            skipCount = binaryReader.BaseStream.Seek(
                    mf.alek - 4, System.IO.SeekOrigin.Current)
                    - skipCount;
        }

        // Main-header comments are keyed by label plus comment index; tile comments also carry the
        // tile number in the key, so both sets coexist in context.alaz.
        if (mainHeader)
        {
            this.context.alaz[StringResolver.Decode(-75612844) + index.ToString()] = mf;
        }
        else
        {
            this.context.alaz[StringResolver.Decode(-75685763) + tile.ToString()
                    + StringResolver.Decode(-75684051) + index.ToString()] = mf;
        }
        CheckPosition(reader, StringResolver.Decode(-75612832));
    }

    /// <summary>
    /// Decodes the default quantization segment: the low bits of its style byte pick one of three
    /// styles, and then one step entry per needed subband is read, as a byte in style 0 and as a
    /// 16-bit word otherwise.
    /// </summary>
    private void ReadDefaultQuantization(System.IO.BinaryReader reader, bool mainHeader, int tile, int index)
    {
        int k, l, r, k1;
        int[][] cs;

        ContextState.eej mg;
        int px, py, HTLOW;
        int[][] ct;
        int idx, rangelow, rangehigh, j, d;
        float[][] fl = null;

        mg = this.context.__naa189627f4dc7cf377a7e7fc();
        mg.alcc = reader.ReadUInt16();
        mg.alcd = reader.ReadByte();

        int HMMR, temp;

        HMMR = mg.__n834b2501852f1ce395d04764();
        HTLOW = mg.__n68e8de22af03a72252ceb2fa();

        // The style label goes into tables.aasp as the image default for the main header or as a
        // row value for a tile.
        if (mainHeader)
        {
            this.context.alav[StringResolver.Decode(-75633995)] = mg;
            switch (HTLOW)
            {
                case 0:
                    this.tables.aasp.SetTag(StringResolver.Decode(-75509783));
                    break;
                case 1:
                    this.tables.aasp.SetTag(StringResolver.Decode(-75612815));
                    break;
                case 2:
                    this.tables.aasp.SetTag(StringResolver.Decode(-75612925));
                    break;
            }
        }
        else
        {
            this.context.alav[StringResolver.Decode(-75685763) + tile.ToString()] = mg;
            switch (HTLOW)
            {
                case 0:
                    this.tables.aasp.SetRowValue(tile,
                            StringResolver.Decode(-75509783));
                    break;
                case 1:
                    this.tables.aasp.SetRowValue(tile,
                            StringResolver.Decode(-75612815));
                    break;
                case 2:
                    this.tables.aasp.SetRowValue(tile,
                            StringResolver.Decode(-75612925));
                    break;
            }
        }

        LookupTables2 mv;

        mv = new LookupTables2();

        // The number of levels r comes from the coding style (aast), so the matching coding style
        // must already have been decoded.
        if (HTLOW == 0)
        {
            r = (mainHeader ? (int)this.tables.aast.GetTag()
                    : (int)this.tables.aast.GetRowValue(tile));
            mv.atby = cs = new int[r + 1][];
            ct = new int[r + 1][];
            for (idx = 0; idx < (r + 1); idx++)
            {
                ct[idx] = new int[4];
            }
            mg.alce = ct;
            for (k = 0; k <= r; k++)
            {
                if (k == 0)
                {
                    rangelow = 0;
                    rangehigh = 1;
                }
                else
                {
                    // px ends as 1 in either branch, so every level k ≥ 1 has rangelow 1 and
                    // rangehigh 4: it reads three entries into slots 1–3 of a four-slot row, while
                    // level 0 reads a single entry into slot 0; r = 2 therefore reads 1 + 3 + 3 =
                    // 7 bytes.
                    px = 1;
                    if (px > r - k)
                    {
                        px -= r - k;
                    }
                    else
                    {
                        px = 1;
                    }
                    rangelow = 1 << ((px - 1) << 1);
                    rangehigh = 1 << (px << 1);
                }
                cs[k] = new int[rangehigh];
                for (l = rangelow; l < rangehigh; l++)
                {
                    temp = reader.ReadByte();
                    d = temp;
                    mg.alce[k][l] = temp;
                    // The exponent is bits 3–7 of the byte, e.g. 0x48 gives 9.
                    cs[k][l] = (d >> 3) & 31;
                }
            }
        }
        else
        {
            // Style 1 keeps only level 0, so exactly one 16-bit entry is read; style 2 reads
            // entries for all r + 1 levels, as in style 0.
            k1 = (HTLOW == 1) ? 0 :
                (mainHeader ? (int)this.tables.aast.GetTag() : (int)this.tables.aast.GetRowValue(tile));
            mv.atby = cs = new int[k1 + 1][];
            fl = mv.Weights = new float[k1 + 1][];

            ct = new int[k1 + 1][];
            for (j = 0; j < (k1 + 1); j++)
            {
                ct[j] = new int[4];
            }
            mg.alce = ct;

            for (k = 0; k <= k1; k++)
            {
                if (k == 0)
                {
                    rangelow = 0;
                    rangehigh = 1;
                }
                else
                {
                    py = 1;
                    if (py > k1 - k)
                    {
                        py -= k1 - k;
                    }
                    else
                    {
                        py = 1;
                    }

                    rangelow = 1 << ((py - 1) << 1);
                    rangehigh = 1 << (py << 1);
                }
                cs[k] = new int[rangehigh];
                fl[k] = new float[rangehigh];

                for (l = rangelow; l < rangehigh; l++)
                {
                    temp = reader.ReadUInt16();
                    d = temp;
                    mg.alce[k][l] = temp;
                    // The top five bits are the exponent and the low 11 bits the mantissa.
                    cs[k][l] = (d >> 11) & 31;
                    // The weight works out to (1 + mantissa/2048) / 2^exponent; e.g. 0x4C00 gives
                    // exponent 9 and mantissa 1024, so 1.5/512 ≈ 0.00293.
                    fl[k][l] = (-1.0f - (d & 2047) / 2048.0f) / (-1 << cs[k][l]);
                    
                }
            }
        }

        // The step tables and the mode value from the style byte's upper part are stored as a
        // default or per tile, matching the choice made for the style label.
        if (mainHeader)
        {
            // store tables
            this.tables.Offset.SetTag(mv);
            this.tables.Mode.SetTag(HMMR);
        }
        else
        {
            // store tables
            this.tables.Offset.SetRowValue(tile, mv);
            this.tables.Mode.SetRowValue(tile, HMMR);
        }
        CheckPosition(reader, StringResolver.Decode(-75612909));
    }

    /// <summary>
    /// Same decoding as ReadDefaultQuantization, but for one component; values go into the column
    /// for that component, or into the cell for tile and component when reading a tile header.
    /// </summary>
    private void ReadComponentQuantization(System.IO.BinaryReader reader, bool mainHeader, int tile, int index)
    {
        int j;
        int psymin, py, mn;

        ContextState.eei mr;
        int k, k1;
        int[][] cs;

        int cnt;
        int[][] ct;
        int idx, rangelow, rangehigh, d;
        float[][] mt = null;

        mr = this.context.__nd899c67069609fd5f9f8c4d4();
        mr.albt = reader.ReadUInt16();

        // Component indices are one byte when there are at most 256 components and two bytes
        // otherwise, so symbolCount must be known before this runs.
        if (this.symbolCount < 257)
        {
            psymin = mr.albu = reader.ReadByte();
        }
        else
        {
            psymin = mr.albu = reader.ReadUInt16();
        }

        // An index beyond the component count is rejected before anything is stored.
        if (psymin >= this.symbolCount)
        {
            throw new Exception();
        }

        mr.albv = reader.ReadByte();
        int HMMR, temp, quantStyle;

        HMMR = mr.__n863d91fe0a5609899e7567d5();
        quantStyle = mr.__neaac43e8c614a74e2fcb3f19();

        if (mainHeader)
        {
            this.context.alaw[StringResolver.Decode(-75612896) + psymin.ToString()] = mr;
            
            // Unlike the default reader, an unknown style here throws instead of being ignored.
            switch (quantStyle)
            {
                case 0:
                    this.tables.aasp.SetColumnValue(psymin, StringResolver.Decode(-75509783));
                    break;
                case 1:
                    this.tables.aasp.SetColumnValue(psymin, StringResolver.Decode(-75612815));
                    break;
                case 2:
                    this.tables.aasp.SetColumnValue(psymin, StringResolver.Decode(-75612925));
                    break;
                default:
                    throw new Exception();
            }
        }
        else
        {
            this.context.alaw[StringResolver.Decode(-75685763)
                    + tile.ToString() + StringResolver.Decode(-75612867)
                    + psymin.ToString()] = mr;
            
            switch (quantStyle)
            {
                case 0:
                    this.tables.aasp.SetCellValue(tile, psymin, StringResolver.Decode(-75509783));
                    break;
                case 1:
                    this.tables.aasp.SetCellValue(tile, psymin, StringResolver.Decode(-75612815));
                    break;
                case 2:
                    this.tables.aasp.SetCellValue(tile, psymin, StringResolver.Decode(-75612925));
                    break;
                default:
                    throw new Exception();
            }
        }

        LookupTables2 mv;

        mv = new LookupTables2();

        // Level count comes from the component's coding style entry in aast, which
        // ReadComponentCodingStyle or ReadDefaultCodingStyle must already have set.
        if (quantStyle == 0)
        {
            cnt = (mainHeader ? (int)this.tables.aast.GetColumnValue(psymin)
                    : (int)this.tables.aast.GetCellValue(tile, psymin));
            mv.atby = cs = new int[cnt + 1][];

            ct = new int[cnt + 1][];
            for (idx = 0; idx < (cnt + 1); idx++)
            {
                ct[idx] = new int[4];
            }
            mr.albw = ct;
            for (k = 0; k <= cnt; k++)
            {
                if (k == 0)
                {
                    rangelow = 0;
                    rangehigh = 1;
                }
                else
                {
                    // As in the default reader, py ends as 1, so each level k ≥ 1 reads exactly
                    // three entries, into slots 1–3.
                    py = 1;
                    if (py > cnt - k)
                    {
                        py -= cnt - k;
                    }
                    else
                    {
                        py = 1;
                    }
                    rangelow = 1 << ((py - 1) << 1);
                    rangehigh = 1 << (py << 1);
                }
                cs[k] = new int[rangehigh];
                for (j = rangelow; j < rangehigh; j++)
                {
                    temp = reader.ReadByte();
                    d = temp;
                    mr.albw[k][j] = temp;
                    cs[k][j] = (d >> 3) & 31;
                }
            }
        }
        else
        {
            k1 = (quantStyle == 1) ? 0 :
                (mainHeader ? (int)this.tables.aast.GetColumnValue(psymin)
                    : (int)this.tables.aast.GetCellValue(tile, psymin));
            mv.Weights = mt = new float[k1 + 1][];
            mv.atby = cs = new int[k1 + 1][];

            ct = new int[k1 + 1][];
            for (cnt = 0; cnt < (k1 + 1); cnt++)
            {
                ct[cnt] = new int[4];
            }
            mr.albw = ct;

            for (k = 0; k <= k1; k++)
            {
                if (k == 0)
                {
                    rangelow = 0;
                    rangehigh = 1;
                }
                else
                {
                    mn = 1;
                    if (mn > k1 - k)
                    {
                        mn -= k1 - k;
                    }
                    else
                    {
                        mn = 1;
                    }

                    rangelow = 1 << ((mn - 1) << 1);
                    rangehigh = 1 << (mn << 1);
                }
                cs[k] = new int[rangehigh];
                mt[k] = new float[rangehigh];

                for (j = rangelow; j < rangehigh; j++)
                {
                    temp = reader.ReadUInt16();
                    d = temp;
                    mr.albw[k][j] = temp;
                    cs[k][j] = (d >> 11) & 31;
                    // Same weight formula as the default reader: (1 + mantissa/2048) / 2^exponent.
                    mt[k][j] = (-1.0f - (d & 2047) / 2048.0f) / (-1 << cs[k][j]);
                }
            }
        }

        if (mainHeader)
        {
            // store tables
            this.tables.Offset.SetColumnValue(psymin, mv);
            this.tables.Mode.SetColumnValue(psymin, HMMR);
        }
        else
        {
            // store tables
            this.tables.Offset.SetCellValue(tile, psymin, mv);
            this.tables.Mode.SetCellValue(tile, psymin, HMMR);
        }
        CheckPosition(reader, StringResolver.Decode(-75613494));
    }

    /// <summary>
    /// Decodes the default coding style: the flags byte drives UseAlternateCodes, Pan, Tone, modeA
    /// and modeB; then come the level count, the block sizes, the style bits, the filter and the
    /// optional per-level size bytes, all stored as image defaults or per tile.
    /// </summary>
    private void ReadDefaultCodingStyle(System.IO.BinaryReader reader, bool mainHeader, int tile, int index)
    {
        int j11;
        ContextState.eek ln;
        int sbTemp, l;
        System.Collections.Generic.List<object>[] sbpat;
        ln = this.context.__nfbbe43d2fda4e58e635c4d62();
        ln.alck = reader.ReadUInt16();
        ln.alcl = reader.ReadByte();

        int j;
        j11 = ln.alcl;
        // Each flag bit is cleared from j11 once it has been handled.
        if ((j11 & 0x01) != 0)
        {
            this.UseAlternateCodes = true;
            j11 &= 0xfffe;
        }
        else
        {
            this.UseAlternateCodes = false;
        }

        // Pan and Tone receive a boolean from comparing resolved strings, chosen by whether bit
        // 0x02 (Pan) or bit 0x04 (Tone) is set.
        if (mainHeader)
        {
            this.context.alas[StringResolver.Decode(-75633995)] = ln;
            if ((j11 & 0x02) != 0)
            {
                this.tables.Pan.SetTag(StringResolver
                        .Decode(-75673253).ToUpper().Equals(StringResolver
                                .Decode(-75613477)));
                j11 &= 0xfffc;
            }
            else
            {
                this.tables.Pan.SetTag(StringResolver
                        .Decode(-75673265).ToUpper().Equals(StringResolver
                                .Decode(-75613477)));
            }
        }
        else
        {
            this.context.alas[StringResolver.Decode(-75685763)
                    + tile.ToString()] = ln;
            if ((j11 & 0x02) != 0)
            {
                this.tables.Pan.SetRowValue(tile,
                        StringResolver.Decode(-75673253).ToUpper().Equals(StringResolver
                                .Decode(-75613477)));
                j11 &= 0xfffc;
            }
            else
            {
                this.tables.Pan.SetRowValue(tile,
                        StringResolver.Decode(-75673265).ToUpper().Equals(StringResolver
                                .Decode(-75613477)));
            }
        }

        if (mainHeader)
        {
            if ((j11 & 0x04) != 0)
            {
                this.tables.Tone.SetTag(StringResolver
                        .Decode(-75673253).ToUpper().Equals(StringResolver
                                .Decode(-75613477)));
                j11 &= 0xfffb;
            }
            else
            {
                this.tables.Tone.SetTag(StringResolver
                        .Decode(-75673265).ToUpper().Equals(StringResolver
                                .Decode(-75613477)));
            }
        }
        else
        {
            if ((j11 & 0x04) != 0)
            {
                this.tables.Tone.SetRowValue(tile,
                        StringResolver.Decode(-75673253).ToUpper().Equals(StringResolver
                                .Decode(-75613477)));
                j11 &= 0xfffb;
            }
            else
            {
                this.tables.Tone.SetRowValue(tile,
                        StringResolver.Decode(-75673265).ToUpper().Equals(StringResolver
                                .Decode(-75613477)));
            }
        }

        // modeA and modeB are fixed by the first coding style read; a later segment that flips
        // either from 0 to 1 or from 1 to 0 throws.
        if ((j11 & 0x08) != 0)
        {

            if ((this.modeA != -1) && (this.modeA == 0))
            {
                throw new System.ArgumentException(StringResolver.Decode(-75613482));
            }
            this.modeA = 1;
            j11 &= 0xfff7;
        }
        else
        {
            if ((this.modeA != -1) && (this.modeA == 1))
            {
                throw new System.ArgumentException(StringResolver.Decode(-75613482));
            }
            this.modeA = 0;
        }

        if ((j11 & 0x10) != 0)
        {
            if ((this.modeB != -1) && (this.modeB == 0))
            {
                throw new System.ArgumentException(StringResolver.Decode(-75613482));
            }
            this.modeB = 1;
            j11 &= 0xffef;
        }
        else
        {
            if ((this.modeB != -1) && (this.modeB == 1))
            {
                throw new System.ArgumentException(StringResolver.Decode(-75613482));
            }
            this.modeB = 0;
        }

        ln.alcm = reader.ReadByte();
        ln.alcn = reader.ReadUInt16();
        // The field is read as an unsigned 16-bit value, so only zero can fail this check.
        if ((ln.alcn <= 0) || (ln.alcn > 65535))
        {
            throw new System.ArgumentException(StringResolver.Decode(-75613519));
        }
        ln.alco = reader.ReadByte();
        // More than 32 levels is rejected; this count sizes the per-level lists below and the
        // quantization tables read later.
        if ((sbTemp = (ln.alcp = reader.ReadByte())) > 32)
        {
            throw new System.ArgumentException(StringResolver.Decode(-75613597));
        }

        
        int[] sbsyms = new int[2];

        ln.alcq = reader.ReadByte();
        // Each block-size field is an exponent offset by 2, e.g. 4 gives 1 << 6 = 64; both sizes
        // must fall within dtg's limits, and so must their product.
        sbsyms[0] = 1 << (ln.alcq + 2);
        if ((sbsyms[0] < dtg.aioh) || (sbsyms[0] > dtg.aioi))
        {
            throw new System.ArgumentException(StringResolver.Decode(-75613656));
        }
        ln.alcr = reader.ReadByte();
        sbsyms[1] = 1 << (ln.alcr + 2);
        if ((sbsyms[1] < dtg.aioh) || (sbsyms[1] > dtg.aioi))
        {
            throw new System.ArgumentException(StringResolver.Decode(-75613228));
        }
        if ((sbsyms[0] * sbsyms[1]) > dtg.aioj)
        {
            throw new System.ArgumentException(StringResolver.Decode(-75613295));
        }

        if (mainHeader)
        {
            this.tables.Chorus.SetTag(sbsyms);
        }
        else
        {
            this.tables.Chorus.SetRowValue(tile, sbsyms);
        }

        l = ln.alcs = reader.ReadByte();

        // Any bit outside the six flags accepted by dtg is an error, and the message shows the
        // value in hex.
        if ((l & ~(dtg.aiob | dtg.aioc | dtg.aiod | dtg.aioe | dtg.aiof | dtg.aiog)) != 0)
        {
            throw new System.ArgumentException(StringResolver.Decode(-75613348)
                    + System.Convert.ToString(l, 16));
        }

        BoundingBox2[] q = new BoundingBox2[1];
        BoundingBox2[] qt = new BoundingBox2[1];
        // One filter object is shared by both arrays in rds, so the two entries refer to the same
        // instance.
        q[0] = CreateFilter(reader, ln.alct);

        qt[0] = q[0];
        BoundingBox2[][] rds = new BoundingBox2[][] { q, qt };

        sbpat = new System.Collections.Generic.List<object>[2];
        sbpat[0] = new System.Collections.Generic.List<object>(10);
        sbpat[1] = new System.Collections.Generic.List<object>(10);

        // With all bits set, the default sizes are 1 << 15 = 32768 in both directions when no
        // per-level bytes are present.
        int flags = 0xffff;

        if (!this.UseAlternateCodes)
        {
            int hs = (1 << (flags & 0xf));
            sbpat[0].Add(hs);
            int ws = (1 << ((flags & 0xf0) >> 4));
            sbpat[1].Add(ws);
        }
        else
        {
            ln.alcu = new int[sbTemp + 1];
            // Reads sbTemp + 1 bytes: the low nibble gives the first size exponent and the high
            // nibble the second. Inserting at the front reverses the read order, so bytes 0x77
            // then 0x88 leave the lists as [256, 128].
            for (j = sbTemp; j >= 0; j--)
            {
                ln.alcu[sbTemp - j] = reader.ReadByte();
                flags = (ln.alcu[sbTemp - j]);
                int hs = (1 << (flags & 0xf));
                sbpat[0].Insert(0, hs);
                int ws = (1 << ((flags & 0xf0) >> 4));
                sbpat[1].Insert(0, ws);
            }
        }

        if (mainHeader)
        {
            this.tables.aata.SetTag(sbpat);
        }
        else
        {
            this.tables.aata.SetRowValue(tile, sbpat);
        }

        this.UseAlternateCodes = true;

        CheckPosition(reader, StringResolver.Decode(-75613412));

        // Filter, level count, style bits and the remaining three fields are stored last, under
        // the same default-or-tile choice.
        if (mainHeader)
        {
            this.tables.aass.SetTag(rds);
            this.tables.aast.SetTag(sbTemp);
            this.tables.Delay.SetTag(l);
            this.tables.Oscillator.SetTag(ln.alco);
            this.tables.FilterLeft.SetTag(ln.alcn);
            this.tables.FilterRight.SetTag(ln.alcm);
        }
        else
        {
           this.tables.aass.SetRowValue(tile, rds);
           this.tables.aast.SetRowValue(tile, sbTemp);
           this.tables.Delay.SetRowValue(tile, l);
           this.tables.Oscillator.SetRowValue(tile, ln.alco);
           this.tables.FilterLeft.SetRowValue(tile, ln.alcn);
           this.tables.FilterRight.SetRowValue(tile, ln.alcm);
        }
    }

    /// <summary>
    /// Per-component counterpart of ReadDefaultCodingStyle: it reads a component index, flags, a
    /// level count, the block sizes, style bits, a filter and optional per-level size bytes, and
    /// stores them in the component's column, or in the tile and component cell.
    /// </summary>
    private void ReadComponentCodingStyle(System.IO.BinaryReader reader, bool mainHeader, int tile, int index)
    {
        int sbsym, j11;
        ContextState.eeg mq;
        mq = this.context.__n2fbeeae867f8d61f64760ef7();
        mq.albc = reader.ReadUInt16();
        // Index width follows the same 256-component rule as the quantization reader, and an
        // out-of-range index throws.
        if (symbolCount < 257)
        {
            sbsym = mq.albd = reader.ReadByte();
        }
        else
        {
            sbsym = mq.albd = reader.ReadUInt16();
        }
        if (sbsym >= this.symbolCount)
        {
            throw new System.ArgumentException(StringResolver.Decode(-75613395));
        }

        mq.albe = reader.ReadByte();
        int j;
        j11 = mq.albe;
        if ((j11 & 0x01) != 0)
        {
            this.UseAlternateCodes = true;
            j11 &= 0xfffe;
        }
        else
        {
            this.UseAlternateCodes = false;
        }

        mq.albf = reader.ReadByte();
        // Unlike the default reader, this level count has no upper bound check, and it sizes the
        // per-level loop directly.
        int l = mq.albf;
        int[] sbsyms = new int[2];

        mq.albg = reader.ReadByte();
        sbsyms[0] = 1 << (mq.albg + 2);
        if ((sbsyms[0] < dtg.aioh) || (sbsyms[0] > dtg.aioi))
        {
            throw new System.ArgumentException(StringResolver.Decode(-75613991));
        }

        mq.albh = reader.ReadByte();
        sbsyms[1] = 1 << (mq.albh + 2);
        if ((sbsyms[1] < dtg.aioh) || (sbsyms[1] > dtg.aioi))
        {
            throw new System.ArgumentException(StringResolver.Decode(-75614075));
        }
        if ((sbsyms[0] * sbsyms[1]) > dtg.aioj)
        {
            throw new System.ArgumentException(StringResolver.Decode(-75614138));
        }

        if (mainHeader)
        {
            this.tables.Chorus.SetColumnValue(sbsym, sbsyms);
        }
        else
        {
            this.tables.Chorus.SetCellValue(tile, sbsym, sbsyms);
        }

        // Style bits are checked against the same six dtg flags as in the default coding style.
        int sbTemp = mq.albi = reader.ReadByte();

        if ((sbTemp & ~(dtg.aiob | dtg.aioc | dtg.aiod | dtg.aioe | dtg.aiof | dtg.aiog)) != 0)
        {
            throw new System.ArgumentException(StringResolver.Decode(-75614195)
                    + System.Convert.ToString(sbTemp, 16));
        }

        BoundingBox2[] q = new BoundingBox2[1];
        BoundingBox2[] qt = new BoundingBox2[1];
        q[0] = CreateFilter(reader, mq.albj);

        qt[0] = q[0];
        BoundingBox2[][] rds = new BoundingBox2[][] { q, qt };

        System.Collections.Generic.List<object>[] sbpat = new System.Collections.Generic.List<object>[2];
        sbpat[0] = new System.Collections.Generic.List<object>(10);
        sbpat[1] = new System.Collections.Generic.List<object>(10);

        int flags;
        flags = 0xffff;

        if (!this.UseAlternateCodes)
        {
            int hs = (1 << (flags & 0xf));
            sbpat[0].Add(hs);
            int ws = (1 << ((flags & 0xf0) >> 4));
            sbpat[1].Add(ws);
        }
        else
        {
            mq.albk = new int[l + 1];
            // The bytes land in albk from the highest index down, and the Insert calls put the
            // last byte read at the front of each size list.
            for (j = l; j >= 0; j--)
            {
                mq.albk[j] = reader.ReadByte();
                    
                flags = mq.albk[j];
                int hs = (1 << (flags & 0xf));
                sbpat[0].Insert(0, hs);
                int ws = (1 << ((flags & 0xf0) >> 4));
                sbpat[1].Insert(0, ws);
            }
        }

        if (mainHeader)
        {
            this.tables.aata.SetColumnValue(sbsym, sbpat);
        }
        else
        {
            this.tables.aata.SetCellValue(tile, sbsym, sbpat);
        }

        this.UseAlternateCodes = true;

        CheckPosition(reader, StringResolver.Decode(-75613412));

        // The record is keyed by component, or by tile and component, so that per-component
        // entries do not overwrite the default entry.
        if (mainHeader)
        {
            this.context.alat[StringResolver.Decode(-75612896)
                    + sbsym.ToString()] = mq;
            this.tables.aass.SetColumnValue(sbsym, rds);
            this.tables.aast.SetColumnValue(sbsym, l);
            this.tables.Delay.SetColumnValue(sbsym, sbTemp);
        }
        else
        {
            this.context.alat[StringResolver.Decode(-75685763)
                    + tile.ToString() + StringResolver.Decode(-75612867)
                    + sbsym.ToString()] = mq;
            this.tables.aass.SetCellValue(tile, sbsym, rds);
            this.tables.aast.SetCellValue(tile, sbsym, l);
            this.tables.Delay.SetCellValue(tile, sbsym, sbTemp);
        }
    }

    /// <summary>
    /// Decodes a segment made of fixed-size entries with six fields each. In a tile header, entries
    /// are appended to that tile's earlier entries instead of replacing them.
    /// </summary>
    private void ReadProgressionOrder(System.IO.BinaryReader reader, bool mainHeader, int tile, int index)
    {
        ContextState.een mu;
        int j, m;
        int[][] pa2ct, pa3ct;

        int l, n, oldcnt, cnt;

        int n1;
        // With 256 or more components, two of the six fields are 16-bit, giving 9-byte entries
        // instead of 7-byte ones.
        bool isMMR = (symbolCount >= 256);

        oldcnt = 0;
        // Main-header reads and first reads for a tile start a fresh record; later reads for the
        // same tile extend the stored record.
        if (mainHeader || context.alax[StringResolver.Decode(-75685763) + tile.ToString()] == null)
        {
            mu = this.context.__nd41dfa2c3de09cd8579a05c1();
        }
        else
        {
            mu = (ContextState.een)this.context.alax[StringResolver.Decode(-75685763) + tile.ToString()];
            oldcnt = mu.alec.Length;
        }

        mu.aleb = reader.ReadUInt16();

        // The length field includes its own 2 bytes, e.g. a length of 16 with 7-byte entries gives
        // (16 − 2) / 7 = 2 entries.
        cnt = (mu.aleb - 2) / (5 + (isMMR ? 4 : 2));
        n = oldcnt + cnt;

        // When appending, all six arrays and the table rows are regrown to old + new entries, and
        // the old values are copied across first.
        if (oldcnt != 0)
        {
            int[][] tmp = new int[n][];
            for (j = 0; j < n; j++)
            {
                tmp[j] = new int[6];
            }
            pa3ct = tmp;
            int[] data1 = new int[n];
            int[] data2 = new int[n];
            int[] data3 = new int[n];
            int[] data4 = new int[n];
            int[] data5 = new int[n];
            int[] data6 = new int[n];

            int[][] ict = (int[][])this.tables.aasy.GetRowValue(tile);

            for (j = 0; j < oldcnt; j++)
            {
                pa3ct[j] = ict[j];
                data1[j] = mu.alec[j];
                data2[j] = mu.aled[j];
                data3[j] = mu.alee[j];
                data4[j] = mu.alef[j];
                data5[j] = mu.aleg[j];
                data6[j] = mu.aleh[j];
            }
            
            mu.alec = data1;
            mu.aled = data2;
            mu.alee = data3;
            mu.alef = data4;
            mu.aleg = data5;
            mu.aleh = data6;
        }
        else
        {
            pa2ct = new int[cnt][];
            for (m = 0; m < cnt; m++)
            {
                pa2ct[m] = new int[6];
            }
            pa3ct = pa2ct;
            mu.alec = new int[cnt];
            mu.aled = new int[cnt];
            mu.alee = new int[cnt];
            mu.alef = new int[cnt];
            mu.aleg = new int[cnt];
            mu.aleh = new int[cnt];
        }
        // New entries fill slots oldcnt to n − 1, so an appended segment never overwrites entries
        // already stored.
        for (l = oldcnt; l < n; l++)
        {
            pa3ct[l][0] = (mu.alec[l] = reader.ReadByte() & 0xff);

            if (isMMR)
            {
                pa3ct[l][1] = mu.aled[l] = reader.ReadUInt16();
            }
            else
            {
                pa3ct[l][1] = reader.ReadByte() & 0xff;
                mu.aled[l] = pa3ct[l][1];
            }

            pa3ct[l][2] = mu.alee[l] = reader.ReadUInt16();

            // Per entry: field 2 must be at least 1, field 3 must exceed field 0, and field 4 must
            // exceed field 1; each failure message names the tile and the index.
            if (pa3ct[l][2] < 1)
            {
                throw new System.ArgumentException(StringResolver.Decode(-75613757) + tile.ToString()
                        + StringResolver.Decode(-75613800) + index.ToString());
            }
            pa3ct[l][3] = mu.alef[l] = reader.ReadByte() & 0xff;

            if (pa3ct[l][3] <= pa3ct[l][0])
            {
                throw new System.ArgumentException(StringResolver.Decode(-75613777) + tile.ToString()
                        + StringResolver.Decode(-75613800) + index.ToString());
            }

            if (isMMR)
            {
                pa3ct[l][4] = mu.aleg[l] = reader.ReadUInt16();
            }
            else
            {
                mu.aleg[l] = reader.ReadByte() & 0xff;
                n1 = mu.aleg[l];
                // A zero byte stores 0, which cannot exceed field 1, so such an entry fails the
                // next check.
                if (n1 == 0)
                {
                    pa3ct[l][4] = 0;
                }
                else
                {
                    pa3ct[l][4] = n1;
                }
            }
            if (pa3ct[l][4] <= pa3ct[l][1])
            {
                throw new System.ArgumentException(StringResolver.Decode(-75613829) + tile.ToString()
                        + StringResolver.Decode(-75613800) + index.ToString());
            }
            pa3ct[l][5] = mu.aleh[l] = reader.ReadByte() & 0xff;
        }
        CheckPosition(reader, StringResolver.Decode(-75613897));

        // Main-header entries are the default; tile entries replace the tile's table row with the
        // grown array.
        if (mainHeader)
        {
            this.context.alax[StringResolver.Decode(-75633995)] = mu;
            this.tables.aasy.SetTag(pa3ct);
        }
        else
        {
            this.context.alax[StringResolver.Decode(-75685763) + tile.ToString()] = mu;
            this.tables.aasy.SetRowValue(tile, pa3ct);
        }
    }

    /// <summary>
    /// Reads a component index and a style byte, which must be 0, then a value stored per component
    /// or per tile and component in tables.Transform.
    /// </summary>
    private void ReadRegionOfInterest(System.IO.BinaryReader reader, bool mainHeader, int tile, int index)
    {

        int psymin;
        ContextState.eeh ms;
        ms = this.context.__nd397cb3ec2b33056041b05c5();
        ms.albn = reader.ReadUInt16();

        if ((psymin = ms.albo = (symbolCount < 257) ? reader.ReadByte() : reader.ReadUInt16()) >= this.symbolCount)
        {
            throw new System.ArgumentException(StringResolver.Decode(-75614524) + psymin);
        }
        if ((ms.albp = reader.ReadByte()) != 0)
        {
            throw new System.ArgumentException(StringResolver.Decode(-75614480));
        }
        // Transform is created the first time this segment appears, sized tiles × components with
        // a third dimension of 2.
        if (this.tables.Transform == null)
        {
            this.tables.Transform = new ezb(this.blockCount, this.symbolCount, 2);
        }

        ms.albq = reader.ReadByte();

        if (mainHeader)
        {
            this.context.alau[StringResolver.Decode(-75612896)
                    + psymin.ToString()] = ms;
            this.tables.Transform.SetColumnValue(psymin, ms.albq);
        }
        else
        {
            this.context.alau[StringResolver.Decode(-75685763)
                    + tile.ToString() + StringResolver.Decode(-75612867)
                    + psymin.ToString()] = ms;
            this.tables.Transform.SetCellValue(tile, psymin, ms.albq);
        }
        CheckPosition(reader, StringResolver.Decode(-75614530));
    }

    /// <summary>
    /// Stores one packed main-header body in the slot named by its index byte; the first call also
    /// creates the slot array, the chunk index list and sets the flag in aate.
    /// </summary>
    private void ReadPackedHeader(System.IO.BinaryReader reader)
    {
        if (this.packedHeaders == null)
        {
            this.packedHeaders = new byte[this.packedHeaderCount][];
            this.chunkIndices = new System.Collections.Generic.List<object>(10);
            this.tables.aate.SetTag(true);
        }
        int i;
        // The length covers its 2 bytes and the index byte, so the body is length − 3 bytes; the
        // index must fall within the slots counted by packedHeaderCount.
        int j = reader.ReadUInt16() - 3;
        i = reader.ReadByte();
        if ((j < 0) || (i >= this.packedHeaders.Length))
        {
            throw new System.ArgumentException();
        }
        this.packedHeaders[i] = new byte[j];
        reader.BaseStream.Read(this.packedHeaders[i], 0, j);
        CheckPosition(reader, StringResolver.Decode(-75614641));
    }

    /// <summary>
    /// Stores one tile-part packed body at [tile][part][index], creating each array level on first
    /// use from blockCount, ChunkCounts and tilePartHeaderCounts, and marks the tile in aate.
    /// </summary>
    private void ReadTilePartPackedHeader(System.IO.BinaryReader reader, int tile, int part)
    {
        if (this.tilePartHeaders == null)
        {
            this.tilePartHeaders = new byte[this.blockCount][][][];
        }
        if (this.tilePartHeaders[tile] == null)
        {
            this.tilePartHeaders[tile] = new byte[ChunkCounts[tile]][][];
        }
        if (this.tilePartHeaders[tile][part] == null)
        {
            this.tilePartHeaders[tile][part] = new byte[tilePartHeaderCounts[tile][part]][];
        }

        int i;
        int l = reader.ReadUInt16();
        // Lengths below 3 would leave no room for the index byte and would give a negative body
        // size.
        if (l < 3)
        {
            throw new System.ArgumentException();
        }
        byte[] j = new byte[l - 3];
        i = reader.ReadByte();
        if (i >= this.tilePartHeaders[tile][part].Length)
        {
            throw new System.ArgumentException();
        }
        reader.BaseStream.Read(j, 0, j.Length);
        this.tilePartHeaders[tile][part][i] = j;
        CheckPosition(reader, StringResolver.Decode(-75614628));
        this.tables.aate.SetRowValue(tile, true);
    }

    /// <summary>
    /// Handles one main-header marker: it enforces its ordering and uniqueness rules, updates
    /// markerFlags and counters, and buffers the segment bytes under a label for ParseMainHeader.
    /// </summary>
    private void ReadMainHeaderMarker(short marker, BufferedStreamReader input)
    {
        int i;
        // The first marker after the start marker must be -175; any other code is reported in hex.
        if ((this.markerFlags == 0) && (marker != -175))
        {
            throw new System.ArgumentException(StringResolver.Decode(-75614611)
                    + System.Convert.ToString(marker, 16));
        }
        string j = string.Empty;

        if (this.segmentData == null)
        {
            this.segmentData = new System.Collections.Generic.Dictionary<object, object>();
        }

        switch (marker)
        {
            // Markers that may appear only once throw if their flag bit is already set; repeatable
            // ones (-173, -163, -162, -160, -156) instead get a counter appended to their label.
            case -175:
                if ((this.markerFlags & 1) != 0)
                {
                    throw new System.ArgumentException(StringResolver.Decode(-75614693));
                }
                this.markerFlags |= 1;
                j = StringResolver.Decode(-75614265);
                break;
            case -174:
                if ((this.markerFlags & 2) != 0)
                {
                    throw new System.ArgumentException(StringResolver.Decode(-75614384));
                }
                this.markerFlags |= 2;
                j = StringResolver.Decode(-75614460);
                break;
            case -173:
                this.markerFlags |= 4;
                string k = StringResolver.Decode(-75614446);
                i = this.styleSegmentCount++;
                j = k + i.ToString();
                break;
            case -171:
                if ((this.markerFlags & 16) != 0)
                {
                    throw new System.ArgumentException(StringResolver.Decode(-75615156));
                }
                this.markerFlags |= 16;
                break;
            case -169:
                if ((this.markerFlags & 32) != 0)
                {
                    throw new System.ArgumentException(StringResolver.Decode(-75615120));
                }
                this.markerFlags |= 32;
                j = StringResolver.Decode(-75615196);
                break;
            case -168:
                throw new System.ArgumentException(StringResolver.Decode(-75614732));
            case -164:
                if ((this.markerFlags & 8) != 0)
                {
                    throw new System.ArgumentException(StringResolver.Decode(-75614424));
                }
                this.markerFlags |= 8;
                j = StringResolver.Decode(-75615012);
                break;
            case -163:
                this.markerFlags |= 256;
                string l = StringResolver.Decode(-75614998);
                i = this.quantSegmentCount++;
                j = l + i.ToString();
                break;
            case -162:
                this.markerFlags |= 512;
                string m = StringResolver.Decode(-75615008);
                i = this.regionSegmentCount++;
                j = m + i.ToString();
                break;
            case -161:
                if ((this.markerFlags & 1024) != 0)
                {
                    throw new System.ArgumentException(StringResolver.Decode(-75615182));
                }
                this.markerFlags |= 1024;
                j = StringResolver.Decode(-75614722);
                break;
            case -160:
                this.markerFlags |= 16384;
                string l2 = StringResolver.Decode(-75615050);
                i = this.packedHeaderCount++;
                j = l2 + i.ToString();
                break;
            case -159:
                throw new System.ArgumentException(StringResolver.Decode(-75614825));
            case -157:
                if ((this.markerFlags & 65536) != 0)
                {
                    throw new System.ArgumentException(StringResolver.Decode(-75614988));
                }
                this.markerFlags |= 65536;
                j = StringResolver.Decode(-75615048);
                break;
            case -156:
                this.markerFlags |= 2048;
                string l1 = StringResolver.Decode(-75614978);
                i = this.commentSegmentCount++;
                j = l1 + i.ToString();
                break;
            // This marker ends the main header: it sets bit 64, which stops the constructor's
            // loop, and reads no body.
            case -112:
                if ((this.markerFlags & 64) != 0)
                {
                    throw new System.ArgumentException(StringResolver.Decode(-75614305));
                }
                this.markerFlags |= 64;
                return;
            case -109:
                throw new System.ArgumentException(StringResolver.Decode(-75614243));
            case -39:
                throw new System.ArgumentException(StringResolver.Decode(-75614212));
            // Unrecognised markers get a label that the storing step below skips, so their bodies
            // are read past but not kept.
            default:
                j = StringResolver.Decode(-75614794);
                break;
        }

        // Codes from -208 to -193 carry no length field, so no body is read for them.
        if ((marker < -208) || (marker > -193))
        {
            int size = input.ReadUInt16();
            byte[] dat;
            dat = new byte[size];
            // The length is written back into the first two bytes in big-endian order before the
            // rest is read, e.g. a size of 19 gives 0x00, 0x13 and 17 body bytes, so segment
            // readers can read the length field again.
            dat[0] = (byte)(size >> 8); // Length
            dat[1] = (byte)(size);
            input.__n2343bfad1cb561e888e583c8(dat, 2, size - 2);

            if (!j.Equals(StringResolver.Decode(-75614794)))
            {
                this.segmentData[(object)j] = dat;
            }
        }
    }

    /// <summary>
    /// Tile-part counterpart of ReadMainHeaderMarker: it rejects markers allowed only in the main
    /// header, counts repeatable segments, and buffers bodies for ParseSectionsFor.
    /// </summary>
    internal void WriteMarkerWithData(short marker, BufferedStreamReader input, int tile, int part)
    {
        int i1;
        string j = string.Empty;

        if (this.segmentData == null)
        {
            this.segmentData = new System.Collections.Generic.Dictionary<object, object>();
        }

        switch (marker)
        {
            case -175:
                throw new System.ArgumentException(StringResolver.Decode(-75614962));
            case -174:
                if ((this.markerFlags & 2) != 0)
                {
                    throw new System.ArgumentException(StringResolver.Decode(-75615566));
                }
                this.markerFlags |= 2;
                j = StringResolver.Decode(-75614460);
                break;
            case -173:
                this.markerFlags |= 4;
                string k = StringResolver.Decode(-75614446);
                i1 = this.styleSegmentCount++;
                j = k + i1.ToString();
                break;
            case -171:
                throw new System.ArgumentException(StringResolver.Decode(-75615546));
            case -169:
                throw new System.ArgumentException(StringResolver.Decode(-75615494));
            // Allowed only when bit 32 is clear; its body is read and then discarded under the
            // skip label.
            case -168:
                if ((this.markerFlags & 32) != 0)
                {
                    throw new System.ArgumentException(StringResolver.Decode(-75615318));
                }
                j = StringResolver.Decode(-75614794);
                break;
            case -164:
                if ((this.markerFlags & 8) != 0)
                {
                    throw new System.ArgumentException(StringResolver.Decode(-75615621));
                }
                this.markerFlags |= 8;
                j = StringResolver.Decode(-75615012);
                break;
            case -163:
                this.markerFlags |= 256;
                string l = StringResolver.Decode(-75614998);
                i1 = this.quantSegmentCount++;
                j = l + i1.ToString();
                break;
            case -162:
                this.markerFlags |= 512;
                string l1 = StringResolver.Decode(-75615008);
                i1 = this.regionSegmentCount++;
                j = l1 + i1.ToString();
                break;
            case -161:
                if ((this.markerFlags & 1024) != 0)
                {
                    throw new System.ArgumentException(StringResolver.Decode(-75615275));
                }
                this.markerFlags |= 1024;
                j = StringResolver.Decode(-75614722);
                break;
            case -160:
                throw new System.ArgumentException(StringResolver.Decode(-75615586));
            // Counts are kept per tile and part, so these labels restart at 0 for each part;
            // ChunkCounts[tile] must already be set.
            case -159:
                this.markerFlags |= 32768;
                if (this.tilePartHeaderCounts == null)
                {
                    this.tilePartHeaderCounts = new int[this.blockCount][];
                }
                if (this.tilePartHeaderCounts[tile] == null)
                {
                    this.tilePartHeaderCounts[tile] = new int[ChunkCounts[tile]];
                }
                string l2 = StringResolver.Decode(-75615265);
                i1 = this.tilePartHeaderCounts[tile][part]++;
                j = l2 + i1.ToString();
                break;
            case -157:
                throw new System.ArgumentException(StringResolver.Decode(-75615712));
            case -156:
                this.markerFlags |= 2048;
                string m = StringResolver.Decode(-75614978);
                i1 = this.commentSegmentCount++;
                j = m + i1.ToString();
                break;
            case -112:
                throw new System.ArgumentException(StringResolver.Decode(-75614912));
            // This marker ends the tile-part header: it sets bit 8192 and returns without reading
            // a body.
            case -109:
                this.markerFlags |= 8192;
                return;
            case -39:
                throw new System.ArgumentException(StringResolver.Decode(-75614942));
            default:
                j = StringResolver.Decode(-75614794);
                break;
        }

        // Unlike the main-header reader, every marker reaching this point has a length field read,
        // with the same big-endian length prefix put back in front of the body.
        int size = input.ReadUInt16();
        byte[] dat;
        dat = new byte[size];
        dat[0] = (byte)(size >> 8); // Length
        dat[1] = (byte)(size);
        input.__n2343bfad1cb561e888e583c8(dat, 2, size - 2);

        if (!j.Equals(StringResolver.Decode(-75614794)))
        {
            this.segmentData[(object)j] = dat;
        }
    }

    /// <summary>
    /// Decodes the buffered main-header segments in dependency order: image size first, since it
    /// sets the counts and tables, then coding styles before quantization, since quantization reads
    /// the level counts.
    /// </summary>
    private void ParseMainHeader()
    {
        System.IO.MemoryStream d;

        int j, i, m;

        // Each block runs only if its flag bit was set while reading, so the segment's key is sure
        // to exist in segmentData.
        if ((this.markerFlags & 1) != 0)
        {
            d = new System.IO.MemoryStream((byte[])this.segmentData[(object)StringResolver.Decode(-75614265)]);
            ReadImageSize((System.IO.BinaryReader)new ams((System.IO.Stream)d, true));
        }
        if ((this.markerFlags & 2048) != 0)
        {
            for (i = 0; i < this.commentSegmentCount; i++)
            {
                d = new System.IO.MemoryStream(
                        (byte[])this.segmentData[(object)(StringResolver.Decode(-75614978) + i.ToString())]);
                ReadComment((System.IO.BinaryReader)new ams((System.IO.Stream)d, true), true, 0, i);
            }
        }

        if ((this.markerFlags & 65536) != 0)
        {
            d = new System.IO.MemoryStream((byte[])this.segmentData[(object)StringResolver.Decode(-75615048)]);
            ReadComponentRegistration((System.IO.BinaryReader)new ams((System.IO.Stream)d, true));
        }
        // The default coding style is decoded before the per-component ones, so component values
        // overlay the defaults.
        if ((this.markerFlags & 2) != 0)
        {
            d = new System.IO.MemoryStream((byte[])this.segmentData[(object)StringResolver.Decode(-75614460)]);
            ReadDefaultCodingStyle((System.IO.BinaryReader)new ams((System.IO.Stream)d, true), true, 0, 0);
        }
        if ((this.markerFlags & 4) != 0)
        {
            for (j = 0; j < this.styleSegmentCount; j++)
            {
                d = new System.IO.MemoryStream(
                        (byte[])this.segmentData[(object)(StringResolver.Decode(-75614446) + j.ToString())]);
                ReadComponentCodingStyle((System.IO.BinaryReader)new ams((System.IO.Stream)d, true), true, 0, 0);
            }
        }

        if ((this.markerFlags & 512) != 0)
        {
            for (m = 0; m < this.regionSegmentCount; m++)
            {
                d = new System.IO.MemoryStream(
                        (byte[])this.segmentData[(object)(StringResolver.Decode(-75615008) + m.ToString())]);
                ReadRegionOfInterest((System.IO.BinaryReader)new ams((System.IO.Stream)d, true), true, 0, 0);
            }
        }
        // Quantization follows the coding styles because it needs aast, the level counts they
        // store.
        if ((this.markerFlags & 8) != 0)
        {
            d = new System.IO.MemoryStream((byte[])this.segmentData[(object)StringResolver.Decode(-75615012)]);
            ReadDefaultQuantization((System.IO.BinaryReader)new ams((System.IO.Stream)d, true), true, 0, 0);
        }
        if ((this.markerFlags & 256) != 0)
        {
            for (j = 0; j < this.quantSegmentCount; j++)
            {
                d = new System.IO.MemoryStream(
                        (byte[])this.segmentData[(object)(StringResolver.Decode(-75614998) + j.ToString())]);
                ReadComponentQuantization((System.IO.BinaryReader)new ams((System.IO.Stream)d, true), true, 0, 0);
            }
        }

        if ((this.markerFlags & 1024) != 0)
        {
            d = new System.IO.MemoryStream((byte[])this.segmentData[(object)StringResolver.Decode(-75614722)]);
            ReadProgressionOrder((System.IO.BinaryReader)new ams((System.IO.Stream)d, true), true, 0, 0);
        }

        if ((this.markerFlags & 0x4000) != 0)
        {
            for (j = 0; j < this.packedHeaderCount; j++)
            {
                d = new System.IO.MemoryStream((byte[])this.segmentData[(object)(StringResolver.Decode(-75615050) + j.ToString())]);
                ReadPackedHeader((System.IO.BinaryReader)new ams((System.IO.Stream)d));
            }
        }

        // Dropping the buffer forces WriteMarkerWithData to start a fresh store for the next
        // tile-part header.
        this.segmentData = null;
    }

    /// <summary>
    /// Decodes a tile part's buffered segments into tile-level table entries, in the same order as
    /// ParseMainHeader. It relies on Reset having cleared the main-header flags first, since the
    /// segments they point to are gone.
    /// </summary>
    public void ParseSectionsFor(int tile, int part)
    {
        System.IO.MemoryStream d;
        int i;

        if ((this.markerFlags & 2) != 0)
        {
            d = new System.IO.MemoryStream((byte[])this.segmentData[(object)StringResolver.Decode(-75614460)]);
            ReadDefaultCodingStyle((System.IO.BinaryReader)new ams((System.IO.Stream)d, true), false, tile, part);
        }

        int j1;
        if ((this.markerFlags & 4) != 0)
        {
            for (i = 0; i < this.styleSegmentCount; i++)
            {
                d = new System.IO.MemoryStream(
                        (byte[])this.segmentData[(object)(StringResolver.Decode(-75614446) + i.ToString())]);
                ReadComponentCodingStyle((System.IO.BinaryReader)new ams((System.IO.Stream)d, true), false, tile, part);
            }
        }

        if ((this.markerFlags & 512) != 0)
        {
            for (j1 = 0; j1 < this.regionSegmentCount; j1++)
            {
                d = new System.IO.MemoryStream(
                        (byte[])this.segmentData[(object)(StringResolver.Decode(-75615008) + j1.ToString())]);
                ReadRegionOfInterest((System.IO.BinaryReader)new ams((System.IO.Stream)d, true), false, tile, part);
            }
        }

        if ((this.markerFlags & 8) != 0)
        {
            d = new System.IO.MemoryStream((byte[])this.segmentData[(object)StringResolver.Decode(-75615012)]);
            ReadDefaultQuantization((System.IO.BinaryReader)new ams((System.IO.Stream)d, true), false, tile, part);
        }

        if ((this.markerFlags & 256) != 0)
        {
            for (i = 0; i < this.quantSegmentCount; i++)
            {
                d = new System.IO.MemoryStream(
                        (byte[])this.segmentData[(object)(StringResolver.Decode(-75614998) + i.ToString())]);
                ReadComponentQuantization((System.IO.BinaryReader)new ams((System.IO.Stream)d, true), false, tile, part);
            }
        }

        if ((this.markerFlags & 1024) != 0)
        {
            d = new System.IO.MemoryStream((byte[])this.segmentData[(object)StringResolver.Decode(-75614722)]);
            ReadProgressionOrder((System.IO.BinaryReader)new ams((System.IO.Stream)d, true), false, tile, part);
        }

        if ((this.markerFlags & 2048) != 0)
        {
            for (i = 0; i < this.commentSegmentCount; i++)
            {
                d = new System.IO.MemoryStream(
                        (byte[])this.segmentData[(object)(StringResolver.Decode(-75614978) + i.ToString())]);
                ReadComment((System.IO.BinaryReader)new ams((System.IO.Stream)d, true), false, tile, i);
            }
        }

        // Packed segments are decoded by the count held for this tile and part, in index order.
        if ((this.markerFlags & 32768) != 0)
        {
            for (int j = 0; j < this.tilePartHeaderCounts[tile][part]; j++)
            {
                d = new System.IO.MemoryStream(
                        (byte[])this.segmentData[(object)(StringResolver.Decode(-75615265) + j.ToString())]);
                ReadTilePartPackedHeader((System.IO.BinaryReader)new ams((System.IO.Stream)d, true), tile, part);
            }
        }

        // The buffer is dropped after each tile part, like after the main header.
        this.segmentData = null;
    }

    /// <summary>
    /// Builds the object from tables plus two booleans and one integer read from writer under
    /// resolved names, after registering a lookup table under the character 'C'.
    /// </summary>
    internal ContextBase CreateEncoder(IPaint paint, ByteWriter writer)
    {
        writer.__nd886fa87c462adf3b0405369('C',
                ByteWriter.ndp(ContextBase.GetLookupTable()));
        bool d = writer.__na9424c48bcf9ff456bf618b8(
                StringResolver.Decode(-75527201));
        bool i = writer.__na9424c48bcf9ff456bf618b8(
                StringResolver.Decode(-75527511));
        int j = writer.__n3e68ac3a5e68211d644f6170(
                StringResolver.Decode(-75615384));
        return new erj(paint, this.tables, d, i, j);
    }

    internal NodeDecorator CreateWriter(ISurface surface, ByteWriter writer, ParameterSet2 parameters)
    {
        return NodeDecorator.Create(surface, writer, parameters);
    }

    /// <summary>
    /// Must run before each tile-part header is collected: it clears the segment counters and every
    /// flag except bits 32 and 16384, leaving packedHeaderCount untouched.
    /// </summary>
    public void Reset()
    {
        // 16416 is 0x4020, which keeps only bits 32 and 16384 (set by -169 and -160 in the main
        // header).
        markerFlags &= 16416;
        styleSegmentCount = 0;
        quantSegmentCount = 0;
        commentSegmentCount = 0;
        regionSegmentCount = 0;
    }

    public override string ToString()
    {
        return this.description;
    }

    /// <summary>
    /// Builds every tile's stream on the first call and then returns a copy of the requested one,
    /// so each caller reads from its own position.
    /// </summary>
    public System.IO.MemoryStream GetOutputStream(int index)
    {
        int j, k;

        if (outputStreams == null)
        {

            outputStreams = new System.IO.MemoryStream[this.blockCount];
            for (j = this.blockCount - 1; j >= 0; j--)
            {
                outputStreams[j] = new System.IO.MemoryStream();
            }

            // With packed main headers, their bodies are joined in index order and cut into
            // length-prefixed chunks, each going to the tile recorded in chunkIndices.
            if (packedHeaderCount != 0)
            {
                int cnt = chunkIndices.Count;
                System.IO.MemoryStream output = new System.IO.MemoryStream();

                // connect the strips
                for (k = 0; k <= (packedHeaderCount - 1); k++)
                {
                    byte[] chunk = (byte[])packedHeaders[k];
                    output.Write(chunk, 0, chunk.Length);
                }

                System.IO.MemoryStream inp = new System.IO.MemoryStream(output.ToArray());
                for (k = 0; k < cnt; k++)
                {
                    int sIdx = (int)chunkIndices[k];
                    // Four bytes form a big-endian length, e.g. 00 00 00 05 then 5 bytes; reading
                    // past the end returns -1 and makes the value negative, so it is rejected.
                    int chunkLength = (inp.ReadByte() << 24) | (inp.ReadByte() << 16) | (inp.ReadByte() << 8)
                        | inp.ReadByte();
                    if ((chunkLength < 0) || (chunkLength > (inp.Length - inp.Position)))
                    {
                        throw new System.ArgumentException();
                    }
                    byte[] chunk = new byte[chunkLength];
                    inp.Read(chunk, 0, chunk.Length);
                    byte[] dt = chunk;
                    outputStreams[sIdx].Write(dt, 0, dt.Length);
                }
            }
            else
            {
                // Otherwise each tile's stream is the concatenation of its tile-part packed
                // bodies, part by part and index by index, which needs ChunkCounts and the
                // per-part counts to be filled.
                for (j = this.blockCount - 1; j >= 0; j--)
                {
                    for (int p = 0; p < ChunkCounts[j]; p++)
                    {
                        for (k = 0; k <= (tilePartHeaderCounts[j][p] - 1); k++)
                        {
                            byte[] ss = (byte[])tilePartHeaders[j][p][k];
                            outputStreams[j].Write(ss, 0, ss.Length);
                        }
                    }
                }
            }
        }

        // need to copy image data to new stream for further usage
        System.IO.MemoryStream result = new System.IO.MemoryStream(outputStreams[index].ToArray());

        return result;
    }
}
