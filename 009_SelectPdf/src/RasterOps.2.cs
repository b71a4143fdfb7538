/*
 * Codes groups of glyph bitmaps with a binary arithmetic coder, and finds for each connected
 * component of a page a matching stored glyph and its exact placement. LayoutPass computes pixel
 * totals and centroids for each padded component. It then tests candidates from a surface query
 * and either assigns the component to an existing class or appends a new class to several
 * per-class buffers. TryPlaceCell turns centroid differences into rounded shifts, refined by a
 * one-pixel search. EmitLevels orders stored glyphs by height, then width, and sends deltas
 * through EncodeSymbol and bitmaps through EncodeBitplanes; both feed EncodeBit, which changes the
 * shared registers on CompressorState, so all coding for one stream must run in sequence on the
 * same state.
 */
using System;
using System.Collections.Generic;

internal sealed partial class RasterOps
{
	/// <summary>
	/// Appends the fields of whichever record type operand is, in a fixed order, using
	/// BitConverter's native byte order for multi-byte values; an unrecognised type appends
	/// nothing. length is set to the whole list's count, so it includes bytes already in output
	/// before the call.
	/// </summary>
	private void SerializeOperand(object operand, ref int length, ref List<byte> output)
	{
		if (operand is ChunkHeader)
		{
			ChunkHeader chunk = (ChunkHeader)operand;
			foreach (byte b in chunk.GetData())
			{
				output.Add(b);
			}
			output.Add(chunk.GetTag());
			output.AddRange(BitConverter.GetBytes(chunk.GetLength()));
		}
		if (operand is PackedValues)
		{
			PackedValues packed = (PackedValues)operand;
			output.Add(packed.Slot11());
			output.Add(packed.Slot10());
			// Each Delta value is cast to byte, so only its low 8 bits are written.
			output.Add((byte)packed.Delta1());
			output.Add((byte)packed.Delta2());
			output.Add((byte)packed.Delta3());
			output.Add((byte)packed.Delta4());
			output.Add((byte)packed.Delta5());
			output.Add((byte)packed.Delta6());
			output.Add((byte)packed.Delta7());
			output.Add((byte)packed.Delta8());
			output.AddRange(BitConverter.GetBytes(packed.Total1()));
			output.AddRange(BitConverter.GetBytes(packed.Total2()));
		}
		if (operand is ImageHeader)
		{
			ImageHeader header = (ImageHeader)operand;
			output.AddRange(BitConverter.GetBytes(header.GetTicks()));
			output.AddRange(BitConverter.GetBytes(header.GetSpan()));
			output.AddRange(BitConverter.GetBytes(header.GetOffset()));
			output.AddRange(BitConverter.GetBytes(header.GetLength()));
			output.Add(header.GetLevel());
			output.Add(header.GetMode());
			output.Add(header.GetKind());
		}
		if (operand is BitState)
		{
			BitState bitState = (BitState)operand;
			output.AddRange(BitConverter.GetBytes(bitState.BitBuffer()));
			output.AddRange(BitConverter.GetBytes(bitState.Position()));
			output.AddRange(BitConverter.GetBytes(bitState.Limit()));
			output.AddRange(BitConverter.GetBytes(bitState.Offset()));
			output.Add(bitState.FlagG());
			output.Add(bitState.FlagF());
			output.Add(bitState.FlagD());
		}
		if (operand is BitCell)
		{
			BitCell bitCell = (BitCell)operand;
			output.AddRange(BitConverter.GetBytes(bitCell.GetValue()));
		}
		length = output.Count;
	}

	/// <summary>
	/// Scales the cache entry count by 20480 and adds the phase; for example 3 entries and phase 7
	/// give 3 * 20480 + 7 = 61447.
	/// </summary>
	private int ComputeCost(CompressorState state)
	{
		int num = 5120 * 4;
		return num * state.GetCache().Count + state.GetPhase();
	}

	/// <summary>
	/// Glyphs are sorted by height and split into runs of equal height, and each run is sorted by
	/// width; ids receives the position each glyph takes in this order, counting from 0. With trim
	/// set, 12 (the 6-pixel margin on both sides) is removed from every height and width, and the
	/// bitmap is cropped by gwi before coding.
	/// </summary>
	private void EmitLevels(ref CompressorState state, FrameState frames, ref List<int> order, ref SortedDictionary<int, int> ids, bool trim)
	{
		int count = order.Count;
		int heightContext = 1;
		int margin = 6;
		int widthContext = 4;
		int countContext = 5;
		int nextId = 0;
		List<int> list = order;
		this.SortByIntMetric(ref list, frames.Items());
		List<int> group = new List<int>();
		int previousHeight = 0;
		int j;
		// j is set to next at the end of the body, so k jumps to the first glyph of the next
		// height run.
		for (int k = 0; k < count; k = j)
		{
			int height = frames.Items()[list[k]].GetBeta() - (trim ? (2 * margin) : 0);
			group.Clear();
			group.Add(list[k]);
			int next = k + 1;
			while (next < count)
			{
				if (frames.Items()[list[next]].GetBeta() - (trim ? (2 * margin) : 0) != height)
				{
					break;
				}
				group.Add(list[next]);
				next++;
			}
			this.SortByIntWidth(ref group, frames.Items());
			// Heights are coded as differences from the previous run, so runs of height 10 and 14
			// give 10 and 4. Sorting uses the untrimmed height, but trim subtracts the same 12
			// from every height, so the order is unchanged and every later delta is positive.
			int heightDelta = height - previousHeight;
			this.EncodeSymbol(state, heightContext, heightDelta);
			previousHeight = height;
			int previousWidth = 0;
			foreach (int index in group)
			{
				int width = frames.Items()[index].GetAlpha() - (trim ? (2 * margin) : 0);
				// Widths restart from 0 in each run, so the first width is coded as itself and
				// later ones as non-negative steps: widths 5, 5, 9 give 5, 0, 4.
				int widthDelta = width - previousWidth;
				previousWidth += widthDelta;
				this.EncodeSymbol(state, widthContext, widthDelta);
				List<WorkState> items = frames.Items();
				WorkState cell = (trim ? this.gwi(items[index], margin) : items[index]);
				// EncodeBitplanes reads up to three columns past the current pixel in the rows
				// above, so bits beyond width in a row's last word enter the contexts;
				// FillPaddingBits is called with 0 on the cell first.
				this.FillPaddingBits(ref cell, 0);
				this.EncodeBitplanes(state, cell.GetWords(), width, height, false);
				ids[index] = nextId++;
			}
			// Each equal-height run is closed by RefineCodes on the width context.
			this.RefineCodes(state, widthContext);
			j = next;
		}
		// The count context receives 0 and then the total number of glyphs.
		this.EncodeSymbol(state, countContext, 0);
		this.EncodeSymbol(state, countContext, count);
		this.gwe(state);
	}

	/// <summary>
	/// Stable bucket sort by samples.GetWeights() ascending: indices with equal keys keep their
	/// input order, and indices is replaced with a new list rather than reordered in place.
	/// </summary>
	private void SortByFloatMetric(ref List<int> indices, SampleBuffer samples)
	{
		float[] keys = new float[indices.Count];
		for (int i = 0; i < indices.Count; i++)
		{
			keys[i] = samples.GetWeights()[indices[i]];
		}
		SortedDictionary<float, List<int>> groups = new SortedDictionary<float, List<int>>();
		for (int j = 0; j < indices.Count; j++)
		{
			if (groups.ContainsKey(keys[j]))
			{
				groups[keys[j]].Add(indices[j]);
			}
			else
			{
				groups.Add(keys[j], new List<int>());
				groups[keys[j]].Add(indices[j]);
			}
		}
		indices = new List<int>();
		foreach (KeyValuePair<float, List<int>> keyValuePair in groups)
		{
			indices.AddRange(keyValuePair.Value);
		}
	}

	/// <summary>
	/// The same stable bucket sort, keyed by each cell's GetBeta; it has no early return for zero
	/// or one index, which gives the same order anyway.
	/// </summary>
	private void SortByIntMetric(ref List<int> indices, List<WorkState> cells)
	{
		int[] keys = new int[indices.Count];
		for (int i = 0; i < indices.Count; i++)
		{
			keys[i] = cells[indices[i]].GetBeta();
		}
		SortedDictionary<int, List<int>> groups = new SortedDictionary<int, List<int>>();
		for (int j = 0; j < indices.Count; j++)
		{
			if (groups.ContainsKey(keys[j]))
			{
				groups[keys[j]].Add(indices[j]);
			}
			else
			{
				groups.Add(keys[j], new List<int>());
				groups[keys[j]].Add(indices[j]);
			}
		}
		indices = new List<int>();
		foreach (KeyValuePair<int, List<int>> keyValuePair in groups)
		{
			indices.AddRange(keyValuePair.Value);
		}
	}

	/// <summary>
	/// Keyed by samples.GetSamples(); a list of zero or one index is returned as the caller's own
	/// list object.
	/// </summary>
	private void SortByFloatWidth(ref List<int> indices, SampleBuffer samples)
	{
		if (indices.Count <= 1)
		{
			return;
		}
		float[] keys = new float[indices.Count];
		for (int i = 0; i < indices.Count; i++)
		{
			keys[i] = samples.GetSamples()[indices[i]];
		}
		SortedDictionary<float, List<int>> groups = new SortedDictionary<float, List<int>>();
		for (int j = 0; j < indices.Count; j++)
		{
			if (groups.ContainsKey(keys[j]))
			{
				groups[keys[j]].Add(indices[j]);
			}
			else
			{
				groups.Add(keys[j], new List<int>());
				groups[keys[j]].Add(indices[j]);
			}
		}
		indices = new List<int>();
		foreach (KeyValuePair<float, List<int>> keyValuePair in groups)
		{
			indices.AddRange(keyValuePair.Value);
		}
	}

	/// <summary>
	/// Keyed by GetAlpha; EmitLevels uses it to order each equal-height run.
	/// </summary>
	private void SortByIntWidth(ref List<int> indices, List<WorkState> cells)
	{
		if (indices.Count <= 1)
		{
			return;
		}
		int[] keys = new int[indices.Count];
		for (int i = 0; i < indices.Count; i++)
		{
			keys[i] = cells[indices[i]].GetAlpha();
		}
		SortedDictionary<int, List<int>> groups = new SortedDictionary<int, List<int>>();
		for (int j = 0; j < indices.Count; j++)
		{
			if (groups.ContainsKey(keys[j]))
			{
				groups[keys[j]].Add(indices[j]);
			}
			else
			{
				groups.Add(keys[j], new List<int>());
				groups[keys[j]].Add(indices[j]);
			}
		}
		indices = new List<int>();
		foreach (KeyValuePair<int, List<int>> keyValuePair in groups)
		{
			indices.AddRange(keyValuePair.Value);
		}
	}

	/// <summary>
	/// Codes the bits 1, 0, 0, 0 through the context chain EncodeSymbol uses. Starting at 1, each
	/// step shifts in the previous bit: 1 becomes 1&lt;&lt;1|1 = 3, then 6, then 12. The list is
	/// read from and stored back into the same group slot.
	/// </summary>
	private void RefineCodes(CompressorState state, int context)
	{
		List<int> list = state.GetGroups()[context];
		this.EncodeBit(state, ref list, 1U, 1U);
		this.EncodeBit(state, ref list, 3U, 0U);
		this.EncodeBit(state, ref list, 6U, 0U);
		this.EncodeBit(state, ref list, 12U, 0U);
		state.GetGroups()[context] = list;
	}

	/// <summary>
	/// Codes a bitmap of height rows, each wordsPerRow 32-bit words with pixels from the most
	/// significant bit, one EncodeBit per pixel in row-major order. The 16-bit context joins 5
	/// pixels from two rows up (columns x-2..x+2), 7 from the row above (x-3..x+3) and the 4
	/// already coded to the left (x-4..x-1). Positions outside the bitmap count as 0, and the
	/// shared state.GetIndices() list is written back at the end.
	/// </summary>
	private void EncodeBitplanes(CompressorState state, uint[] rows, int width, int height, bool typical)
	{
		List<int> indices = state.GetIndices();
		int wordsPerRow = (width + 31) / 32;
		uint encodeRow = 1U;
		uint typicalBit = 0U;
		for (int row = 0; row < height; row++)
		{
			uint above2 = 0U;
			uint above1 = 0U;
			if (row >= 2)
			{
				above2 = rows[(row - 2) * wordsPerRow];
			}
			if (row >= 1)
			{
				above1 = rows[(row - 1) * wordsPerRow];
				if (typical)
				{
					if (this.RowsDiffer(rows, (row - 1) * wordsPerRow, row * wordsPerRow, wordsPerRow))
					{
						typicalBit = encodeRow ^ 1U;
						encodeRow = 1U;
					}
					else
					{
						typicalBit = encodeRow;
						encodeRow = 0U;
					}
				}
			}
			// With typical set, a flag is coded for each row in the fixed context 39717; when
			// encodeRow is 0 afterwards, that row's pixels are not coded.
			if (typical)
			{
				this.EncodeBit(state, ref indices, 39717U, typicalBit);
				if (encodeRow == 0U)
				{
					continue;
				}
			}
			uint current = rows[row * wordsPerRow];
			// Preloads 3 bits of the row two up and 4 of the row above, and shifts those words by
			// the same amounts, so each word's top bit is always the next pixel to enter its
			// context.
			uint context2 = above2 >> 29;
			uint context1 = above1 >> 28;
			above2 <<= 3;
			above1 <<= 4;
			uint context0 = 0U;
			for (int column = 0; column < width; column++)
			{
				// For example, context2 0b00101, context1 0b0000011 and context0 0b0001 give 5<<11
				// | 3<<4 | 1 = 10289.
				uint context = context2 << 11 | context1 << 4 | context0;
				uint bit = (current & 2147483648U) >> 31;
				this.EncodeBit(state, ref indices, context, bit);
				context2 <<= 1;
				context1 <<= 1;
				context0 <<= 1;
				context2 |= (above2 & 2147483648U) >> 31;
				context1 |= (above1 & 2147483648U) >> 31;
				context0 |= bit;
				// A source word is reloaded once its last bit has been taken. The row two up
				// started 3 bits ahead, so its word runs out after column 28 (3 + 29 = 32 bits);
				// the row above started 4 ahead and runs out after column 27; the current row runs
				// out after column 31. Past the last word of the row, 0 is loaded.
				int bitIndex = column % 32;
				if (bitIndex == 28 && row >= 2)
				{
					int nextWord = column / 32 + 1;
					if (nextWord >= wordsPerRow)
					{
						above2 = 0U;
					}
					else
					{
						above2 = rows[(row - 2) * wordsPerRow + nextWord];
					}
				}
				else
				{
					above2 <<= 1;
				}
				if (bitIndex == 27 && row >= 1)
				{
					int nextWord = column / 32 + 1;
					if (nextWord >= wordsPerRow)
					{
						above1 = 0U;
					}
					else
					{
						above1 = rows[(row - 1) * wordsPerRow + nextWord];
					}
				}
				else
				{
					above1 <<= 1;
				}
				if (bitIndex == 31)
				{
					int nextWord = column / 32 + 1;
					if (nextWord >= wordsPerRow)
					{
						current = 0U;
					}
					else
					{
						current = rows[row * wordsPerRow + nextWord];
					}
				}
				else
				{
					current <<= 1;
				}
				// The masks hold each part to its width, so each shift drops the oldest pixel.
				context2 &= 31U;
				context1 &= 127U;
				context0 &= 15U;
			}
		}
		state.SetIndices(indices);
	}

	/// <summary>
	/// Returns true when the count words starting at first differ from those starting at second.
	/// </summary>
	private bool RowsDiffer(uint[] rows, int first, int second, int count)
	{
		for (int i = 0; i < count; i++)
		{
			if (rows[first + i] != rows[second + i])
			{
				return true;
			}
		}
		return false;
	}

	/// <summary>
	/// Codes a signed integer as a prefix plus a fixed number of magnitude bits. The first
	/// IntegerDecodeTable row whose GetMajor..GetMinor range holds value is chosen. GetRevision
	/// bits of GetBuild are sent least significant first, then the magnitude minus GetFlags in
	/// GetSize bits, most significant first. Values beyond ±2,000,000,000 return without coding
	/// anything.
	/// </summary>
	private void EncodeSymbol(CompressorState state, int context, int value)
	{
		List<int> list = state.GetGroups()[context];
		if (value > 2000000000 || value < -2000000000)
		{
			return;
		}
		// Each bit's context is the earlier bits behind a leading 1: from 1, bits 1 and 0 give 3
		// and then 6. Once it reaches 256 it is kept as 256 plus the last 8 bits, so contexts stay
		// within 256..511.
		uint previous = 1U;
		int range = 0;
		while (IntegerDecodeTable[range].GetMajor() > value || IntegerDecodeTable[range].GetMinor() < value)
		{
			range++;
		}
		if (value < 0)
		{
			value = -value;
		}
		value -= IntegerDecodeTable[range].GetFlags();
		char prefix = (char)IntegerDecodeTable[range].GetBuild();
		for (int i = 0; i < IntegerDecodeTable[range].GetRevision(); i++)
		{
			uint bit = prefix & 1U;
			this.EncodeBit(state, ref list, previous, bit);
			prefix >>= 1;
			if ((previous & 256U) > 0U)
			{
				previous = (previous << 1 | bit) & 511U | 256U;
			}
			else
			{
				previous = previous << 1 | bit;
			}
		}
		// Shifting left by 32 - GetSize puts the top magnitude bit in bit 31, where the loop reads
		// it; with size 4 and magnitude 5, the top four bits become 0101.
		value <<= 32 - IntegerDecodeTable[range].GetSize();
		for (int j = 0; j < IntegerDecodeTable[range].GetSize(); j++)
		{
			uint bit = (uint)(value & 2147483648L) >> 31;
			this.EncodeBit(state, ref list, previous, bit);
			value <<= 1;
			if ((previous & 256U) > 0U)
			{
				previous = (previous << 1 | bit) & 511U | 256U;
			}
			else
			{
				previous = previous << 1 | bit;
			}
		}
		state.GetGroups()[context] = list;
	}

	/// <summary>
	/// indices maps a context number to a state index in CodeTable2.amou(); a state above 46 means
	/// 1 is the expected bit. A bit that matches moves the context to agdj, any other bit to agdk,
	/// and the context changes only when renormalising follows. Short lists are padded with zeros
	/// up to context, so an unseen context reads as state 0. A null list is replaced by a copy of
	/// state.GetIndices(), which is stored back at the end.
	/// </summary>
	private void EncodeBit(CompressorState state, ref List<int> indices, uint context, uint bit)
	{
		bool created = false;
		if (indices == null)
		{
			created = true;
			indices = new List<int>(state.GetIndices());
		}
		int index = (indices.Count > context) ? indices[(int)context] : 0;
		int mps = (index > 46) ? 1 : 0;
		int qe = CodeTable2.amou()[index].agdi();
		// On the expected bit, the interval shrinks by qe; if its bit 15 is still set, qe is added
		// to the code register and the call ends. Otherwise, a remaining interval below qe becomes
		// qe, and a larger one instead adds qe to the code register.
		if (bit == mps)
		{
			state.SetWidth(state.GetWidth() - qe);
			if ((state.GetWidth() & 32768) == 0)
			{
				if (state.GetWidth() < qe)
				{
					state.SetWidth(qe);
				}
				else
				{
					state.SetBitLength(state.GetBitLength() + qe);
				}
				if (indices.Count <= context)
				{
					while (indices.Count < context)
					{
						indices.Add(0);
					}
					indices.Add((int)CodeTable2.amou()[index].agdj());
				}
				else
				{
					indices[(int)context] = (int)CodeTable2.amou()[index].agdj();
				}
			}
			else
			{
				state.SetBitLength(state.GetBitLength() + qe);
				return;
			}
		}
		else
		{
			// On the other bit the choice is reversed: a remaining interval below qe adds qe to
			// the code register, and a larger one is replaced by qe.
			state.SetWidth(state.GetWidth() - qe);
			if (state.GetWidth() < qe)
			{
				state.SetBitLength(state.GetBitLength() + qe);
			}
			else
			{
				state.SetWidth(qe);
			}
			if (indices.Count <= context)
			{
				while (indices.Count < context)
				{
					indices.Add(0);
				}
				indices.Add((int)CodeTable2.amou()[index].agdk());
			}
			else
			{
				indices[(int)context] = (int)CodeTable2.amou()[index].agdk();
			}
		}
		// Doubles the interval and code register until the interval's bit 15 is set; each doubling
		// counts GetDepth down, and gwf runs on the state when it reaches 0.
		do
		{
			state.SetWidth(state.GetWidth() << 1);
			state.SetBitLength(state.GetBitLength() << 1);
			state.SetDepth(state.GetDepth() - 1);
			if (state.GetDepth() == 0)
			{
				this.gwf(state);
			}
		}
		while ((state.GetWidth() & 32768) == 0);
		if (created)
		{
			state.SetIndices(indices);
		}
	}

	/// <summary>
	/// For each placed component, reads its x, y and class index and stores x with y + height - 1 -
	/// 12 in a new buffer set as state.Literals. height includes the 6-pixel border on each side,
	/// so y 100 and height 30 give 100 + 30 - 1 - 12 = 117.
	/// </summary>
	private void PrepareBlock(InflateState2 state)
	{
		SampleBuffer distances = state.Distances();
		ChannelState input = state.Input();
		FrameState source = state.Source();
		int count = distances.GetStart();
		SampleBuffer literals = BitHelpers.CreateCodec(count);
		state.Literals(literals);
		int sourceIndex = 0;
		int x = 0;
		int y = 0;
		for (int i = 0; i < count; i++)
		{
			this.gwe(distances, i, ref x, ref y);
			this.gwe(input, i, ref sourceIndex);
			int height = this.gwf(source, sourceIndex, 2).GetBeta();
			this.gwe(literals, (float)x, (float)(y + height - 1 - 12));
		}
	}

	/// <summary>
	/// Each of the four lists receives one value per call, so they stay index-aligned with the
	/// cells given to the compressor.
	/// </summary>
	private void AppendCell(CompressionBuilder builder, WorkState cell)
	{
		this.gwe(builder.GetCompressor(), cell);
		builder.GetHeads().Add(cell.GetAlpha());
		builder.GetTails().Add(cell.GetBeta());
		builder.GetCodes().Add(cell.GetEpsilon());
		builder.GetPending().Add(cell.GetZeta());
	}

	/// <summary>
	/// Applies a 1×size and a size×1 LayoutInfo to cell in two separate gwf calls, then combines
	/// the horizontal result into the vertical one through ClipSegment and returns the vertical
	/// raster.
	/// </summary>
	private WorkState DilateSegment(WorkState cell, int size)
	{
		LayoutInfo horizontal = this.gwe(1, size, 0, 2, 1);
		LayoutInfo vertical = this.gwe(size, 1, 2, 0, 1);
		WorkState first = this.gwf((WorkState)null, cell, horizontal);
		WorkState second = this.gwf((WorkState)null, cell, vertical);
		this.ClipSegment(second, second, first);
		return second;
	}

	/// <summary>
	/// Returns null when target is the mask object itself, when source and mask differ in GetGamma,
	/// or when CopyRaster gives null. Otherwise source is copied into target and mask is combined
	/// over the whole target from origin 0, 0.
	/// </summary>
	private WorkState ClipSegment(WorkState target, WorkState source, WorkState mask)
	{
		if (object.ReferenceEquals(target, mask))
		{
			return null;
		}
		if (source.GetGamma() != mask.GetGamma())
		{
			return null;
		}
		WorkState copy = this.CopyRaster(target, source);
		target = copy;
		if (copy == null)
		{
			return null;
		}
		this.gwe(target, 0, 0, target.GetAlpha(), target.GetBeta(), BitHelpers.literalCount | BitHelpers.adcy, mask, 0, 0);
		return target;
	}

	/// <summary>
	/// Handles only non-null cells whose GetGamma is 1; GetAlpha and GetBeta are stored as Offset
	/// and Length before gwe splits the cell. If gwe fails, the method returns and Method is not
	/// advanced.
	/// </summary>
	private void ProcessCell(InflateState2 state, WorkState cell)
	{
		BufferState buffer = null;
		FrameState frames = null;
		if (cell == null || cell.GetGamma() != 1)
		{
			return;
		}
		state.Offset(cell.GetAlpha());
		state.Length(cell.GetBeta());
		if (!this.gwe(cell, state.WindowBits(), state.MemLevel(), state.Strategy(), ref buffer, ref frames))
		{
			return;
		}
		this.CommitCell(state, cell, buffer, frames);
	}

	/// <summary>
	/// Method is advanced for every cell committed, even one with no components. Level 0 sends the
	/// components to gwf and any other level to LayoutPass. TryPlaceCell reads Flags as this cell's
	/// first component index, so Flags must be advanced by the component count only after it runs.
	/// </summary>
	private void CommitCell(InflateState2 state, WorkState cell, BufferState buffer, FrameState frames)
	{
		if (buffer == null || frames == null || buffer.Position() == 0)
		{
			state.Method(state.Method() + 1);
			return;
		}
		if (state.Level() == 0)
		{
			this.gwf(state, buffer, frames);
		}
		else
		{
			this.LayoutPass(state, buffer, frames);
		}
		this.TryPlaceCell(state, cell, buffer);
		int placed = buffer.Position();
		state.Flags(state.Flags() + placed);
		this.gwe(state.Stream(), (float)placed);
		state.Method(state.Method() + 1);
	}

	/// <summary>
	/// For each component, the shift is the difference between its class centroid (reference) and
	/// its own centroid (lookup).
	/// </summary>
	private bool TryPlaceCell(InflateState2 state, WorkState cell, BufferState buffer)
	{
		int sourceIndex = 0;
		int offsetX = 0;
		int offsetY = 0;
		float lookupX = 0f;
		float referenceX = 0f;
		float lookupY = 0f;
		float referenceY = 0f;
		int count = buffer.Position();
		ChannelState input = state.Input();
		SampleBuffer lookup = state.Lookup();
		SampleBuffer reference = state.Reference();
		SampleBuffer distances = state.Distances();
		int start = state.Flags();
		int[] table = this.gwj();
		for (int i = 0; i < count; i++)
		{
			int index = start + i;
			this.gwe(lookup, index, ref lookupX, ref lookupY);
			this.gwe(input, index, ref sourceIndex);
			this.gwe(reference, sourceIndex, ref referenceX, ref referenceY);
			float dx = referenceX - lookupX;
			float dy = referenceY - lookupY;
			int shiftX;
			if (dx >= 0f)
			{
				// Rounds half away from zero: dx 2.4 gives 2, and dx -1.5 gives -2.
				shiftX = (int)(dx + 0.5);
			}
			else
			{
				shiftX = (int)(dx - 0.5);
			}
			int shiftY;
			if (dy >= 0f)
			{
				shiftY = (int)(dy + 0.5);
			}
			else
			{
				shiftY = (int)(dy - 0.5);
			}
			// A missing bounding box ends the whole loop, so the components after it get no
			// position.
			PixelRect rect = this.gwe(buffer, i, 2);
			if (rect == null)
			{
				Console.WriteLine(StringResolver.Decode(-75524103));
				return false;
			}
			int x = rect.GetX();
			int y = rect.GetY();
			WorkState symbol = this.gwf(state.Source(), sourceIndex, 2);
			this.SearchOffset(cell, x, y, shiftX, shiftY, symbol, table, ref offsetX, ref offsetY);
			// Stored position = bounding box corner, minus the rounded shift, plus the best search
			// offset.
			this.gwe(distances, (float)(x - shiftX + offsetX), (float)(y - shiftY + offsetY));
		}
		return false;
	}

	/// <summary>
	/// Cuts from cell a region of the padded symbol's size at the shifted corner, moved up and left
	/// by 6. It draws symbol on a fresh copy of that region at each of the 9 offsets from -1 to 1
	/// in both axes and counts the result with table. Only a strictly lower cost wins, so ties keep
	/// the earlier offset in scan order, which begins at (-1, -1); nine equal costs give (-1, -1).
	/// The result goes out through bestX and bestY.
	/// </summary>
	private int SearchOffset(WorkState cell, int x, int y, int shiftX, int shiftY, WorkState symbol, int[] table, ref int bestX, ref int bestY)
	{
		int foundX = 0;
		int foundY = 0;
		int cost = 0;
		int width = symbol.GetAlpha();
		int height = symbol.GetBeta();
		PixelRect rect = this.gwe(x - shiftX - 6, y - shiftY - 6, width, height);
		WorkState region = this.gwe(cell, rect, (PixelRect)null);
		WorkState scratch = this.CreateRaster(region.GetAlpha(), region.GetBeta(), 1);
		int best = int.MaxValue;
		for (int j = -1; j <= 1; j++)
		{
			for (int k = -1; k <= 1; k++)
			{
				cost = 0;
				scratch = this.CopyRaster(scratch, region);
				this.gwe(scratch, k, j, width, height, BitHelpers.literalCount ^ BitHelpers.adcy, symbol, 0, 0);
				this.gwe(scratch, ref cost, table);
				if (cost < best)
				{
					foundX = k;
					foundY = j;
					best = cost;
				}
			}
		}
		bestX = foundX;
		bestY = foundY;
		return 0;
	}

	/// <summary>
	/// Each component gets a 6-pixel border on all sides and is scored against candidate classes.
	/// It joins the first class that passes, or becomes a new class whose data is appended to the
	/// per-class buffers.
	/// </summary>
	private bool LayoutPass(InflateState2 state, BufferState buffer, FrameState frames)
	{
		int cachedArea = 0;
		int area = 0;
		float centerX = 0f;
		float centerY = 0f;
		float referenceX = 0f;
		float referenceY = 0f;
		int method = state.Method();
		int count = frames.CurrentIndex();
		FrameState padded = BitHelpers.CreateStream(count);
		for (int i = 0; i < count; i++)
		{
			WorkState frame = this.gwf(frames, i, 2);
			WorkState bordered = this.gwe(frame, 6, 6, 6, 6, 0U);
			this.gwe(padded, bordered, 0);
		}
		ChannelState input = state.Input();
		ChannelState output = state.Output();
		ChannelState header = state.Header();
		int[] bitCounts = this.gwj();
		int[] totals = new int[count];
		List<int[]> rowSums = new List<int[]>(count);
		int[] positions = this.gwi();
		if (totals == null || rowSums == null || positions == null)
		{
			Console.WriteLine(StringResolver.Decode(-75524211));
			return false;
		}
		SampleBuffer centers = BitHelpers.CreateCodec(count);
		for (int i = 0; i < count; i++)
		{
			WorkState cell = this.gwf(padded, i, 2);
			rowSums.Add(new int[cell.GetBeta()]);
			float sumX = 0f;
			float sumY = 0f;
			int stride = cell.GetDelta();
			// Copies every row of the padded cell except the last; rows are then scanned upward
			// from the second to last.
			uint[] words = new uint[(cell.GetBeta() - 1) * stride];
			Array.Copy(cell.GetWords(), 0, words, 0, words.Length);
			int rowStart = words.Length - stride;
			int total = 0;
			int row = cell.GetBeta() - 2;
			while (row >= 0)
			{
				// rowSums[i][row] is stored before its own row is added, so it counts set pixels
				// in the rows below it: rows 0..3 with counts 2, 0, 3, 1 give rowSums 4, 4, 1, 0
				// and total 6.
				rowSums[i][row] = total;
				int rowCount = 0;
				for (int k = rowStart; k < rowStart + stride; k++)
				{
					uint word = words[k];
					char b = (char)(word & 255U);
					rowCount += bitCounts[(int)b];
					// Pixels sit from the most significant bit, so a word's lowest byte covers
					// columns 24..31 and its highest 0..7. positions[b] supplies the sum within
					// the byte, and the byte's start column times bitCounts[b] is added.
					sumX += positions[(int)b] + ((k - rowStart) * 32 + 24) * bitCounts[(int)b];
					b = (char)(word >> 8 & 255U);
					rowCount += bitCounts[(int)b];
					sumX += positions[(int)b] + ((k - rowStart) * 32 + 16) * bitCounts[(int)b];
					b = (char)(word >> 16 & 255U);
					rowCount += bitCounts[(int)b];
					sumX += positions[(int)b] + ((k - rowStart) * 32 + 8) * bitCounts[(int)b];
					b = (char)(word >> 24 & 255U);
					rowCount += bitCounts[(int)b];
					sumX += positions[(int)b] + (k - rowStart) * 32 * bitCounts[(int)b];
				}
				total += rowCount;
				sumY += rowCount * row;
				row--;
				rowStart -= stride;
			}
			totals[i] = total;
			// A component with no set pixels gives 0/0, which is NaN for float.
			this.gwe(centers, sumX / total, sumY / total);
		}
		SampleBuffer lookup = state.Lookup();
		this.gwe(lookup, centers, 0, 0);
		SampleBuffer reference = state.Reference();
		ByteQueue tables = state.Tables();
		FrameState source = state.Source();
		float factor = state.Factor();
		float threshold = state.Threshold();
		ChannelState areaBuffer = state.Buffer();
		CodeTableSet codes = state.Codes();
		for (int i = 0; i < count; i++)
		{
			WorkState cell = this.gwf(padded, i, 2);
			int total = totals[i];
			this.gwe(centers, i, ref centerX, ref centerY);
			int nextIndex = source.CurrentIndex();
			bool matched = false;
			Surface surface = this.gwf(state, cell);
			int candidate;
			while ((candidate = this.gwe(surface)) > -1)
			{
				WorkState symbol = this.gwf(source, candidate, 2);
				this.gwe(header, candidate, ref area);
				this.gwe(reference, candidate, ref referenceX, ref referenceY);
				float required;
				// A positive threshold raises the required score by the candidate's pixel total
				// over its unpadded area: factor 0.9, threshold 0.5, area 50 and cachedArea 100
				// give 0.9 + 0.1 * 0.5 * 50 / 100 = 0.925.
				if (threshold > 0.0)
				{
					this.gwe(areaBuffer, candidate, ref cachedArea);
					required = factor + (1f - factor) * threshold * area / cachedArea;
				}
				else
				{
					required = factor;
				}
				// The first candidate that passes is taken, and the rest of the surface is not
				// examined.
				if (this.gwe(cell, symbol, total, area, centerX - referenceX, centerY - referenceY, 2, 2, bitCounts, rowSums[i], required))
				{
					matched = true;
					this.gwe(input, (float)candidate);
					this.gwe(output, (float)method);
					// With Limit at or below 0, the match is recorded in input and output, but the
					// component is not added to the candidate's table entry.
					if (state.Limit() <= 0)
					{
						break;
					}
					FrameState entry = this.gwe(tables, candidate, 2);
					WorkState original = this.gwf(frames, i, 2);
					this.gwe(entry, original, 0);
					PixelRect rect = this.gwe(buffer, i, 2);
					this.gwe(entry, rect, 0);
					break;
				}
			}
			this.ClearSurface(ref surface);
			// For a new class, nextIndex was read before anything was appended. tables, reference,
			// header, source and areaBuffer each get one value here, so they stay aligned by class
			// index, and codes gets the unpadded area height * width with that index.
			if (!matched)
			{
				this.gwe(input, (float)nextIndex);
				this.gwe(output, (float)method);
				FrameState entry = BitHelpers.CreateStream(0);
				WorkState original = this.gwf(frames, i, 2);
				this.gwe(entry, original, 0);
				int width = original.GetAlpha();
				int height = original.GetBeta();
				this.gwe(codes, height * width, (float)nextIndex);
				PixelRect rect = this.gwe(buffer, i, 2);
				this.gwe(entry, rect, 0);
				this.gwe(tables, entry, 0);
				this.gwe(reference, centerX, centerY);
				this.gwe(header, (float)total);
				this.gwe(source, cell, 0);
				// The border adds 6 on each side, so subtracting 12 from each padded dimension
				// gives the unpadded area.
				cachedArea = (cell.GetAlpha() - 12) * (cell.GetBeta() - 12);
				this.gwe(areaBuffer, (float)cachedArea);
			}
		}
		// Mask receives the number of classes after this cell.
		state.Mask(source.CurrentIndex());
		return false;
	}

	/// <summary>
	/// Runs once for each component after its candidates have been tried, whether or not one
	/// matched.
	/// </summary>
	private void ClearSurface(ref Surface surface)
	{
		surface.yhm((ChannelState)null);
	}
}
