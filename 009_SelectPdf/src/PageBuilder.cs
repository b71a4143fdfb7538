/*
 * Decodes one text-region segment into a bitmap. Initialize reads the region flags first, which
 * also decides whether Huffman flags and refinement pixel offsets follow. It then reads the
 * instance count and gathers the symbols of every referred type-0 segment into one array. Next it
 * sets up either Huffman tables, whose code lengths are read from the stream, or arithmetic-coder
 * statistics. The region is decoded into a BitImage, which is either composed onto the associated
 * page bitmap or tagged with its segment number and stored for later segments.
 */
using System.Collections.Generic;

internal sealed class PageBuilder
	: CompressedTableBase
{
	private int _instanceCount;
	/// <summary>
	/// Chooses between drawing the decoded region onto the page and keeping it as a stored object.
	/// </summary>
	private bool _composeToPage;
	private FlagSetter _regionFlags = new FlagSetter();
	private FontFlags _huffmanFlags = new FontFlags();
	/// <summary>
	/// Two offset pairs, filled only when refinement is on with template 0; otherwise they stay
	/// zero.
	/// </summary>
	private short[] _refinementAtX = new short[2];
	private short[] _refinementAtY = new short[2];
	private HuffmanDecoder _huffman = new HuffmanDecoder();
	private ArrayAllocator _allocator = new ArrayAllocator();
	private JaggedArrayFactory _arrays = new JaggedArrayFactory();

	public PageBuilder(DocumentLoader2 loader, bool composeToPage)
		: base(loader)
	{
		_composeToPage = composeToPage;
	}

	public override void Initialize()
	{
		// The base setup must run first, because the stream reads below continue from where it
		// stops.
		base.Initialize();

		ReadRegionFlags();

		// Number of instances.
		short[] instanceBuffer = new short[4];
		// Four shorts are combined into one 32-bit instance count.
		EntropySource.ReadShortBlock(instanceBuffer);
		_instanceCount = _allocator.ReadInt32(instanceBuffer);

		int referredCount = ChannelInfo.GetReferredSegmentCount();
		int[] referredSegments = ChannelInfo.GetReferredSegments();

		List<ArrangementBase> dictionaries = new List<ArrangementBase>();
		int symbolCount = 0;
		for (int index = 0; index < referredCount; index++)
		{
			ArrangementBase segment = EntropySource.FindItemByKey(referredSegments[index]);
			int segmentType = segment.ChannelInfo.GetSegmentType();
			// Only referred segments of type 0 are used as symbol sources. Their symbol counts are
			// summed.
			if (segmentType == 0)
			{
				dictionaries.Add(segment);
				symbolCount += ((ScanDecoder2)segment).SegmentCount();
			}
		}

		int symbolCodeLength = 0;
		// This is the smallest bit count that can index every symbol. For 5 symbols the value
		// steps 1, 2, 4, giving 3 bits; for 0 or 1 symbols it is 0.
		for (int value = 1; value < symbolCount; value <<= 1)
		{
			symbolCodeLength++;
		}

		// Symbols of all referred dictionaries.
		int symbolIndex = 0;
		// Symbols are concatenated in the order the segments are referred to. A symbol's index is
		// its dictionary's offset plus its position in that dictionary.
		BitImage[] symbols = new BitImage[symbolCount];
		foreach (ArrangementBase dictionary in dictionaries)
		{
			if (dictionary.ChannelInfo.GetSegmentType() == 0)
			{
				BitImage[] dictionarySymbols = ((ScanDecoder2)dictionary).Segments();
				for (int k = 0; k < dictionarySymbols.Length; k++)
				{
					symbols[symbolIndex] = dictionarySymbols[k];
					symbolIndex++;
				}
			}
		}

		// These tables stay null when Huffman coding is off, or when a selection value has no
		// matching branch below.
		int[][] firstSTable = null;
		int[][] deltaSTable = null;
		int[][] deltaTTable = null;
		int[][] refinementWidthTable = null;
		int[][] refinementHeightTable = null;
		int[][] refinementXTable = null;
		int[][] refinementYTable = null;
		int[][] refinementSizeTable = null;

		bool huffman = _regionFlags.GetValue(StringResolver.Decode(-75950007)) != 0;
		if (huffman)
		{
			// Each flag field picks one predefined table by value: 0 selects the first table
			// listed, 1 the second, and 2 the third where one is offered.
			int selection = _huffmanFlags.GetValue(StringResolver.Decode(-75949591));
			if (selection == 0)
			{
				firstSTable = _huffman.CodeTableSix;
			}
			else if (selection == 1)
			{
				firstSTable = _huffman.CodeTableSeven;
			}

			selection = _huffmanFlags.GetValue(StringResolver.Decode(-75949570));
			if (selection == 0)
			{
				deltaSTable = _huffman.CodeTableEight;
			}
			else if (selection == 1)
			{
				deltaSTable = _huffman.CodeTableNine;
			}
			else if (selection == 2)
			{
				deltaSTable = _huffman.CodeTableTen;
			}

			selection = _huffmanFlags.GetValue(StringResolver.Decode(-75949681));
			if (selection == 0)
			{
				deltaTTable = _huffman.CodeTableEleven;
			}
			else if (selection == 1)
			{
				deltaTTable = _huffman.CodeTableTwelve;
			}
			else if (selection == 2)
			{
				deltaTTable = _huffman.CodeTableThirteen;
			}

			selection = _huffmanFlags.GetValue(StringResolver.Decode(-75949668));
			if (selection == 0)
			{
				refinementWidthTable = _huffman.CodeTableFourteen;
			}
			else if (selection == 1)
			{
				refinementWidthTable = _huffman.CodeTableFifteen;
			}

			selection = _huffmanFlags.GetValue(StringResolver.Decode(-75949662));
			if (selection == 0)
			{
				refinementHeightTable = _huffman.CodeTableFourteen;
			}
			else if (selection == 1)
			{
				refinementHeightTable = _huffman.CodeTableFifteen;
			}

			selection = _huffmanFlags.GetValue(StringResolver.Decode(-75949648));
			if (selection == 0)
			{
				refinementXTable = _huffman.CodeTableFourteen;
			}
			else if (selection == 1)
			{
				refinementXTable = _huffman.CodeTableFifteen;
			}

			selection = _huffmanFlags.GetValue(StringResolver.Decode(-75949754));
			if (selection == 0)
			{
				refinementYTable = _huffman.CodeTableFourteen;
			}
			else if (selection == 1)
			{
				refinementYTable = _huffman.CodeTableFifteen;
			}

			// The size table is set only when this flag is 0.
			if (_huffmanFlags.GetValue(StringResolver.Decode(-75949740)) == 0)
			{
				refinementSizeTable = _huffman.CodeTableOne;
			}
		}

		// Thirty-five run-length code rows plus a terminator row. The symbol table also has one
		// extra row, for its own terminator.
		int[][] runLengthTable = _arrays.NewIntJagged(36, 4);
		int[][] symbolCodeTable = _arrays.NewIntJagged(symbolCount + 1, 4);
		if (huffman)
		{
			EntropySource.FinishReading();

			// Run length codes.
			int i;
			for (i = 0; i < 32; i++)
			{
				// Values 0 to 31 each get a 4-bit code length read from the stream, with no extra
				// bits.
				runLengthTable[i] = new int[] { i, EntropySource.ReadIntAt(4), 0, 0 };
			}
			// These three rows have their base values with 2, 3 and 7 extra bits, and each takes
			// its 4-bit code length from the stream.
			runLengthTable[32] = new int[] { 259, EntropySource.ReadIntAt(4), 2, 0 };
			runLengthTable[33] = new int[] { 515, EntropySource.ReadIntAt(4), 3, 0 };
			runLengthTable[34] = new int[] { 523, EntropySource.ReadIntAt(4), 7, 0 };
			runLengthTable[35] = new int[] { 0, 0, _huffman.TerminatorMarker };
			// The 35 rows read above become canonical codes. The terminator row marks the end of
			// the table.
			runLengthTable = _huffman.BuildCanonicalCodes(runLengthTable, 35);

			// Symbol code lengths.
			for (i = 0; i < symbolCount; i++)
			{
				symbolCodeTable[i] = new int[] { i, 0, 0, 0 };
			}

			i = 0;
			// Runs may set several code lengths per decoded value, and each run stops at
			// symbolCount so it cannot overflow the table.
			while (i < symbolCount)
			{
				int code = Decoder.DecodeSymbol(runLengthTable).AsInt();
				// Values above 512 give a run of zero lengths. For example, 515 sets the next 3
				// symbols to 0.
				if (code > 512)
				{
					code -= 512;
					for (; code != 0 && i < symbolCount; code--)
					{
						symbolCodeTable[i++][1] = 0;
					}
				}
				else if (code > 256)
				{
					// Values from 257 to 512 repeat the previous length. For example, 259 copies
					// it 3 times, and at index 0 the copied length is 0.
					code -= 256;
					for (; code != 0 && i < symbolCount; i++, code--)
					{
						symbolCodeTable[i][1] = i > 0 ? symbolCodeTable[i - 1][1] : 0;
					}
				}
				else
				{
					// Values of 256 or less are stored directly as the symbol's code length.
					symbolCodeTable[i++][1] = code;
				}
			}
			// The extra row ends the table before canonical codes are built from the symbolCount
			// real rows.
			symbolCodeTable[symbolCount][1] = 0;
			symbolCodeTable[symbolCount][2] = _huffman.TerminatorMarker;
			symbolCodeTable = _huffman.BuildCanonicalCodes(symbolCodeTable, symbolCount);

			EntropySource.FinishReading();
		}
		else
		{
			// The arithmetic path has no symbol table. The integer statistics are sized by the
			// symbol code length, and they must be reset before the coder starts.
			symbolCodeTable = null;
			Coder.ResetIntStats(symbolCodeLength);
			Coder.Start();
		}

		bool refinement = _regionFlags.GetValue(StringResolver.Decode(-75949989)) != 0;
		int logStripSize = _regionFlags.GetValue(StringResolver.Decode(-75949973));
		int defaultPixel = _regionFlags.GetValue(StringResolver.Decode(-75950045));
		int combinationOperator = _regionFlags.GetValue(StringResolver.Decode(-75950062));
		bool transposed = _regionFlags.GetValue(StringResolver.Decode(-75950067)) != 0;
		int referenceCorner = _regionFlags.GetValue(StringResolver.Decode(-75949956));
		int offset = _regionFlags.GetValue(StringResolver.Decode(-75950026));
		int refinementTemplate = _regionFlags.GetValue(StringResolver.Decode(-75949627));
		if (refinement)
		{
			// Refinement statistics are reset for the chosen template only when refinement is
			// used.
			Coder.ResetRefinementStats(refinementTemplate, (Callback2)null);
		}

		BitImage region = new BitImage(FirstIndex, SecondIndex, Coder, Decoder, Stream2);
		region.DecodeTextRegion(huffman, refinement, _instanceCount, logStripSize, symbolCount, symbolCodeTable, symbolCodeLength, symbols, defaultPixel, combinationOperator, transposed, referenceCorner, offset, firstSTable, deltaSTable, deltaTTable, refinementWidthTable, refinementHeightTable, refinementXTable, refinementYTable, refinementSizeTable, refinementTemplate, _refinementAtX, _refinementAtY, EntropySource);

		if (_composeToPage)
		{
			// The page bitmap comes from the segment this one is associated with. The combination
			// operator is read from the configuration, and the region is placed at ThirdIndex,
			// FourthIndex.
			BitImage pageBitmap = EntropySource.FindTypedItem(ChannelInfo.GetPageAssociation()).GetPageBitmap();
			int pageCombination = Config.GetValue(StringResolver.Decode(-75608833));
			pageBitmap.Compose(region, ThirdIndex, FourthIndex, (long)pageCombination);
		}
		else
		{
			// Stored regions carry their segment number so that later segments can find them.
			region.Marker = ChannelInfo.GetSegmentNumber();
			EntropySource.AddObject(region);
		}

		EntropySource.FinishReading();
	}

	private void ReadRegionFlags()
	{
		// Two shorts are combined into the 16-bit region flags.
		short[] flagBuffer = new short[2];
		EntropySource.ReadShortBlock(flagBuffer);
		int flags = _allocator.ReadInt16(flagBuffer);
		_regionFlags.SetFlags(flags);

		// The Huffman flags are present in the stream only when the same flag Initialize tests for
		// Huffman coding is set. They must be read in this order, or later reads shift.
		if (_regionFlags.GetValue(StringResolver.Decode(-75950007)) != 0)
		{
			short[] huffmanBuffer = new short[2];
			EntropySource.ReadShortBlock(huffmanBuffer);
			flags = _allocator.ReadInt16(huffmanBuffer);
			_huffmanFlags.SetFlags(flags);
		}

		bool refinement = _regionFlags.GetValue(StringResolver.Decode(-75949989)) != 0;
		int refinementTemplate = _regionFlags.GetValue(StringResolver.Decode(-75949627));
		// The four offsets follow only with refinement on and template 0. They are read as X0, Y0,
		// X1, Y1.
		if (refinement && refinementTemplate == 0)
		{
			_refinementAtX[0] = ReadShortValue();
			_refinementAtY[0] = ReadShortValue();
			_refinementAtX[1] = ReadShortValue();
			_refinementAtY[1] = ReadShortValue();
		}
	}
}
