/*
 * Decodes a symbol dictionary segment into bitmaps. Decode first calls ReadHeader for the flags,
 * AT offsets and the export and new symbol counts, then takes the exported symbols of referred
 * dictionary segments as the first inputs. New symbols are decoded in height classes, each as a
 * generic bitmap, a refinement of one earlier symbol, an aggregate text region, or, in Huffman
 * mode, a slice of one collective bitmap. Alternating export runs then pick the symbols kept in
 * exportedSymbols, which later dictionaries read along with any retained arithmetic contexts, so
 * referred segments must be decoded first.
 */
using System;
using System.IO;

internal sealed class ScanDecoder2 : ArrangementBase
{
	/// <summary>
	/// Declared export count from ReadHeader; it sizes exportedSymbols and bounds the export runs.
	/// </summary>
	private int exportedCount;

	private int newCount;

	private BitImage[] exportedSymbols;

	/// <summary>
	/// Arithmetic contexts kept when the retain flag is set, for reuse by a later dictionary that
	/// refers to this one.
	/// </summary>
	private Callback2 genericContext;

	private Callback2 refinementContext;

	private AccessFlagsDecoder flags = new AccessFlagsDecoder();

	private HuffmanDecoder huffmanTables = new HuffmanDecoder();

	private ArrayAllocator arrayAllocator = new ArrayAllocator();

	private JaggedArrayFactory jaggedFactory = new JaggedArrayFactory();

	/// <summary>
	/// AT pixel offsets for generic decoding, read as x,y pairs; template 0 fills four pairs, other
	/// templates fill one.
	/// </summary>
	private short[] atX = new short[4];

	private short[] atY = new short[4];

	private short[] refinementAtX = new short[2];

	private short[] refinementAtY = new short[2];

	public ScanDecoder2(DocumentLoader2 loader) : base(loader)
	{
	}

	internal int SegmentCount()
	{
		return this.exportedCount;
	}

	internal void SegmentCount(int value)
	{
		this.exportedCount = value;
	}

	public override void Decode()
	{
		this.ReadHeader();
		int inputSymbolCount = 0;
		// Sums the exports of each referred segment whose aghp.aijk() is 0; those segments are
		// cast to ScanDecoder2.
		int referredCount = aghp.aijm();
		int[] referredSegments = aghp.aijr();
		for (int i = 0; i < referredCount; i++)
		{
			ArrangementBase segment = aght.FindItemByKey(referredSegments[i]);
			if (segment.aghp.aijk() == 0)
			{
				inputSymbolCount += ((ScanDecoder2)segment).exportedCount;
			}
		}
		long totalSymbols = (long)inputSymbolCount + this.newCount;
		// A negative sum means the int addition wrapped, and the long total catches an overflow of
		// inputs plus new symbols.
		if (inputSymbolCount < 0 || totalSymbols > int.MaxValue || this.exportedCount > totalSymbols)
		{
			throw new InvalidDataException("Invalid symbol dictionary symbol counts.");
		}
		// Bits per symbol id, the smallest n with 2^n at least the total: 5 symbols give 3, and 1
		// symbol gives 0. The value >= 0 test ends the loop if the shift wraps.
		int symbolCodeLength = 0;
		for (int value = 1; value < inputSymbolCount + this.newCount && value >= 0; value <<= 1)
		{
			symbolCodeLength++;
		}
		BitImage[] symbols = new BitImage[inputSymbolCount + this.newCount];
		int symbolIndex = 0;
		// Inputs are placed first, in referral order. lastDictionary ends as the last referred
		// dictionary, whose contexts are the only ones reused.
		ScanDecoder2 lastDictionary = null;
		for (int i = 0; i < referredCount; i++)
		{
			ArrangementBase segment = aght.FindItemByKey(referredSegments[i]);
			if (segment.aghp.aijk() == 0)
			{
				lastDictionary = (ScanDecoder2)segment;
				for (int j = 0; j < lastDictionary.exportedCount; j++)
				{
					symbols[symbolIndex++] = lastDictionary.exportedSymbols[j];
				}
			}
		}
		int[][] heightTable = null;
		int[][] widthTable = null;
		int[][] bitmapSizeTable = null;
		int[][] aggregateTable = null;
		bool huffman = this.flags.GetValue(StringResolver.Decode(-75931397)) != 0;
		int heightSelection = this.flags.GetValue(StringResolver.Decode(-75931494));
		int widthSelection = this.flags.GetValue(StringResolver.Decode(-75931477));
		int bitmapSizeSelection = this.flags.GetValue(StringResolver.Decode(-75931464));
		int aggregateSelection = this.flags.GetValue(StringResolver.Decode(-75931582));
		// Standard tables by selection: height 0/1 picks table four/five, width 0/1 picks
		// two/three, and bitmap size 0 and aggregate 0 pick table one.
		if (huffman)
		{
			if (heightSelection == 0)
			{
				heightTable = this.huffmanTables.CodeTableFour;
			}
			else if (heightSelection == 1)
			{
				heightTable = this.huffmanTables.CodeTableFive;
			}
			if (widthSelection == 0)
			{
				widthTable = this.huffmanTables.CodeTableTwo;
			}
			else if (widthSelection == 1)
			{
				widthTable = this.huffmanTables.CodeTableThree;
			}
			if (bitmapSizeSelection == 0)
			{
				bitmapSizeTable = this.huffmanTables.CodeTableOne;
			}
			if (aggregateSelection == 0)
			{
				aggregateTable = this.huffmanTables.CodeTableOne;
			}
		}
		int contextUsed = this.flags.GetValue(StringResolver.Decode(-75931563));
		int template = this.flags.GetValue(StringResolver.Decode(-75931641));
		if (!huffman)
		{
			// Reuses the last referred dictionary's generic context only when contextUsed is set;
			// otherwise null is passed.
			if (contextUsed != 0 && lastDictionary != null)
			{
				aghr.zyp(template, lastDictionary.genericContext);
			}
			else
			{
				aghr.zyp(template, (Callback2)null);
			}
			aghr.zyp(symbolCodeLength);
			aghr.zyp();
		}
		int refinementAggregate = this.flags.GetValue(StringResolver.Decode(-75931403));
		int refinementTemplate = this.flags.GetValue(StringResolver.Decode(-75931627));
		if (refinementAggregate != 0)
		{
			if (contextUsed != 0 && lastDictionary != null)
			{
				aghr.zyq(refinementTemplate, lastDictionary.refinementContext);
			}
			else
			{
				aghr.zyq(refinementTemplate, (Callback2)null);
			}
		}
		int[] symbolWidths = new int[this.newCount];
		int classHeight = 0;
		int newIndex = 0;
		// Each outer pass is one height class, and the decoded delta adds to classHeight: deltas 8
		// then 2 give classes of height 8 and 10.
		while (newIndex < this.newCount)
		{
			int heightDelta;
			if (huffman)
			{
				heightDelta = aghq.DecodeSymbol(heightTable).GetValue();
			}
			else
			{
				heightDelta = aghr.zyp(aghr.zyb()).GetValue();
			}
			classHeight += heightDelta;
			int symbolWidth = 0;
			int totalWidth = 0;
			int firstInClass = newIndex;
			while (true)
			{
				ProbeResult widthDelta;
				if (huffman)
				{
					widthDelta = aghq.DecodeSymbol(widthTable);
				}
				else
				{
					widthDelta = aghr.zyp(aghr.zyc());
				}
				// A result with IsEnabled() false ends the class. Widths add up the same way, so
				// deltas 3 then 2 give widths 3 and 5.
				if (!widthDelta.IsEnabled())
				{
					break;
				}
				// The check comes before any write, so extra symbols in the stream cannot run past
				// symbols or symbolWidths.
				if (newIndex >= this.newCount)
				{
					throw new InvalidDataException("Symbol dictionary contains more symbols than declared.");
				}
				symbolWidth += widthDelta.GetValue();
				// Huffman mode without refinement only records widths; the bitmaps are cut from
				// the collective bitmap once the class ends.
				if (huffman && refinementAggregate == 0)
				{
					symbolWidths[newIndex] = symbolWidth;
					totalWidth += symbolWidth;
				}
				else if (refinementAggregate == 1)
				{
					int instanceCount;
					if (huffman)
					{
						instanceCount = aghq.DecodeSymbol(aggregateTable).GetValue();
					}
					else
					{
						instanceCount = aghr.zyp(aghr.zye()).GetValue();
					}
					// One instance is a refinement of a single earlier symbol shifted by deltaX
					// and deltaY; more instances are decoded as a text region over every symbol
					// known so far.
					if (instanceCount == 1)
					{
						int referenceId;
						int deltaX;
						int deltaY;
						if (huffman)
						{
							referenceId = aght.ReadIntAt(symbolCodeLength);
							deltaX = aghq.DecodeSymbol(this.huffmanTables.CodeTableFifteen).GetValue();
							deltaY = aghq.DecodeSymbol(this.huffmanTables.CodeTableFifteen).GetValue();
							aght.FinishReading();
							aghr.zyp();
						}
						else
						{
							referenceId = (int)aghr.zyp((long)symbolCodeLength, aghr.zyo());
							deltaX = aghr.zyp(aghr.zyj()).GetValue();
							deltaY = aghr.zyp(aghr.zyk()).GetValue();
						}
						// Only inputs and new symbols already decoded may be referenced: with 3
						// inputs, while decoding new symbol 1, ids 0 to 3 are valid.
						if (referenceId < 0 || referenceId >= inputSymbolCount + newIndex)
						{
							throw new InvalidDataException("Invalid symbol reference in symbol dictionary.");
						}
						BitImage referenceSymbol = symbols[referenceId];
						BitImage refined = new BitImage(symbolWidth, classHeight, aghr, aghq, aghs);
						refined.DecodeRefinement(refinementTemplate, false, referenceSymbol, deltaX, deltaY, this.refinementAtX, this.refinementAtY);
						symbols[inputSymbolCount + newIndex] = refined;
					}
					else
					{
						BitImage aggregate = new BitImage(symbolWidth, classHeight, aghr, aghq, aghs);
						aggregate.DecodeTextRegion(huffman, true, instanceCount, 0, inputSymbolCount + newIndex, null, symbolCodeLength, symbols, 0, 0, false, 1, 0, this.huffmanTables.CodeTableSix, this.huffmanTables.CodeTableEight, this.huffmanTables.CodeTableEleven, this.huffmanTables.CodeTableFifteen, this.huffmanTables.CodeTableFifteen, this.huffmanTables.CodeTableFifteen, this.huffmanTables.CodeTableFifteen, this.huffmanTables.CodeTableOne, refinementTemplate, this.refinementAtX, this.refinementAtY, aght);
						symbols[inputSymbolCount + newIndex] = aggregate;
					}
				}
				else
				{
					// Plain arithmetic case: a generic bitmap using the header's template and AT
					// offsets.
					BitImage symbol = new BitImage(symbolWidth, classHeight, aghr, aghq, aghs);
					symbol.DecodeBitmap(false, template, false, false, null, this.atX, this.atY, 0);
					symbols[inputSymbolCount + newIndex] = symbol;
				}
				newIndex++;
			}
			if (huffman && refinementAggregate == 0)
			{
				// All symbols of the class sit side by side in one bitmap; a size of 0 means raw
				// rows follow.
				int bitmapSize = aghq.DecodeSymbol(bitmapSizeTable).GetValue();
				aght.FinishReading();
				BitImage collective = new BitImage(totalWidth, classHeight, aghr, aghq, aghs);
				if (bitmapSize == 0)
				{
					// spareBits counts the used bits in each row's last byte. A width of 10 gives
					// 2 bytes per row and reads bits 7 and 6 of the second byte; a multiple of 8
					// uses all eight bits.
					int spareBits = totalWidth % 8;
					int bytesPerRow = (int)Math.Ceiling(totalWidth / 8d);
					// Byte-padded rows are read as one block and split per row, then pixels are
					// set most significant bit first.
					short[] data = new short[classHeight * ((totalWidth + 7) >> 3)];
					aght.ReadShortBlock(data);
					short[][] rows = this.jaggedFactory.NewShortJagged(classHeight, bytesPerRow);
					int position = 0;
					for (int row = 0; row < classHeight; row++)
					{
						for (int column = 0; column < bytesPerRow; column++)
						{
							rows[row][column] = data[position];
							position++;
						}
					}
					int pixelRow = 0;
					int pixelColumn = 0;
					for (int row = 0; row < classHeight; row++)
					{
						for (int column = 0; column < bytesPerRow; column++)
						{
							if (column == bytesPerRow - 1)
							{
								short current = rows[row][column];
								for (int bit = 7; bit >= (spareBits == 0 ? 0 : 8 - spareBits); bit--)
								{
									short mask = (short)(1 << bit);
									int pixel = (current & mask) >> bit;
									collective.SetPixel(pixelColumn, pixelRow, pixel);
									pixelColumn++;
								}
								pixelRow++;
								pixelColumn = 0;
							}
							else
							{
								short current = rows[row][column];
								for (int bit = 7; bit >= 0; bit--)
								{
									short mask = (short)(1 << bit);
									int pixel = (current & mask) >> bit;
									collective.SetPixel(pixelColumn, pixelRow, pixel);
									pixelColumn++;
								}
							}
						}
					}
				}
				else
				{
					// Otherwise bitmapSize is passed to DecodeBitmap with its first flag set and
					// no AT data.
					collective.DecodeBitmap(true, 0, false, false, null, null, null, bitmapSize);
				}
				int offset = 0;
				// Symbols are cut left to right in decode order, so widths 3, 5 and 4 start at x
				// 0, 3 and 8.
				for (; firstInClass < newIndex; firstInClass++)
				{
					symbols[inputSymbolCount + firstInClass] = collective.Crop(offset, 0, symbolWidths[firstInClass], classHeight);
					offset += symbolWidths[firstInClass];
				}
			}
		}
		this.exportedSymbols = new BitImage[this.exportedCount];
		int exportIndex = 0;
		int symbolPosition = 0;
		bool exportFlag = false;
		// Runs alternate, starting with a skipped run: with 5 symbols, runs of 2 then 3 skip
		// symbols 0 and 1 and export symbols 2 to 4.
		while (symbolPosition < inputSymbolCount + this.newCount)
		{
			int runLength;
			if (huffman)
			{
				runLength = aghq.DecodeSymbol(this.huffmanTables.CodeTableOne).GetValue();
			}
			else
			{
				runLength = aghr.zyp(aghr.zyd()).GetValue();
			}
			if (runLength < 0 || runLength > inputSymbolCount + this.newCount - symbolPosition)
			{
				throw new InvalidDataException("Invalid export run length in symbol dictionary.");
			}
			if (exportFlag)
			{
				if (runLength > this.exportedCount - exportIndex)
				{
					throw new InvalidDataException("Symbol dictionary exports more symbols than declared.");
				}
				for (int i = 0; i < runLength; i++)
				{
					this.exportedSymbols[exportIndex++] = symbols[symbolPosition++];
				}
			}
			else
			{
				symbolPosition += runLength;
			}
			exportFlag = !exportFlag;
		}
		int contextRetained = this.flags.GetValue(StringResolver.Decode(-75931522));
		// Contexts are retained only in arithmetic mode, and the refinement context only when
		// refinement or aggregation was used.
		if (!huffman && contextRetained == 1)
		{
			this.genericContext = aghr.IsMatchModel().aqlz();
			if (refinementAggregate == 1)
			{
				this.refinementContext = aghr.IsRepModel().aqlz();
			}
		}
		aght.FinishReading();
	}

	/// <summary>
	/// Reads in stream order: two flag bytes, the AT offsets the flags call for, then the four-byte
	/// export and new counts.
	/// </summary>
	private void ReadHeader()
	{
		short[] flagBytes = new short[2];
		aght.ReadShortBlock(flagBytes);
		int flagValue = this.arrayAllocator.agde(flagBytes);
		this.flags.SetFlags(flagValue);
		int huffman = this.flags.GetValue(StringResolver.Decode(-75931397));
		int template = this.flags.GetValue(StringResolver.Decode(-75931641));
		if (huffman == 0)
		{
			if (template == 0)
			{
				this.atX[0] = aghv();
				this.atY[0] = aghv();
				this.atX[1] = aghv();
				this.atY[1] = aghv();
				this.atX[2] = aghv();
				this.atY[2] = aghv();
				this.atX[3] = aghv();
				this.atY[3] = aghv();
			}
			else
			{
				this.atX[0] = aghv();
				this.atY[0] = aghv();
			}
		}
		int refinementAggregate = this.flags.GetValue(StringResolver.Decode(-75931403));
		int refinementTemplate = this.flags.GetValue(StringResolver.Decode(-75931627));
		if (refinementAggregate != 0 && refinementTemplate == 0)
		{
			this.refinementAtX[0] = aghv();
			this.refinementAtY[0] = aghv();
			this.refinementAtX[1] = aghv();
			this.refinementAtY[1] = aghv();
		}
		short[] exportedBytes = new short[4];
		aght.ReadShortBlock(exportedBytes);
		this.exportedCount = this.arrayAllocator.agdd(exportedBytes);
		short[] newBytes = new short[4];
		aght.ReadShortBlock(newBytes);
		this.newCount = this.arrayAllocator.agdd(newBytes);
		if (this.exportedCount < 0 || this.newCount < 0)
		{
			throw new InvalidDataException("Invalid symbol dictionary header.");
		}
	}

	/// <summary>
	/// Null until Decode has run.
	/// </summary>
	public BitImage[] Segments()
	{
		return this.exportedSymbols;
	}
}
