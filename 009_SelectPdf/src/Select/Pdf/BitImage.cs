/*
 * Holds a one-bit-per-pixel image in a row-major BitArray and fills it from a coded stream in one
 * of several ways. DecodeBitmap either reads MMR-style colour-change positions through the blob
 * table or decodes each pixel with the range decoder, using a context built from pixels already
 * decoded. DecodeRefinement decodes a new image against a shifted reference image.
 * DecodeTextRegion places stored or refined symbol images onto the page through Compose. Images
 * made by Crop and by refinement reuse the same decoder, Huffman decoder and blob table, so they
 * read from one shared stream in call order; ToBytes then packs the result into byte-aligned rows.
 */
using Microsoft.Extensions.Logging;
using System.Collections;
using System.Drawing.Imaging;

namespace Select.Pdf
{
	/// <summary>
	/// Pixel values are 0 or 1. Writes to coordinates outside the image are dropped, and reads
	/// whose index falls outside the bit array return 0.
	/// </summary>
	internal sealed class BitImage
	{
		private int width;

		private int height;

		private int bytesPerLine;

		/// <summary>
		/// Pixel (x, y) is bit y*width+x; the array is sized width*height in the constructor and
		/// replaced by Resize.
		/// </summary>
		private BitArray bits;

		/// <summary>
		/// These three decoders are handed on to every image this one creates, so all of them read
		/// from the same stream position.
		/// </summary>
		private LzmaDecoder decoder;

		private HuffmanDecoder huffmanDecoder;

		private BlobTable blobTable;

		private ArrayAllocator allocator = new ArrayAllocator();

		internal int Marker;

		internal BitImage(int width, int height, LzmaDecoder decoder, HuffmanDecoder huffmanDecoder, BlobTable blobTable)
		{
			this.width = width;
			this.height = height;
			this.decoder = decoder;
			this.huffmanDecoder = huffmanDecoder;
			this.blobTable = blobTable;
			// ToBytes pads each row to whole bytes; for example, width 10 gives (10+7)>>3 = 2
			// bytes per row.
			bytesPerLine = (width + 7) >> 3;
			bits = new BitArray(width * height);
		}

		internal int GetWidth()
		{
			return width;
		}

		internal int GetHeight()
		{
			return height;
		}

		/// <summary>
		/// atX and atY give offsets of the adjustable context pixels relative to the current pixel;
		/// template 0 uses four of them and the other templates use only the first. A non-negative
		/// dataLength is passed to the blob table after MMR decoding.
		/// </summary>
		internal void DecodeBitmap(bool useMmr, int template, bool typicalPrediction, bool useSkip, BitImage skipBitmap, short[] atX, short[] atY, int dataLength)
		{
			if (useMmr)
			{
				blobTable.nfo();
				// Both lines list the columns where colour changes, alternating between the start
				// and the end of a run of set pixels, and end with width; the extra two slots hold
				// the terminators.
				int[] referenceLine = new int[width + 2];
				int[] codingLine = new int[width + 2];
				// Starting with two width entries gives row 0 an empty reference line, meaning no
				// set pixels above it.
				codingLine[0] = width;
				codingLine[1] = width;
				for (int row = 0; row < height; row++)
				{
					// Copy the previous row's changes into the reference line, then add two width
					// terminators so that reading referenceIndex+1 stays on filled entries.
					int index = 0;
					while (codingLine[index] < width)
					{
						referenceLine[index] = codingLine[index];
						index++;
					}
					referenceLine[index] = width;
					referenceLine[index + 1] = width;
					int referenceIndex = 0;
					int codingIndex = 0;
					// a0 is the current column; each code moves it forward until it reaches width.
					int a0 = 0;
					do
					{
						int code = blobTable.nfq();
						switch (code)
						{
						// Code 0 moves a0 to the reference change after the next one and records
						// no change, so the current run continues.
						case 0:
							if (referenceLine[referenceIndex] < width)
							{
								a0 = referenceLine[referenceIndex + 1];
								referenceIndex += 2;
							}
							break;
						case 1:
						{
							int run;
							// Two run lengths are read, each summed from parts until a part below
							// 64 ends it; for example, parts 128 then 5 give 133. The parity of
							// codingIndex, that is whether the next run starts clear or set,
							// decides which table is read first.
							if ((codingIndex & 1) != 0)
							{
								code = 0;
								int part;
								do
								{
									code += (part = blobTable.nfs());
								}
								while (part >= 64);
								run = 0;
								do
								{
									run += (part = blobTable.nfr());
								}
								while (part >= 64);
							}
							else
							{
								code = 0;
								int part;
								do
								{
									code += (part = blobTable.nfr());
								}
								while (part >= 64);
								run = 0;
								do
								{
									run += (part = blobTable.nfs());
								}
								while (part >= 64);
							}
							// Two zero runs add nothing; otherwise both run ends are stored and
							// referenceIndex skips the reference changes at or before a0.
							if (code > 0 || run > 0)
							{
								codingLine[codingIndex++] = (a0 += code);
								codingLine[codingIndex++] = (a0 += run);
								while (referenceLine[referenceIndex] <= a0 && referenceLine[referenceIndex] < width)
								{
									referenceIndex += 2;
								}
							}
							break;
						}
						// Code 2 places the change exactly on the reference change; codes 3, 5 and
						// 7 place it 1, 2 or 3 columns to the right, and codes 4, 6 and 8 the same
						// distance to the left.
						case 2:
							codingLine[codingIndex++] = (a0 = referenceLine[referenceIndex]);
							if (referenceLine[referenceIndex] < width)
							{
								referenceIndex++;
							}
							break;
						case 3:
							codingLine[codingIndex++] = (a0 = referenceLine[referenceIndex] + 1);
							if (referenceLine[referenceIndex] < width)
							{
								referenceIndex++;
								// Stepping by two keeps referenceIndex on changes of the same
								// kind, start or end, as the next one expected.
								while (referenceLine[referenceIndex] <= a0 && referenceLine[referenceIndex] < width)
								{
									referenceIndex += 2;
								}
							}
							break;
						case 5:
							codingLine[codingIndex++] = (a0 = referenceLine[referenceIndex] + 2);
							if (referenceLine[referenceIndex] < width)
							{
								referenceIndex++;
								while (referenceLine[referenceIndex] <= a0 && referenceLine[referenceIndex] < width)
								{
									referenceIndex += 2;
								}
							}
							break;
						case 7:
							codingLine[codingIndex++] = (a0 = referenceLine[referenceIndex] + 3);
							if (referenceLine[referenceIndex] < width)
							{
								referenceIndex++;
								while (referenceLine[referenceIndex] <= a0 && referenceLine[referenceIndex] < width)
								{
									referenceIndex += 2;
								}
							}
							break;
						case 4:
							try
							{
								codingLine[codingIndex++] = (a0 = referenceLine[referenceIndex] - 1);
								// The left-offset codes step referenceIndex back by one, or
								// forward when it is already at 0, before skipping ahead.
								if (referenceIndex > 0)
								{
									referenceIndex--;
								}
								else
								{
									referenceIndex++;
								}
								while (referenceLine[referenceIndex] <= a0 && referenceLine[referenceIndex] < width)
								{
									referenceIndex += 2;
								}
							}
							catch
							{
							}
							break;
						case 6:
							codingLine[codingIndex++] = (a0 = referenceLine[referenceIndex] - 2);
							if (referenceIndex > 0)
							{
								referenceIndex--;
							}
							else
							{
								referenceIndex++;
							}
							while (referenceLine[referenceIndex] <= a0 && referenceLine[referenceIndex] < width)
							{
								referenceIndex += 2;
							}
							break;
						case 8:
							codingLine[codingIndex++] = (a0 = referenceLine[referenceIndex] - 3);
							if (referenceIndex > 0)
							{
								referenceIndex--;
							}
							else
							{
								referenceIndex++;
							}
							while (referenceLine[referenceIndex] <= a0 && referenceLine[referenceIndex] < width)
							{
								referenceIndex += 2;
							}
							break;
						}
					}
					while (a0 < width);
					// Terminate this row's change list so that both the fill loop and the next
					// row's copy stop here.
					codingLine[codingIndex++] = width;
					// Set pixels from each even change up to the following odd one; for example,
					// width 8 with changes 2, 5, 8 sets columns 2, 3 and 4.
					int changeIndex = 0;
					while (codingLine[changeIndex] < width)
					{
						int col = codingLine[changeIndex];
						while (col < codingLine[changeIndex + 1])
						{
							SetPixel(col, row, 1);
							col++;
						}
						changeIndex += 2;
					}
				}
				// Let the blob table finish the data, with the given length when one was passed
				// and otherwise through nfp.
				if (dataLength >= 0)
				{
					blobTable.nfo(dataLength);
				}
				else
				{
					blobTable.nfp();
				}
			}
			else
			{
				// The cursors read pixels of this same image, so rows above the current one must
				// already be decoded.
				GridCursor row2Cursor = new GridCursor(this);
				GridCursor row1Cursor = new GridCursor(this);
				GridCursor at1Cursor = new GridCursor(this);
				GridCursor at2Cursor = new GridCursor(this);
				GridCursor at3Cursor = new GridCursor(this);
				GridCursor at4Cursor = new GridCursor(this);
				long predictionContext = 0L;
				// Each template decodes its row-typical flag with its own fixed context.
				if (typicalPrediction)
				{
					switch (template)
					{
					case 0:
						predictionContext = 14675L;
						break;
					case 1:
						predictionContext = 1946L;
						break;
					case 2:
						predictionContext = 227L;
						break;
					case 3:
						predictionContext = 394L;
						break;
					}
				}
				bool lineTypical = false;
				for (int row = 0; row < height; row++)
				{
					if (typicalPrediction)
					{
						// A decoded 1 toggles the flag rather than setting it. While the flag is
						// on, the row is copied from the one above and no pixel bits are read. On
						// row 0 the copy reads row -1, which GetPixel returns as 0.
						if (decoder.DecodeBit(predictionContext, decoder.IsMatchModel()) != 0)
						{
							lineTypical = !lineTypical;
						}
						if (lineTypical)
						{
							CopyRow(row, row - 1);
							continue;
						}
					}
					switch (template)
					{
					case 0:
					{
						// Prime the sliding windows with the first bits of the two rows above;
						// after that each column adds one more bit.
						row2Cursor.SetPosition(0, row - 2);
						long line2 = row2Cursor.ReadNext();
						line2 = allocator.agdd(line2, 1u, 0) | row2Cursor.ReadNext();
						row1Cursor.SetPosition(0, row - 1);
						long line1 = row1Cursor.ReadNext();
						line1 = allocator.agdd(line1, 1u, 0) | row1Cursor.ReadNext();
						line1 = allocator.agdd(line1, 1u, 0) | row1Cursor.ReadNext();
						long line0 = 0L;
						at1Cursor.SetPosition(atX[0], row + atY[0]);
						at2Cursor.SetPosition(atX[1], row + atY[1]);
						at3Cursor.SetPosition(atX[2], row + atY[2]);
						at4Cursor.SetPosition(atX[3], row + atY[3]);
						for (int col = 0; col < width; col++)
						{
							// The context joins 3 bits from two rows up, 5 from the row above, the
							// last 4 decoded bits of this row and the four adjustable pixels. The
							// agdd counts 13, 8 and 4 match the widths of the fields below each
							// one (5+4+4, 4+4, 4), giving 16 bits.
							long context = allocator.agdd(line2, 13u, 0) | allocator.agdd(line1, 8u, 0) | allocator.agdd(line0, 4u, 0) | (at1Cursor.ReadNext() << 3) | (at2Cursor.ReadNext() << 2) | (at3Cursor.ReadNext() << 1) | at4Cursor.ReadNext();
							int bit;
							// Pixels set in the skip bitmap are not decoded; they stay clear and
							// enter the history as 0.
							if (useSkip && skipBitmap.GetPixel(col, row) != 0)
							{
								bit = 0;
							}
							else
							{
								bit = decoder.DecodeBit(context, decoder.IsMatchModel());
								if (bit != 0)
								{
									SetPixel(col, row, 1);
								}
							}
							// The masks keep only the history the context uses: 3, 5 and 4 bits.
							line2 = (allocator.agdd(line2, 1u, 0) | row2Cursor.ReadNext()) & 7;
							line1 = (allocator.agdd(line1, 1u, 0) | row1Cursor.ReadNext()) & 0x1F;
							line0 = (allocator.agdd(line0, 1u, 0) | bit) & 0xF;
						}
						break;
					}
					case 1:
					{
						row2Cursor.SetPosition(0, row - 2);
						long line2 = row2Cursor.ReadNext();
						line2 = allocator.agdd(line2, 1u, 0) | row2Cursor.ReadNext();
						line2 = allocator.agdd(line2, 1u, 0) | row2Cursor.ReadNext();
						row1Cursor.SetPosition(0, row - 1);
						long line1 = row1Cursor.ReadNext();
						line1 = allocator.agdd(line1, 1u, 0) | row1Cursor.ReadNext();
						line1 = allocator.agdd(line1, 1u, 0) | row1Cursor.ReadNext();
						long line0 = 0L;
						at1Cursor.SetPosition(atX[0], row + atY[0]);
						for (int col = 0; col < width; col++)
						{
							// Template 1 uses 4 bits from two rows up, 5 from the row above, 3
							// from this row and one adjustable pixel; the counts 9, 4 and 1 equal
							// 5+3+1, 3+1 and 1, giving 13 bits.
							long context = allocator.agdd(line2, 9u, 0) | allocator.agdd(line1, 4u, 0) | allocator.agdd(line0, 1u, 0) | at1Cursor.ReadNext();
							int bit;
							if (useSkip && skipBitmap.GetPixel(col, row) != 0)
							{
								bit = 0;
							}
							else
							{
								bit = decoder.DecodeBit(context, decoder.IsMatchModel());
								if (bit != 0)
								{
									SetPixel(col, row, 1);
								}
							}
							line2 = (allocator.agdd(line2, 1u, 0) | row2Cursor.ReadNext()) & 0xF;
							line1 = (allocator.agdd(line1, 1u, 0) | row1Cursor.ReadNext()) & 0x1F;
							line0 = (allocator.agdd(line0, 1u, 0) | bit) & 7;
						}
						break;
					}
					case 2:
					{
						row2Cursor.SetPosition(0, row - 2);
						long line2 = row2Cursor.ReadNext();
						line2 = allocator.agdd(line2, 1u, 0) | row2Cursor.ReadNext();
						row1Cursor.SetPosition(0, row - 1);
						long line1 = row1Cursor.ReadNext();
						line1 = allocator.agdd(line1, 1u, 0) | row1Cursor.ReadNext();
						long line0 = 0L;
						at1Cursor.SetPosition(atX[0], row + atY[0]);
						for (int col = 0; col < width; col++)
						{
							// Template 2 uses 3, 4 and 2 bits plus one adjustable pixel; the
							// counts 7, 3 and 1 equal 4+2+1, 2+1 and 1, giving 10 bits.
							long context = allocator.agdd(line2, 7u, 0) | allocator.agdd(line1, 3u, 0) | allocator.agdd(line0, 1u, 0) | at1Cursor.ReadNext();
							int bit;
							if (useSkip && skipBitmap.GetPixel(col, row) != 0)
							{
								bit = 0;
							}
							else
							{
								bit = decoder.DecodeBit(context, decoder.IsMatchModel());
								if (bit != 0)
								{
									SetPixel(col, row, 1);
								}
							}
							line2 = (allocator.agdd(line2, 1u, 0) | row2Cursor.ReadNext()) & 7;
							line1 = (allocator.agdd(line1, 1u, 0) | row1Cursor.ReadNext()) & 0xF;
							line0 = (allocator.agdd(line0, 1u, 0) | bit) & 3;
						}
						break;
					}
					case 3:
					{
						// Template 3 looks only at the row above and the current row.
						row1Cursor.SetPosition(0, row - 1);
						long line1 = row1Cursor.ReadNext();
						line1 = allocator.agdd(line1, 1u, 0) | row1Cursor.ReadNext();
						long line0 = 0L;
						at1Cursor.SetPosition(atX[0], row + atY[0]);
						for (int col = 0; col < width; col++)
						{
							// Template 3 uses 5 bits from the row above, 4 from this row and one
							// adjustable pixel; the counts 5 and 1 equal 4+1 and 1, giving 10
							// bits.
							long context = allocator.agdd(line1, 5u, 0) | allocator.agdd(line0, 1u, 0) | at1Cursor.ReadNext();
							int bit;
							if (useSkip && skipBitmap.GetPixel(col, row) != 0)
							{
								bit = 0;
							}
							else
							{
								bit = decoder.DecodeBit(context, decoder.IsMatchModel());
								if (bit != 0)
								{
									SetPixel(col, row, 1);
								}
							}
							line1 = (allocator.agdd(line1, 1u, 0) | row1Cursor.ReadNext()) & 0x1F;
							line0 = (allocator.agdd(line0, 1u, 0) | bit) & 0xF;
						}
						break;
					}
					}
				}
			}
		}

		/// <summary>
		/// Decodes this image pixel by pixel from its own decoded pixels and from a reference image
		/// shifted so that reference pixel (x-referenceDx, y-referenceDy) lines up with pixel (x,
		/// y).
		/// </summary>
		internal void DecodeRefinement(int template, bool typicalPrediction, BitImage reference, int referenceDx, int referenceDy, short[] atX, short[] atY)
		{
			long predictionContext;
			GridCursor aboveCursor;
			GridCursor currentCursor;
			GridCursor refAboveCursor;
			GridCursor refCenterCursor;
			GridCursor refBelowCursor;
			GridCursor atCursor;
			GridCursor refAtCursor;
			GridCursor tpAboveCursor;
			GridCursor tpCenterCursor;
			GridCursor tpBelowCursor;
			// A template other than 0 builds a 10-bit context with no adjustable pixels. Template
			// 0 builds a 13-bit context that includes pixel atX/atY[0] of this image and pixel
			// atX/atY[1] of the reference.
			if (template != 0)
			{
				predictionContext = 8L;
				aboveCursor = new GridCursor(this);
				currentCursor = new GridCursor(this);
				refAboveCursor = new GridCursor(reference);
				refCenterCursor = new GridCursor(reference);
				refBelowCursor = new GridCursor(reference);
				atCursor = new GridCursor(this);
				refAtCursor = new GridCursor(this);
				tpAboveCursor = new GridCursor(reference);
				tpCenterCursor = new GridCursor(reference);
				tpBelowCursor = new GridCursor(reference);
			}
			else
			{
				predictionContext = 16L;
				aboveCursor = new GridCursor(this);
				currentCursor = new GridCursor(this);
				refAboveCursor = new GridCursor(reference);
				refCenterCursor = new GridCursor(reference);
				refBelowCursor = new GridCursor(reference);
				atCursor = new GridCursor(this);
				refAtCursor = new GridCursor(reference);
				tpAboveCursor = new GridCursor(reference);
				tpCenterCursor = new GridCursor(reference);
				tpBelowCursor = new GridCursor(reference);
			}
			bool lineTypical = false;
			for (int row = 0; row < height; row++)
			{
				long line1;
				long refCenter;
				long refBelow;
				long tpAbove;
				long tpCenter;
				long tpBelow;
				long context;
				if (template != 0)
				{
					aboveCursor.SetPosition(0, row - 1);
					// Prime the windows before the column loop; each column then shifts one new
					// bit into each of them.
					line1 = aboveCursor.ReadNext();
					currentCursor.SetPosition(-1, row);
					refAboveCursor.SetPosition(-referenceDx, row - 1 - referenceDy);
					refCenterCursor.SetPosition(-1 - referenceDx, row - referenceDy);
					refCenter = refCenterCursor.ReadNext();
					refCenter = allocator.agdd(refCenter, 1u, 0) | refCenterCursor.ReadNext();
					refBelowCursor.SetPosition(-referenceDx, row + 1 - referenceDy);
					refBelow = refBelowCursor.ReadNext();
					tpAbove = 0L;
					tpCenter = 0L;
					tpBelow = 0L;
					// For typical prediction, three 3-bit windows cover the reference rows above,
					// at and below the aligned position.
					if (typicalPrediction)
					{
						tpAboveCursor.SetPosition(-1 - referenceDx, row - 1 - referenceDy);
						tpAbove = tpAboveCursor.ReadNext();
						tpAbove = allocator.agdd(tpAbove, 1u, 0) | tpAboveCursor.ReadNext();
						tpAbove = allocator.agdd(tpAbove, 1u, 0) | tpAboveCursor.ReadNext();
						tpCenterCursor.SetPosition(-1 - referenceDx, row - referenceDy);
						tpCenter = tpCenterCursor.ReadNext();
						tpCenter = allocator.agdd(tpCenter, 1u, 0) | tpCenterCursor.ReadNext();
						tpCenter = allocator.agdd(tpCenter, 1u, 0) | tpCenterCursor.ReadNext();
						tpBelowCursor.SetPosition(-1 - referenceDx, row + 1 - referenceDy);
						tpBelow = tpBelowCursor.ReadNext();
						tpBelow = allocator.agdd(tpBelow, 1u, 0) | tpBelowCursor.ReadNext();
						tpBelow = allocator.agdd(tpBelow, 1u, 0) | tpBelowCursor.ReadNext();
					}
					for (int col = 0; col < width; col++)
					{
						line1 = (allocator.agdd(line1, 1u, 0) | aboveCursor.ReadNext()) & 7;
						refCenter = (allocator.agdd(refCenter, 1u, 0) | refCenterCursor.ReadNext()) & 7;
						refBelow = (allocator.agdd(refBelow, 1u, 0) | refBelowCursor.ReadNext()) & 3;
						if (typicalPrediction)
						{
							tpAbove = (allocator.agdd(tpAbove, 1u, 0) | tpAboveCursor.ReadNext()) & 7;
							tpCenter = (allocator.agdd(tpCenter, 1u, 0) | tpCenterCursor.ReadNext()) & 7;
							tpBelow = (allocator.agdd(tpBelow, 1u, 0) | tpBelowCursor.ReadNext()) & 7;
							// When typical prediction is on, one toggle bit is decoded for every
							// column.
							if (decoder.DecodeBit(predictionContext, decoder.IsRepModel()) != 0)
							{
								lineTypical = !lineTypical;
							}
							// If all nine reference pixels around the position are clear, the
							// pixel is written as 0; if all are set, it is written as 1. In both
							// cases no context bit is decoded.
							if (tpAbove == 0L && tpCenter == 0L && tpBelow == 0L)
							{
								SetPixel(col, row, 0);
								continue;
							}
							if (tpAbove == 7L && tpCenter == 7L && tpBelow == 7L)
							{
								SetPixel(col, row, 1);
								continue;
							}
						}
						// The context places 3 bits of the row above at 7, the pixel to the left
						// at 6, one reference pixel above at 5, 3 reference bits of the aligned
						// row at 2 and 2 bits below at 0, 10 bits in all.
						context = allocator.agdd(line1, 7u, 0) | (currentCursor.ReadNext() << 6) | (refAboveCursor.ReadNext() << 5) | allocator.agdd(refCenter, 2u, 0) | refBelow;
						if (decoder.DecodeBit(context, decoder.IsRepModel()) == 1)
						{
							SetPixel(col, row, 1);
						}
					}
					// Skip the template 0 path below for this row.
					continue;
				}
				aboveCursor.SetPosition(0, row - 1);
				line1 = aboveCursor.ReadNext();
				currentCursor.SetPosition(-1, row);
				refAboveCursor.SetPosition(-referenceDx, row - 1 - referenceDy);
				long refAbove = refAboveCursor.ReadNext();
				refCenterCursor.SetPosition(-1 - referenceDx, row - referenceDy);
				refCenter = refCenterCursor.ReadNext();
				refCenter = allocator.agdd(refCenter, 1u, 0) | refCenterCursor.ReadNext();
				refBelowCursor.SetPosition(-1 - referenceDx, row + 1 - referenceDy);
				refBelow = refBelowCursor.ReadNext();
				refBelow = allocator.agdd(refBelow, 1u, 0) | refBelowCursor.ReadNext();
				atCursor.SetPosition(atX[0], row + atY[0]);
				refAtCursor.SetPosition(atX[1] - referenceDx, row + atY[1] - referenceDy);
				tpAbove = 0L;
				tpCenter = 0L;
				tpBelow = 0L;
				if (typicalPrediction)
				{
					tpAboveCursor.SetPosition(-1 - referenceDx, row - 1 - referenceDy);
					tpAbove = tpAboveCursor.ReadNext();
					tpAbove = allocator.agdd(tpAbove, 1u, 0) | tpAboveCursor.ReadNext();
					tpAbove = allocator.agdd(tpAbove, 1u, 0) | tpAboveCursor.ReadNext();
					tpCenterCursor.SetPosition(-1 - referenceDx, row - referenceDy);
					tpCenter = tpCenterCursor.ReadNext();
					tpCenter = allocator.agdd(tpCenter, 1u, 0) | tpCenterCursor.ReadNext();
					tpCenter = allocator.agdd(tpCenter, 1u, 0) | tpCenterCursor.ReadNext();
					tpBelowCursor.SetPosition(-1 - referenceDx, row + 1 - referenceDy);
					tpBelow = tpBelowCursor.ReadNext();
					tpBelow = allocator.agdd(tpBelow, 1u, 0) | tpBelowCursor.ReadNext();
					tpBelow = allocator.agdd(tpBelow, 1u, 0) | tpBelowCursor.ReadNext();
				}
				for (int col = 0; col < width; col++)
				{
					line1 = (allocator.agdd(line1, 1u, 0) | aboveCursor.ReadNext()) & 3;
					refAbove = (allocator.agdd(refAbove, 1u, 0) | refAboveCursor.ReadNext()) & 3;
					refCenter = (allocator.agdd(refCenter, 1u, 0) | refCenterCursor.ReadNext()) & 7;
					refBelow = (allocator.agdd(refBelow, 1u, 0) | refBelowCursor.ReadNext()) & 7;
					if (typicalPrediction)
					{
						tpAbove = (allocator.agdd(tpAbove, 1u, 0) | tpAboveCursor.ReadNext()) & 7;
						tpCenter = (allocator.agdd(tpCenter, 1u, 0) | tpCenterCursor.ReadNext()) & 7;
						tpBelow = (allocator.agdd(tpBelow, 1u, 0) | tpBelowCursor.ReadNext()) & 7;
						if (decoder.DecodeBit(predictionContext, decoder.IsRepModel()) == 1)
						{
							lineTypical = !lineTypical;
						}
						if (tpAbove == 0L && tpCenter == 0L && tpBelow == 0L)
						{
							SetPixel(col, row, 0);
							continue;
						}
						if (tpAbove == 7L && tpCenter == 7L && tpBelow == 7L)
						{
							SetPixel(col, row, 1);
							continue;
						}
					}
					// The context places 2 bits of the row above at 11, the pixel to the left at
					// 10, 2 reference bits above at 8, 3 aligned at 5, 3 below at 2 and the two
					// adjustable pixels at 1 and 0, 13 bits in all.
					context = allocator.agdd(line1, 11u, 0) | (currentCursor.ReadNext() << 10) | allocator.agdd(refAbove, 8u, 0) | allocator.agdd(refCenter, 5u, 0) | allocator.agdd(refBelow, 2u, 0) | (atCursor.ReadNext() << 1) | refAtCursor.ReadNext();
					if (decoder.DecodeBit(context, decoder.IsRepModel()) == 1)
					{
						SetPixel(col, row, 1);
					}
				}
			}
		}

		/// <summary>
		/// Draws instanceCount symbol instances onto an image filled with defaultPixel. The huffman
		/// flag decides whether each value comes from Huffman tables through huffmanDecoder and
		/// loader or from the range decoder.
		/// </summary>
		internal void DecodeTextRegion(bool huffman, bool refine, int instanceCount, int logStripSize, int symbolCount, int[][] symbolCodeTable, int symbolCodeLength, BitImage[] symbols, int defaultPixel, int combinationOperator, bool transposed, int referenceCorner, int separation, int[][] firstSTable, int[][] deltaSTable, int[][] deltaTTable, int[][] refinementWidthTable, int[][] refinementHeightTable, int[][] refinementXTable, int[][] refinementYTable, int[][] refinementSizeTable, int refinementTemplate, short[] refinementAtX, short[] refinementAtY, DocumentLoader2 loader)
		{
			// This is the strip height in rows; for example, logStripSize 2 gives 4.
			int stripSize = 1 << logStripSize;
			FillAll(defaultPixel);
			int stripT = (huffman ? huffmanDecoder.DecodeSymbol(deltaTTable).GetValue() : decoder.DecodeLength(decoder.PosSlotModel()).GetValue());
			// The first value is negated and scaled, and each strip then adds deltaT strips: a
			// first value of 1 and deltaT 3 with strip size 4 give -4 and then 8.
			stripT *= -stripSize;
			int firstS = 0;
			int instance = 0;
			while (instance < instanceCount)
			{
				int deltaT = (huffman ? huffmanDecoder.DecodeSymbol(deltaTTable).GetValue() : decoder.DecodeLength(decoder.PosSlotModel()).GetValue());
				stripT += deltaT * stripSize;
				int deltaFirstS = (huffman ? huffmanDecoder.DecodeSymbol(firstSTable).GetValue() : decoder.DecodeLength(decoder.AlignModel()).GetValue());
				// firstS carries over between strips; currentS then moves along the strip.
				firstS += deltaFirstS;
				int currentS = firstS;
				while (true)
				{
					// With one-row strips every instance sits at offset 0 and nothing is read.
					int currentT = ((stripSize != 1) ? ((!huffman) ? decoder.DecodeLength(decoder.PosDecoderModel()).GetValue() : loader.ReadIntAt(logStripSize)) : 0);
					int t = stripT + currentT;
					long symbolId = (huffman ? ((symbolCodeTable == null) ? loader.ReadIntAt(symbolCodeLength) : huffmanDecoder.DecodeSymbol(symbolCodeTable).GetValue()) : decoder.DecodeBitTree(symbolCodeLength, decoder.LenTreeModel()));
					// An id out of range draws nothing, but it still counts as an instance and
					// still reads its delta S.
					if (symbolId >= 0 && symbolId < symbolCount && symbolId < symbols.Length)
					{
						BitImage symbol = null;
						int refinementFlag = (refine ? (huffman ? loader.ReadInt() : decoder.DecodeLength(decoder.ShortRepModel()).GetValue()) : 0);
						if (refinementFlag != 0)
						{
							int deltaWidth;
							int deltaHeight;
							int refDx;
							int refDy;
							if (huffman)
							{
								deltaWidth = huffmanDecoder.DecodeSymbol(refinementWidthTable).GetValue();
								deltaHeight = huffmanDecoder.DecodeSymbol(refinementHeightTable).GetValue();
								refDx = huffmanDecoder.DecodeSymbol(refinementXTable).GetValue();
								refDy = huffmanDecoder.DecodeSymbol(refinementYTable).GetValue();
								// After the Huffman reads, the loader's bit reading is finished
								// and the range coder restarted, because the refinement below
								// decodes through decoder.
								loader.FinishReading();
								decoder.InitRangeCoder();
							}
							else
							{
								deltaWidth = decoder.DecodeLength(decoder.DistCoderModel()).GetValue();
								deltaHeight = decoder.DecodeLength(decoder.MatchLenModel()).GetValue();
								refDx = decoder.DecodeLength(decoder.RepLenCoderModel()).GetValue();
								refDy = decoder.DecodeLength(decoder.LiteralModel()).GetValue();
							}
							// Half the size change, rounded toward negative infinity, is added to
							// the offset: deltaWidth 3 adds 1, and -3 adds (-4)/2 = -2.
							refDx += (((deltaWidth >= 0) ? deltaWidth : (deltaWidth - 1)) / 2);
							refDy += (((deltaHeight >= 0) ? deltaHeight : (deltaHeight - 1)) / 2);
							// The refined symbol is a new image whose size is the base size plus
							// the delta, decoded against the stored symbol without typical
							// prediction.
							symbol = new BitImage(deltaWidth + symbols[symbolId].width, deltaHeight + symbols[symbolId].height, decoder, huffmanDecoder, blobTable);
							symbol.DecodeRefinement(refinementTemplate, false, symbols[symbolId], refDx, refDy, refinementAtX, refinementAtY);
						}
						else
						{
							symbol = symbols[symbolId];
						}
						// Subtracting one from each size moves the position to the far edge of the
						// symbol.
						int widthOffset = symbol.width - 1;
						int heightOffset = symbol.height - 1;
						// When transposed, t is the column and S the row, and S advances by the
						// symbol height; otherwise S is the column and t the row, and S advances
						// by the width. Corners 2 and 3 when transposed, or 0 and 2 when not,
						// anchor the symbol at its far edge along t.
						if (transposed)
						{
							switch (referenceCorner)
							{
							case 1:
							case 0:
								Compose(symbol, t, currentS, combinationOperator);
								break;
							case 3:
							case 2:
								Compose(symbol, t - widthOffset, currentS, combinationOperator);
								break;
							}
							currentS += heightOffset;
						}
						else
						{
							switch (referenceCorner)
							{
							case 0:
							case 2:
								Compose(symbol, currentS, t - heightOffset, combinationOperator);
								break;
							case 1:
							case 3:
								Compose(symbol, currentS, t, combinationOperator);
								break;
							}
							currentS += widthOffset;
						}
					}
					instance++;
					ProbeResult deltaS = ((!huffman) ? decoder.DecodeLength(decoder.LenCoderModel()) : huffmanDecoder.DecodeSymbol(deltaSTable));
					// A delta S that is not enabled ends the strip; the next outer pass then reads
					// a new strip.
					if (!deltaS.IsEnabled())
					{
						break;
					}
					int deltaSValue = deltaS.GetValue();
					// The next instance starts separation plus delta S past the far edge of the
					// previous one.
					currentS += separation + deltaSValue;
				}
			}
		}

		/// <summary>
		/// Any value other than 1 clears every pixel.
		/// </summary>
		internal void FillAll(int value)
		{
			bits.SetAll(value == 1);
		}

		/// <summary>
		/// Combines source onto this image with its top-left corner at (x, y): operation 0 is OR, 1
		/// AND, 2 XOR, 3 sets the pixel where both bits are equal, and 4 replaces; any other value
		/// changes nothing. Rows stop at this image's height, and SetPixel drops columns that fall
		/// outside it.
		/// </summary>
		internal void Compose(BitImage source, int x, int y, long operation)
		{
			int sourceWidth = source.width;
			int sourceHeight = source.height;
			int sourceY = 0;
			for (int row = y; row < y + sourceHeight && row < height; row++)
			{
				int sourceX = 0;
				for (int k = 0; k < sourceWidth; k++)
				{
					int pixel = source.GetPixel(sourceX, sourceY);
					switch (operation)
					{
					case 0:
						SetPixel(x + k, row, GetPixel(x + k, row) | pixel);
						break;
					case 1:
						SetPixel(x + k, row, GetPixel(x + k, row) & pixel);
						break;
					case 2:
						SetPixel(x + k, row, GetPixel(x + k, row) ^ pixel);
						break;
					case 3:
						if ((GetPixel(x + k, row) == 1 && pixel == 1) || (GetPixel(x + k, row) == 0 && pixel == 0))
						{
							SetPixel(x + k, row, 1);
						}
						else
						{
							SetPixel(x + k, row, 0);
						}
						break;
					case 4:
						SetPixel(x + k, row, pixel);
						break;
					}
					sourceX++;
				}
				sourceY++;
			}
		}

		private void CopyRow(int targetRow, int sourceRow)
		{
			for (int i = 0; i < width; i++)
			{
				SetPixel(i, targetRow, GetPixel(i, sourceRow));
			}
		}

		/// <summary>
		/// Packs the rows most significant bit first, each padded to bytesPerLine bytes; invert
		/// flips every bit, padding bits included.
		/// </summary>
		internal byte[] ToBytes(bool invert)
		{
			byte[] array = new byte[height * bytesPerLine];
			int bitIndex = 0;
			int padding = 0;
			for (int i = 0; i < height; i++)
			{
				for (int j = 0; j < width; j++)
				{
					if (bits.Get(bitIndex))
					{
						// padding moves each row to its byte boundary: width 10 leaves padding
						// 16-10 = 6 after row 0, so pixel (0,1), which is bit 10, lands at bit 16,
						// the top bit of byte 2.
						int byteIndex = (bitIndex + padding) / 8;
						int bitOffset = (bitIndex + padding) % 8;
						array[byteIndex] |= (byte)(1 << 7 - bitOffset);
					}
					bitIndex++;
				}
				padding = bytesPerLine * 8 * (i + 1) - bitIndex;
			}
			if (invert)
			{
				for (int k = 0; k < array.Length; k++)
				{
					array[k] ^= byte.MaxValue;
				}
			}
			return array;
		}

		/// <summary>
		/// Copies the window into a new image that shares this image's decoders; reads outside the
		/// bit array give 0.
		/// </summary>
		internal BitImage Crop(int left, int top, int cropWidth, int cropHeight)
		{
			BitImage result = new BitImage(cropWidth, cropHeight, decoder, huffmanDecoder, blobTable);
			int targetX = 0;
			int targetY = 0;
			for (int j = top; j < top + cropHeight; j++)
			{
				for (int k = left; k < left + cropWidth; k++)
				{
					result.SetPixel(targetX, targetY, GetPixel(k, j));
					targetX++;
				}
				targetX = 0;
				targetY++;
			}
			return result;
		}

		private void SetBit(int x, int y, BitArray target, int value)
		{
			// Writes with x outside the row or a negative y are ignored, as are indices past the
			// end of target. The index is computed as a long so that y*width cannot overflow.
			if (x < 0 || x >= width || y < 0)
			{
				return;
			}
			long index = (long)y * width + x;
			if (index >= target.Length)
			{
				return;
			}
			target.Set((int)index, value == 1);
		}

		internal void SetPixel(int x, int y, int value)
		{
			SetBit(x, y, bits, value);
		}

		internal int GetPixel(int x, int y)
		{
			int result;
			try
			{
				// An index outside the bit array throws inside BitArray.Get and is returned as 0.
				result = (bits.Get(y * width + x) ? 1 : 0);
			}
			catch
			{
				result = 0;
			}
			return result;
		}

		/// <summary>
		/// Changes the image to newHeight rows while keeping its width. Existing rows are copied,
		/// rows past newHeight are dropped by SetBit, and any new rows start clear.
		/// </summary>
		internal void Resize(int newHeight, int ignored)
		{
			BitArray bitArray = new BitArray(newHeight * width);
			for (int i = 0; i < height; i++)
			{
				for (int j = 0; j < width; j++)
				{
					SetBit(j, i, bitArray, GetPixel(j, i));
				}
			}
			height = newHeight;
			bits = bitArray;
		}
	}
}
