/*
 * Reads a single-sample TIFF into a WorkState raster of 32-bit words, reduces its depth, splits it
 * by mode, and passes it to a CompressionBuilder that groups shapes into symbol classes. The
 * constructor runs the whole pipeline. InitializeEncoder must run first, because AppendCell,
 * EncodeHeaderData and EncodePage all share pageEncoder. EncodeHeaderData must come before
 * EncodePage, since it fills the builder's buckets, chains, ranks, mode and marker, and EncodePage
 * reads them. Symbol data goes through EncodeSymbol and EncodeBits into a CompressorState, which
 * FlushEncoder, ShiftOutByte and EmitByte turn into 20480-byte blocks that WriteHeaderData joins
 * into the byte lists.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;

internal sealed partial class RasterOps
{
	/// <summary>
	/// Checked before useTextMode when choosing how a multi-bit raster is split, so it wins if both
	/// are set.
	/// </summary>
	private bool useGenericMode;

	private bool useTextMode;

	/// <summary>
	/// Loop counter for building the palette in ReadTiff; it is left equal to the palette size
	/// afterwards.
	/// </summary>
	private int paletteIndex;

	private int pageCounterA;

	private int pageCounterB;

	private int segmentCounterA;

	/// <summary>
	/// Builder created by InitializeEncoder and shared by the constructor, EncodeHeaderData and
	/// EncodePage; EncodePage also advances its depth counter.
	/// </summary>
	private CompressionBuilder pageEncoder;

	private int segmentCounter;

	/// <summary>
	/// Holds the bytes returned by EncodeHeaderData.
	/// </summary>
	private List<byte> primaryBuffer;

	/// <summary>
	/// Holds the bytes of the most recent EncodePage call, which replace any earlier page.
	/// </summary>
	private List<byte> secondaryBuffer;

	/// <summary>
	/// Passed as the first argument of the CompressionBuilder in InitializeEncoder.
	/// </summary>
	private float symbolMatchThreshold = 0.85f;

	/// <summary>
	/// Width limit handed to whichever splitting method the constructor picks.
	/// </summary>
	private int maxSymbolWidth = 188;

	/// <summary>
	/// Starts at -1 so that the first successfully prepared raster brings it to 0.
	/// </summary>
	private int pageSequence = -1;

	private int segmentTypeBase = 1;

	private int segmentTypeText = 2;

	/// <summary>
	/// Passed to PrepareRaster as its level argument.
	/// </summary>
	private int dictionaryLevel = 3;

	private int refinementFlag = 1;

	private int pageInfoSize = 24;

	private int regionHeaderSize = 16;

	private int regionBitsPerPixel = 8;

	private StreamInfo[] IntegerDecodeTable = new StreamInfo[]
	{
		new StreamInfo(0, 3, 0, 2, 0, 2),
		new StreamInfo(-1, -1, 9, 4, 0, 0),
		new StreamInfo(-3, -2, 5, 3, 2, 1),
		new StreamInfo(4, 19, 2, 3, 4, 4),
		new StreamInfo(-19, -4, 3, 3, 4, 4),
		new StreamInfo(20, 83, 6, 4, 20, 6),
		new StreamInfo(-83, -20, 7, 4, 20, 6),
		new StreamInfo(84, 339, 14, 5, 84, 8),
		new StreamInfo(-339, -84, 15, 5, 84, 8),
		new StreamInfo(340, 4435, 30, 6, 340, 12),
		new StreamInfo(-4435, -340, 31, 6, 340, 12),
		new StreamInfo(4436, 2000000000, 62, 6, 4436, 32),
		new StreamInfo(-2000000000, -4436, 63, 6, 4436, 32)
	};

	internal RasterOps(object value)
	{
		InitializeEncoder();
		// Returns without output when the input is neither a Stream nor a string, or when the
		// image has more than one sample per pixel.
		WorkState tiff = ReadTiff(value);
		if (tiff == null)
		{
			return;
		}
		// A null result leaves both accumulators unset.
		WorkState ifdEntry = PrepareRaster(tiff, dictionaryLevel);
		if (ifdEntry == null)
		{
			Console.WriteLine(StringResolver.Decode(-75524151));
			return;
		}
		pageSequence++;
		WorkState tile;
		// Gamma holds the bits per pixel stored by ReadTiff, so one-bit rasters skip depth
		// reduction and splitting.
		if (ifdEntry.GetGamma() > 1)
		{
			WorkState ifd;
			// Rasters deeper than 8 bits (32 for 3 or 4 samples) are reduced through EightBitTiff
			// before splitting.
			if (ifdEntry.GetGamma() > 8)
			{
				ifd = EightBitTiff(ifdEntry);
				if (ifd == null)
				{
					return;
				}
			}
			else
			{
				ifd = ifdEntry;
			}
			if (useGenericMode)
			{
				tile = OneTileTiff(ifd, maxSymbolWidth);
			}
			else if (useTextMode)
			{
				tile = CutIfdBlocksTiff(ifd, maxSymbolWidth);
			}
			else
			{
				tile = CutIfdLinesTiff(ifd, maxSymbolWidth);
			}
		}
		else
		{
			tile = ifdEntry;
		}
		AppendCell(pageEncoder, tile);
		// Only page 0 is encoded; number receives the byte count EncodePage reports.
		int num = 1;
		int number = -1;
		// Must run before EncodePage, because it fills the builder's per-page buckets, chains,
		// ranks and marker.
		SetAccumulator(EncodeHeaderData(pageEncoder));
		for (int i = 0; i < num; i++)
		{
			SetTempAccumulator(EncodePage(pageEncoder, i, -1, -1, ref number));
		}
	}

	internal List<byte> GetAccumulator()
	{
		return primaryBuffer;
	}

	internal void SetAccumulator(List<byte> accumulator)
	{
		primaryBuffer = accumulator;
	}

	internal List<byte> GetTempAccumulator()
	{
		return secondaryBuffer;
	}

	internal void SetTempAccumulator(List<byte> tempAccumulator)
	{
		secondaryBuffer = tempAccumulator;
	}

	/// <summary>
	/// Lists are emptied in place and stay non-null, so anyone holding a reference from the getters
	/// sees them empty.
	/// </summary>
	internal void ClearAccumulators()
	{
		if (secondaryBuffer != null)
		{
			secondaryBuffer.Clear();
		}
		if (primaryBuffer != null)
		{
			primaryBuffer.Clear();
		}
	}

	private WorkState ReadTiff(object value)
	{
		return OpenTiff(value);
	}

	private WorkState OpenTiff(object value)
	{
		// Stream input is copied whole into memory; the using block disposes the caller's stream
		// before returning.
		if (value is Stream)
		{
			Stream stream = value as Stream;
			using (stream)
			{
				// Rewinding to 0 requires a seekable stream; the buffer is sized from Length and
				// filled by a single Read call.
				stream.Position = 0L;
				byte[] array = new byte[stream.Length];
				stream.Read(array, 0, array.Length);
				using (MemoryStream input = new MemoryStream(array))
				{
					using (PdmDecoder result = PdmDecoder.Open(StringResolver.Decode(-75524119), StringResolver.Decode(-75685813), input, new DecoderOptions()))
					{
						return ReadTiff(result);
					}
				}
			}
		}
		if (value is string)
		{
			using (PdmDecoder result2 = PdmDecoder.Open(value as string, StringResolver.Decode(-75685813)))
			{
				return ReadTiff(result2);
			}
		}
		return null;
	}

	/// <summary>
	/// Validates the dimensions, derives the word layout, reads scanlines into words, and attaches
	/// a palette when a colormap is present.
	/// </summary>
	private WorkState ReadTiff(PdmDecoder decoder)
	{
		if (decoder != null)
		{
			int num = decoder.GetField(Pixels.IMAGEWIDTH)[0].ToInt();
			int num2 = decoder.GetField(Pixels.IMAGELENGTH)[0].ToInt();
			int num3 = decoder.GetField(Pixels.BITSPERSAMPLE)[0].ToInt();
			int num4 = decoder.GetField(Pixels.SAMPLESPERPIXEL)[0].ToInt();
			int num5 = decoder.GetField(Pixels.XRESOLUTION)[0].ToInt();
			int num6 = decoder.GetField(Pixels.YRESOLUTION)[0].ToInt();
			int num7 = decoder.GetField(Pixels.COMPRESSION)[0].ToInt();
			int num8 = 0;
			PlanarConfiguration planarConfiguration = (PlanarConfiguration)decoder.GetField(Pixels.PLANARCONFIG)[0].ToInt();
			// Rejects more than 32 bits per pixel in total, and zero or negative depth, width or
			// height.
			if (num3 * num4 > 32 || num3 <= 0 || num <= 0 || num2 <= 0)
			{
				throw new Exception();
			}
			// One sample keeps its own depth, three or four samples are stored as 32 bits, and any
			// other count leaves depth 0.
			switch (num4)
			{
			case 1:
				num8 = num3;
				break;
			case 3:
			case 4:
				num8 = 32;
				break;
			}
			// Words per row are rounded up in long arithmetic, e.g. width 1700 at 1 bit gives
			// (1700+31)/32 = 54 words and 216 bytes per row; the checks keep the row bytes and the
			// total word count within int.
			long rowWords = ((long)num * num8 + 31) / 32;
			if (rowWords < 0 || rowWords * 4 > int.MaxValue || rowWords * num2 > int.MaxValue)
			{
				throw new Exception();
			}
			int num9 = (int)rowWords;
			int num10 = 4 * num9;
			WorkState result = new WorkState();
			result.SetAlpha(num);
			result.SetBeta(num2);
			result.SetGamma(num8);
			result.SetDelta(num9);
			result.SetEpsilon(num5);
			result.SetZeta(num6);
			result.SetEta(Translate(num7));
			// Only single-sample images get pixel data; all others return null here, after the
			// header fields have been set.
			if (num4 == 1)
			{
				decoder.ReadDirectory();
				uint[] array = new uint[num2 * num9];
				int num11 = 0;
				for (int i = 0; i < num2; i++)
				{
					byte[] array2 = new byte[num10];
					if (!decoder.ReadScanline(array2, i, 0))
					{
						continue;
					}
					int j;
					// Each group of four scanline bytes becomes one uint through BitConverter; the
					// swap below then moves the first byte to the most significant position.
					for (j = 0; j < array2.Length; j++)
					{
						byte[] value = new byte[4]
						{
							array2[j],
							array2[++j],
							array2[++j],
							array2[++j]
						};
						array[num11++] = BitConverter.ToUInt32(value, 0);
					}
				}
				// Depths up to 8 bits reverse all four bytes of each word, while deeper samples
				// only swap the two 16-bit halves.
				if (num3 <= 8)
				{
					SwapWordBytes(result, array);
				}
				else
				{
					SwapHalfWords(result, array);
				}
			}
			else
			{
				return null;
			}
			CodecValue[] array3 = decoder.GetField(Pixels.COLORMAP);
			if (array3 != null)
			{
				short[] array4 = array3[0].ToShortArray();
				short[] array5 = array3[1].ToShortArray();
				short[] array6 = array3[2].ToShortArray();
				// Needs at least three channel arrays, a depth of at most 16 bits, and 2^bits
				// entries per channel, e.g. 256 for 8 bits.
				if (num3 > 16 || array3.Length < 3 || array4 == null || array5 == null || array6 == null)
				{
					throw new Exception();
				}
				int num12 = 1 << num3;
				if (array4.Length < num12 || array5.Length < num12 || array6.Length < num12)
				{
					throw new Exception();
				}
				ushort[] array7 = new ushort[num12];
				ushort[] array8 = new ushort[num12];
				ushort[] array9 = new ushort[num12];
				Buffer.BlockCopy(array4, 0, array7, 0, num12 * 2);
				Buffer.BlockCopy(array5, 0, array8, 0, num12 * 2);
				Buffer.BlockCopy(array6, 0, array9, 0, num12 * 2);
				if (planarConfiguration != PlanarConfiguration.CONTIG || num4 == 1 || num3 >= 8)
				{
					FrameState2 palette = BitHelpers.CreateTree(num3);
					int bsl = 1 << num3;
					paletteIndex = 0;
					while (paletteIndex < bsl)
					{
						// Shifting right by 8 keeps the high byte of each 16-bit colormap value as
						// the 8-bit channel.
						AddPaletteColor(ref palette, array7[paletteIndex] >> 8, array8[paletteIndex] >> 8, array9[paletteIndex] >> 8);
						paletteIndex++;
					}
					result.SetContext(palette);
				}
			}
			array3 = decoder.GetField(Pixels.ORIENTATION);
			if (array3 != null)
			{
				array3[0].ToInt();
			}
			return result;
		}
		return null;
	}

	/// <summary>
	/// Turns each word so its first scanline byte is the most significant one, e.g. 0x11223344
	/// becomes 0x44332211; on big-endian hosts it returns before SetWords is called.
	/// </summary>
	private void SwapWordBytes(WorkState image, uint[] table)
	{
		if (!BitConverter.IsLittleEndian)
		{
			return;
		}
		int aDFZ = image.GetDelta();
		int aDFX = image.GetBeta();
		List<uint> list = new List<uint>();
		int num = 0;
		for (int i = 0; i < aDFX; i++)
		{
			int j;
			int num2;
			for (j = 0; j < aDFZ; j = num2)
			{
				uint num3 = table[num];
				uint item = (num3 << 24) | ((num3 << 8) & 0xFF0000u) | ((num3 >> 8) & 0xFF00u) | (num3 >> 24);
				list.Add(item);
				num2 = j + 1;
				num++;
			}
		}
		image.SetWords(list.ToArray());
	}

	/// <summary>
	/// Swaps the 16-bit halves of every word, e.g. 0x11223344 becomes 0x33441122; like
	/// SwapWordBytes it does nothing on big-endian hosts.
	/// </summary>
	private void SwapHalfWords(WorkState image, uint[] table)
	{
		if (!BitConverter.IsLittleEndian)
		{
			return;
		}
		int aDFZ = image.GetDelta();
		int aDFX = image.GetBeta();
		uint[] array = new uint[aDFX * aDFZ];
		for (int i = 0; i < aDFX * aDFZ; i++)
		{
			uint num = table[i];
			array[i] = num << 16 | num >> 16;
		}
		image.SetWords(array);
	}

	/// <summary>
	/// Maps the TIFF COMPRESSION field value to the code stored by SetEta; unlisted values map to
	/// 4, e.g. 32773 maps to 5.
	/// </summary>
	private int Translate(int id)
	{
		int result;
		switch (id)
		{
		case 4:
			result = 8;
			break;
		case 3:
			result = 7;
			break;
		case 2:
			result = 6;
			break;
		case 32773:
			result = 5;
			break;
		case 5:
			result = 9;
			break;
		case 8:
			result = 10;
			break;
		default:
			result = 4;
			break;
		}
		return result;
	}

	/// <summary>
	/// Reads the image through System.Drawing just to compare RawFormat; bitmap and unrecognised
	/// formats both give 1.
	/// </summary>
	private int GetType(object value)
	{
		Stream stream = value as Stream;
		int result = 0;
		System.Drawing.Image image = ((!(value is string)) ? System.Drawing.Image.FromStream(stream) : System.Drawing.Image.FromFile(value as string));
		if (System.Drawing.Imaging.ImageFormat.Jpeg.Equals(image.RawFormat))
		{
			result = 2;
		}
		else if (System.Drawing.Imaging.ImageFormat.Png.Equals(image.RawFormat))
		{
			result = 3;
		}
		else if (System.Drawing.Imaging.ImageFormat.Gif.Equals(image.RawFormat))
		{
			result = 13;
		}
		else if (System.Drawing.Imaging.ImageFormat.Tiff.Equals(image.RawFormat))
		{
			result = 4;
		}
		else
		{
			if (!System.Drawing.Imaging.ImageFormat.Bmp.Equals(image.RawFormat))
			{
				return 1;
			}
			result = 1;
		}
		image.Dispose();
		return result;
	}

	private void InitializeEncoder()
	{
		// Builds the builder from symbolMatchThreshold and fixed remaining arguments.
		pageEncoder = new CompressionBuilder(symbolMatchThreshold, 0.5f, 0, 0, false);
	}

	/// <summary>
	/// Returns 1 when the low 16 bits of every value equal the char at the same index; only
	/// values.Length entries are compared, so an empty array returns 1.
	/// </summary>
	private int emap(int[] values, char[] map)
	{
		for (int i = 0; i < values.Length; i++)
		{
			if ((ushort)values[i] != map[i])
			{
				return 0;
			}
		}
		return 1;
	}

	/// <summary>
	/// Writes headers in a fixed order: page information, an optional page-local dictionary, a
	/// region carrying the arithmetic-coded symbols, then optional trailing headers. Each header
	/// takes tcd's depth as its index and increments it, so the region can refer to the global
	/// dictionary index (GetMarker) and to the local one (comment_info.MaxIndex).
	/// </summary>
	private List<byte> EncodePage(CompressionBuilder tcd, int tileno, int maxSize, int distortion, ref int result)
	{
		// True only in strict mode and when tileno equals the page count, which adds a closing
		// header.
		bool flag = tileno == tcd.GetCompressor().GetPageCount() && tcd.GetStrict();
		int num = 51;
		int num2 = 6;
		int num3 = 49;
		CompressorState cstr_info = new CompressorState();
		ResetState(ref cstr_info);
		ByteWriter3 tlma_info = new ByteWriter3();
		ByteWriter3 comment_info = new ByteWriter3();
		ByteWriter3 tcch_info = new ByteWriter3();
		ByteWriter3 eof_info = new ByteWriter3();
		ImageHeader tile_header = default(ImageHeader);
		BitState tcc_header = default(BitState);
		BitCell pi = default(BitCell);
		RegionFlagsInfo tpc = default(RegionFlagsInfo);
		ByteWriter3 qcc_info = new ByteWriter3();
		tlma_info.MaxIndex((uint)tcd.GetDepth());
		int num4 = tcd.GetDepth();
		tcd.SetDepth(num4 + 1);
		tlma_info.Version(48);
		// Lenient mode gives every header the value 1; otherwise it is the page number plus one.
		tlma_info.Trailer((uint)(tcd.GetLenient() ? 1 : (1 + tileno)));
		tlma_info.Stamp(19u);
		tile_header.SetTicks(BitHelpers.ToBits(tcd.GetHeads()[tileno]));
		tile_header.SetSpan(BitHelpers.ToBits(tcd.GetTails()[tileno]));
		// Passing -1 for maxSize or distortion uses the builder's stored per-page value instead.
		tile_header.SetOffset(BitHelpers.ToBits((maxSize == -1) ? tcd.GetCodes()[tileno] : maxSize));
		tile_header.SetLength(BitHelpers.ToBits((distortion == -1) ? tcd.GetPending()[tileno] : distortion));
		tile_header.SetLevel((byte)(tcd.GetClosed() ? 1 : 0));
		SortedDictionary<int, int> sortedDictionary = new SortedDictionary<int, int>();
		// A local dictionary is written only when this page has chain entries, i.e. classes that
		// EncodeHeaderData found used just once.
		bool flag2 = tcd.GetChains().ContainsKey(tileno) && tcd.GetChains()[tileno].Count > 0;
		CompressorState cstr_info2 = new CompressorState();
		PackedValues tccp_header = default(PackedValues);
		if (flag2)
		{
			ResetState(ref cstr_info2);
			num4 = tcd.GetDepth();
			tcd.SetDepth(num4 + 1);
			comment_info.MaxIndex((uint)num4);
			comment_info.Version(0);
			comment_info.Trailer((uint)(tcd.GetLenient() ? 1 : (1 + tileno)));
			List<int> list2 = tcd.GetChains()[tileno];
			// EmitLevels may replace the list, so it is passed by ref and stored back into the
			// chains afterwards.
			EmitLevels(ref cstr_info2, tcd.GetHandler() ?? tcd.GetCompressor().GetTemplates(), ref list2, ref sortedDictionary, tcd.GetHandler() == null);
			tcd.GetChains()[tileno] = list2;
			tccp_header.Delta1((sbyte)3);
			tccp_header.Delta2((sbyte)(-1));
			tccp_header.Delta3((sbyte)(-3));
			tccp_header.Delta4((sbyte)(-1));
			tccp_header.Delta5((sbyte)2);
			tccp_header.Delta6((sbyte)(-2));
			tccp_header.Delta7((sbyte)(-2));
			tccp_header.Delta8((sbyte)(-2));
			uint value2 = BitHelpers.ToBits(tcd.GetChains()[tileno].Count);
			tccp_header.Total2(value2);
			tccp_header.Total1(value2);
			comment_info.Stamp((uint)(ComputeCost(cstr_info2) + Marshal.SizeOf(tccp_header)));
		}
		// Symbol indices cover the global classes (mode) plus the page-local ones; Classify turns
		// the total into a bit width, e.g. 5 symbols need 3 bits.
		int num5 = tcd.GetMode() + (tcd.GetChains().ContainsKey(tileno) ? tcd.GetChains()[tileno].Count : 0);
		// The component offset is read only when the builder is closed and has an entry for this
		// page.
		int num6 = tcd.GetClosed() ? (tcd.GetSymbols().Contains(tileno) ? tcd.GetSymbols()[tileno] : 0) : 0;
		// Strip width 1 with no refined symbols, so positions and class ids come straight from the
		// compressor.
		EncodeSymbolRegion(cstr_info, tcd.GetRanks(), sortedDictionary, tcd.GetBuckets()[tileno], tcd.GetCompressor().GetPositions(), tcd.GetHandler() ?? tcd.GetCompressor().GetTemplates(), tcd.GetCompressor().GetClassIds(), 1, Classify(num5), null, null, num6, tcd.GetLevel(), tcd.GetHandler() == null);
		int num7 = ComputeCost(cstr_info);
		tcc_header.BitBuffer(BitHelpers.ToBits(tcd.GetHeads()[tileno]));
		tcc_header.Position(BitHelpers.ToBits(tcd.GetTails()[tileno]));
		tcc_header.FlagG((byte)0);
		tcc_header.FlagF((byte)(tcd.GetClosed() ? 1 : 0));
		pi.SetValue(BitHelpers.ToBits(tcd.GetBuckets()[tileno].Count));
		tpc.SetX(-1);
		tpc.SetY(-1);
		tpc.SetWidth(-1);
		tpc.SetHeight(-1);
		qcc_info.MaxIndex((uint)tcd.GetDepth());
		num4 = tcd.GetDepth();
		tcd.SetDepth(num4 + 1);
		qcc_info.Version((int)(byte)num2);
		qcc_info.Items().Add(tcd.GetMarker());
		if (flag2)
		{
			qcc_info.Items().Add((int)comment_info.MaxIndex());
		}
		if (tcd.GetClosed())
		{
			// The region length is the sizes of the header structures plus the coded byte count;
			// without tpc it uses the fixed 23 instead.
			qcc_info.Stamp((uint)(Marshal.SizeOf(tcc_header) + Marshal.SizeOf(pi) + Marshal.SizeOf(tpc) + num7));
		}
		else
		{
			qcc_info.Stamp((uint)(23 + num7));
		}
		qcc_info.Level(2);
		qcc_info.Trailer((uint)(tcd.GetLenient() ? 1 : (1 + tileno)));
		int num8 = (flag2 ? ComputeCost(cstr_info2) : 0);
		if (tcd.GetStrict())
		{
			tcch_info.MaxIndex((uint)tcd.GetDepth());
			num4 = tcd.GetDepth();
			tcd.SetDepth(num4 + 1);
			tcch_info.Version(num3);
			tcch_info.Trailer((uint)(tcd.GetLenient() ? 1 : (1 + tileno)));
		}
		if (flag)
		{
			eof_info.MaxIndex((uint)tcd.GetDepth());
			num4 = tcd.GetDepth();
			tcd.SetDepth(num4 + 1);
			eof_info.Version(num);
			eof_info.Trailer(0u);
		}
		tlma_info.Stamp();
		if (flag2)
		{
			comment_info.Stamp();
		}
		qcc_info.Stamp();
		if (tcd.GetStrict())
		{
			tcch_info.Stamp();
		}
		if (flag)
		{
			eof_info.Stamp();
		}
		// current follows the list length as each part is appended; the coded bytes go straight
		// after the region headers.
		List<byte> list3 = new List<byte>();
		int current = 0;
		WriteHeaderData(tlma_info, ref current, ref list3);
		SerializeOperand(tile_header, ref current, ref list3);
		if (flag2)
		{
			WriteHeaderData(comment_info, ref current, ref list3);
			SerializeOperand(tccp_header, ref current, ref list3);
			WriteHeaderData(cstr_info2, ref list3);
			current += num8;
		}
		WriteHeaderData(qcc_info, ref current, ref list3);
		SerializeOperand(tcc_header, ref current, ref list3);
		if (tcd.GetClosed())
		{
			SerializeOperand(tpc, ref current, ref list3);
		}
		SerializeOperand(pi, ref current, ref list3);
		WriteHeaderData(cstr_info, ref list3);
		current = list3.Count;
		if (tcd.GetStrict())
		{
			WriteHeaderData(tcch_info, ref current, ref list3);
		}
		if (flag)
		{
			WriteHeaderData(eof_info, ref current, ref list3);
		}
		// result is set only when bytes were written, and then holds the total length.
		if (current == 0)
		{
			return null;
		}
		result = current;
		return list3;
	}

	/// <summary>
	/// Returns ceil(log2(value)): for 5, shifting gives 2 then 1, so num is 2, and since 5 is not a
	/// power of two the result is 3. For 8 it returns 3; 0 and 1 return 0.
	/// </summary>
	private int Classify(int value)
	{
		int num = 0;
		bool flag = (value & (value - 1)) == 0;
		while ((value >>= 1) > 0)
		{
			num++;
		}
		if (!flag)
		{
			return num + 1;
		}
		return num;
	}

	/// <summary>
	/// The box appends its own bytes, and index becomes the new list length.
	/// </summary>
	private void WriteHeaderData(ByteWriter3 box, ref int index, ref List<byte> headerData)
	{
		box.Items(headerData);
		index = headerData.Count;
	}

	/// <summary>
	/// Groups components into horizontal strips by their weight coordinate, then codes each strip's
	/// offset, each symbol's horizontal offset and each class index into state. With
	/// refinedSymbols, each placed template is compared against its refined bitmap to decide
	/// whether a refinement flag is written.
	/// </summary>
	private void EncodeSymbolRegion(CompressorState state, SortedDictionary<int, int> ranks, SortedDictionary<int, int> extraRanks, List<int> components, SampleBuffer positions, FrameState templates, ChannelState classIds, int stripWidth, int symbolBits, FrameState refinedSymbols, BufferState boxes, int componentOffset, int refinementThreshold, bool removeBorder)
	{
		int deltaContext = 2;
		int stripContext = 3;
		int firstContext = 6;
		int offsetContext = 7;
		int refinementContext = 12;
		// Only strip widths of 1, 2, 4 or 8 are coded; any other width writes nothing at all, not
		// even a flush.
		if (stripWidth != 1 && stripWidth != 2 && stripWidth != 4 && stripWidth != 8)
		{
			return;
		}
		SampleBuffer points;
		if (refinedSymbols != null)
		{
			// For refinement, the points are each box's left edge and bottom row, y + height - 1.
			points = BitHelpers.CreateCodec(0);
			for (int i = 0; i < boxes.Position(); i++)
			{
				AddPoint(points, (float)boxes.Entries()[i].GetX(), (float)(boxes.Entries()[i].GetY() + boxes.Entries()[i].GetHeight() - 1));
			}
		}
		else
		{
			points = positions;
		}
		int count = components.Count;
		List<int> sorted = components;
		SortByFloatMetric(ref sorted, points);
		int stripTop = 0;
		int firstLeft = 0;
		EncodeSymbol(state, stripContext, 0);
		List<int> strip = new List<int>();
		int next;
		for (int start = 0; start < count; start = next)
		{
			// The strip start rounds the weight down to a multiple of the width, e.g. weight 13
			// with width 4 gives 12.
			int stripStart = (int)(points.GetWeights()[sorted[start]] / stripWidth) * stripWidth;
			strip.Clear();
			strip.Add(sorted[start]);
			for (next = start + 1; next < count; next++)
			{
				// The sort must yield ascending weights; a smaller weight ends the method without
				// flushing the encoder.
				if (points.GetWeights()[sorted[next]] < stripStart)
				{
					return;
				}
				if (points.GetWeights()[sorted[next]] >= stripStart + stripWidth)
				{
					break;
				}
				strip.Add(sorted[next]);
			}
			SortByFloatWidth(ref strip, points);
			int stripDelta = stripStart - stripTop;
			// The strip offset is coded in strip units, e.g. from 0 to 12 with width 4 it codes 3.
			EncodeSymbol(state, stripContext, stripDelta / stripWidth);
			stripTop = stripStart;
			bool first = true;
			int currentLeft = 0;
			foreach (int component in strip)
			{
				if (first)
				{
					first = false;
					// The first symbol of each strip is coded relative to the previous strip's
					// first symbol, which carries over in firstLeft.
					int firstDelta = (int)(points.GetSamples()[component] - firstLeft);
					EncodeSymbol(state, firstContext, firstDelta);
					firstLeft += firstDelta;
					currentLeft = firstLeft;
				}
				else
				{
					int leftDelta = (int)(points.GetSamples()[component] - currentLeft);
					EncodeSymbol(state, deltaContext, leftDelta);
					currentLeft += leftDelta;
				}
				if (stripWidth > 1)
				{
					// The vertical position inside a strip is coded only when a strip spans more
					// than one row.
					int topDelta = (int)(points.GetWeights()[component] - stripTop);
					EncodeSymbol(state, offsetContext, topDelta);
				}
				int classId = (int)classIds.Samples()[component + (refinedSymbols != null ? componentOffset : 0)];
				int symbolIndex;
				// Global classes keep their own rank, and page-local classes are numbered after
				// them, e.g. with 10 global ranks, local rank 2 becomes 12; an unknown class ends
				// the method without flushing.
				if (ranks.ContainsKey(classId))
				{
					symbolIndex = ranks[classId];
				}
				else if (extraRanks.ContainsKey(classId))
				{
					symbolIndex = extraRanks[classId] + ranks.Count;
				}
				else
				{
					return;
				}
				EncodeBits(state, symbolBits, symbolIndex);
				if (refinedSymbols != null)
				{
					int index = componentOffset + component;
					WorkState symbol;
					if (removeBorder)
					{
						// Trims 6 pixels from every edge, which is why the width advance later
						// subtracts 12.
						symbol = RemoveBorder(templates.Items()[classId], 6);
					}
					else
					{
						symbol = templates.Items()[classId];
					}
					FillPaddingBits(ref symbol, 0);
					int boxLeft = boxes.Entries()[component].GetX();
					int boxTop = boxes.Entries()[component].GetY();
					// Template top = bottom weight minus template height plus one, so offsets
					// compare the box corner with the template corner.
					int symbolTop = (int)(positions.GetWeights()[index] - symbol.GetBeta()) + 1;
					int symbolLeft = (int)positions.GetSamples()[index];
					int offsetX = boxLeft - symbolLeft;
					int offsetY = boxTop - symbolTop;
					WorkState refined = refinedSymbols.Items()[component];
					FillPaddingBits(ref refined, 0);
					refinedSymbols.Items()[component] = refined;
					WorkState difference = CopyRaster(null, refinedSymbols.Items()[component]);
					// Combines the template into a copy of the refined bitmap using
					// BitHelpers.literalCount ^ literalMask as the raster operation, then counts
					// the set pixels left over.
					BlitRaster(difference, offsetX, offsetY, symbol.GetAlpha(), symbol.GetBeta(), BitHelpers.literalCount ^ BitHelpers.literalMask, symbol, 0, 0);
					int pixelCount = 0;
					CountPixels(difference, ref pixelCount, null);
					// A close match or a horizontal offset outside -1..1 codes refinement flag 0
					// and moves the cursor past the symbol.
					if (pixelCount <= refinementThreshold || offsetX < -1 || offsetX > 1)
					{
						EncodeSymbol(state, refinementContext, 0);
						// The cursor moves by template width minus one, e.g. width 20 with the
						// border removed gives 20 - 12 - 1 = 7.
						currentLeft += templates.Items()[classId].GetAlpha() - (removeBorder ? 12 : 0) - 1;
					}
				}
				else
				{
					currentLeft += templates.Items()[classId].GetAlpha() - (removeBorder ? 12 : 0) - 1;
				}
			}
			// Closes each strip with a code in the delta context.
			RefineCodes(state, deltaContext);
		}
		FlushEncoder(state);
	}

	private void FlushEncoder(CompressorState state)
	{
		// Uses the coder's register and interval width: low 16 bits are set, and 32768 is taken
		// back off if the result reaches the interval end.
		int limit = state.GetBitLength() + state.GetWidth();
		state.SetBitLength(state.GetBitLength() | 65535);
		if (state.GetBitLength() >= limit)
		{
			state.SetBitLength(state.GetBitLength() - 32768);
		}
		// Two byte-outs push the remaining register bits, then the last pending byte is written.
		state.SetBitLength(state.GetBitLength() << state.GetDepth());
		ShiftOutByte(state);
		state.SetBitLength(state.GetBitLength() << state.GetDepth());
		ShiftOutByte(state);
		EmitByte(state);
		// The stream always ends with a 255 byte followed by 172; a 255 already pending is not
		// repeated.
		if (state.GetMarker() != 255)
		{
			state.SetMarker((byte)255);
			EmitByte(state);
		}
		state.SetMarker((byte)172);
		EmitByte(state);
	}

	private void ShiftOutByte(CompressorState state)
	{
		// After a 255 byte only 7 bits are taken next (shift 20 instead of 19), which keeps any
		// carry from running into it.
		bool carry = state.GetMarker() == 255;
		// Register bit 27 is a carry into the pending byte; if that byte becomes 255 the carry bit
		// is cleared and the 7-bit path is taken.
		if (!carry && state.GetBitLength() >= 134217728)
		{
			state.SetMarker((byte)(state.GetMarker() + 1));
			if (state.GetMarker() == 255)
			{
				state.SetBitLength(state.GetBitLength() & 134217727);
				carry = true;
			}
		}
		// Offset starts at -1 from ResetState, so the first call has no pending byte to write.
		if (state.GetOffset() >= 0)
		{
			EmitByte(state);
		}
		if (carry)
		{
			state.SetMarker((byte)(state.GetBitLength() >> 20));
			state.SetOffset(state.GetOffset() + 1);
			state.SetBitLength(state.GetBitLength() & 1048575);
			state.SetDepth(7);
		}
		else
		{
			state.SetMarker((byte)(state.GetBitLength() >> 19));
			state.SetOffset(state.GetOffset() + 1);
			state.SetBitLength(state.GetBitLength() & 524287);
			state.SetDepth(8);
		}
	}

	/// <summary>
	/// Writes the pending byte into the current 20480-byte payload; a full payload moves into the
	/// cache under the next sequential key and a new one is allocated.
	/// </summary>
	private void EmitByte(CompressorState state)
	{
		int blockSize = 20480;
		if (state.GetPhase() == blockSize)
		{
			state.GetCache().Add(state.GetCache().Count, state.GetPayload());
			state.SetPhase(0);
			state.SetPayload(new byte[blockSize]);
		}
		byte[] payload = state.GetPayload();
		int position = state.GetPhase();
		state.SetPhase(position + 1);
		payload[position] = state.GetMarker();
	}

	/// <summary>
	/// Codes value most significant bit first; the context starts at 1 and shifts in each coded
	/// bit. For bits 3 and value 5 the bits 1, 0, 1 are coded in contexts 1, 3 and 6.
	/// </summary>
	private void EncodeBits(CompressorState state, int bits, int value)
	{
		if (state.GetOrder() == null || state.GetOrder().Count == 0)
		{
			// A missing or empty order list is recreated with room for the 2^bits contexts.
			state.SetOrder(new List<int>(1 << bits));
		}
		uint mask = (1u << bits + 1) - 1u;
		// Moves the top coded bit into bit 31 so each step can read it with the 2147483648 mask.
		value <<= 32 - bits;
		uint context = 1u;
		for (int i = 0; i < bits; i++)
		{
			uint maskedContext = context & mask;
			uint bit = (uint)(value & 2147483648L) >> 31;
			List<int> order = state.GetOrder();
			EncodeBit(state, ref order, maskedContext, bit);
			state.SetOrder(order);
			context = context << 1 | bit;
			value <<= 1;
		}
	}

	/// <summary>
	/// Sets interval width 32768, an empty register, a shift count of 12, no pending byte and an
	/// empty block cache; the payload array is left as it is.
	/// </summary>
	private void ResetState(ref CompressorState bio)
	{
		bio.SetWidth(32768);
		bio.SetBitLength(0);
		bio.SetDepth(12);
		bio.SetOffset(-1);
		bio.SetMarker((byte)0);
		bio.SetPhase(0);
		bio.SetCache(new Dictionary<int, byte[]>());
	}

	/// <summary>
	/// Counts how often each class id occurs among components; classes used more than once, or
	/// every class when there is only one page, form the global dictionary and its count becomes
	/// the mode. Components are then bucketed by page, and single-use classes become that page's
	/// chains. For example, counts [3,1,2] on two pages put classes 0 and 2 in the dictionary and
	/// class 1 in its page's chain.
	/// </summary>
	private List<byte> EncodeHeaderData(CompressionBuilder tcd)
	{
		int num = 0;
		bool flag = tcd.GetCompressor().GetPageCount() == 1;
		List<int> list = new List<int>(tcd.GetCompressor().GetTemplates().CurrentIndex());
		for (int i = 0; i < tcd.GetCompressor().GetClassIds().Offset(); i++)
		{
			int tileIndex = 0;
			GetValue(tcd.GetCompressor().GetClassIds(), i, ref tileIndex);
			// Grows the count list so that any class index can be incremented.
			while (list.Count <= tileIndex)
			{
				list.Add(0);
			}
			list[tileIndex]++;
		}
		List<int> list2 = new List<int>();
		for (int j = 0; j < tcd.GetCompressor().GetTemplates().CurrentIndex(); j++)
		{
			if (list[j] == 0)
			{
				// Stops at the first class with no components, so only classes before a gap are
				// considered.
				break;
			}
			if (list[j] > 1 || flag)
			{
				list2.Add(j);
			}
		}
		tcd.SetMode(list2.Count);
		for (int k = 0; k < tcd.GetCompressor().GetPageIds().Offset(); k++)
		{
			int value = 0;
			GetValue(tcd.GetCompressor().GetPageIds(), k, ref value);
			if (tcd.GetBuckets().ContainsKey(value))
			{
				tcd.GetBuckets()[value].Add(k);
			}
			else
			{
				List<int> collection = new List<int>();
				tcd.GetBuckets().Add(value, new List<int>(collection) { k });
			}
			int tileIndex = 0;
			GetValue(tcd.GetCompressor().GetClassIds(), k, ref tileIndex);
			if (list[tileIndex] == 1 && !flag)
			{
				if (tcd.GetChains().ContainsKey(value))
				{
					tcd.GetChains()[value].Add(tileIndex);
				}
				else
				{
					List<int> collection2 = new List<int>();
					tcd.GetChains().Add(value, new List<int>(collection2) { tileIndex });
				}
			}
		}
		PrepareBlock(tcd.GetCompressor());
		CompressorState cstr_info = new CompressorState();
		ChunkHeader soc_marker = default(ChunkHeader);
		byte[] array = new byte[8] { 151, 74, 66, 50, 13, 10, 26, 10 };
		// The fixed 8-byte array and the page count go first only in strict mode.
		if (tcd.GetStrict())
		{
			soc_marker.SetLength(BitHelpers.ToBits(tcd.GetCompressor().GetPageCount()));
			soc_marker.SetTag((byte)1);
			soc_marker.SetData(new byte[array.Length]);
			int num3 = 0;
			byte[] array2 = array;
			foreach (byte value2 in array2)
			{
				soc_marker.GetData()[num3] = Convert.ToByte(value2);
				num3++;
			}
		}
		ByteWriter3 tlma_info = new ByteWriter3();
		PackedValues tccp_header = default(PackedValues);
		SortedDictionary<int, int> sortedDictionary = new SortedDictionary<int, int>();
		tcd.SetRanks(sortedDictionary);
		EmitLevels(ref cstr_info, tcd.GetHandler() ?? tcd.GetCompressor().GetTemplates(), ref list2, ref sortedDictionary, tcd.GetHandler() == null);
		int num4 = ComputeCost(cstr_info);
		tccp_header.Delta1((sbyte)3);
		tccp_header.Delta2((sbyte)(-1));
		tccp_header.Delta3((sbyte)(-3));
		tccp_header.Delta4((sbyte)(-1));
		tccp_header.Delta5((sbyte)2);
		tccp_header.Delta6((sbyte)(-2));
		tccp_header.Delta7((sbyte)(-2));
		tccp_header.Delta8((sbyte)(-2));
		uint value4 = BitHelpers.ToBits(list2.Count);
		tccp_header.Total2(value4);
		tccp_header.Total1(value4);
		// The marker stores the index given to the dictionary header, which each page region later
		// refers to.
		tcd.SetMarker(tcd.GetDepth());
		tlma_info.MaxIndex((uint)tcd.GetDepth());
		int num5 = tcd.GetDepth();
		tcd.SetDepth(num5 + 1);
		tlma_info.Version(num);
		// Records 18 plus the coded dictionary length.
		tlma_info.Stamp((uint)(18 + num4));
		tlma_info.Trailer(0u);
		tlma_info.Level(1);
		List<byte> list3 = new List<byte>();
		int current = 0;
		if (tcd.GetStrict())
		{
			SerializeOperand(soc_marker, ref current, ref list3);
		}
		WriteHeaderData(tlma_info, ref current, ref list3);
		SerializeOperand(tccp_header, ref current, ref list3);
		WriteHeaderData(cstr_info, ref list3);
		return list3;
	}

	/// <summary>
	/// Appends every full cached block, then only the used part of the current payload, e.g. 45000
	/// coded bytes come out as two 20480-byte blocks plus 4040 bytes.
	/// </summary>
	private void WriteHeaderData(CompressorState stream, ref List<byte> headerData)
	{
		foreach (KeyValuePair<int, byte[]> item in stream.GetCache())
		{
			headerData.AddRange(item.Value);
		}
		byte[] array = new byte[stream.GetPhase()];
		Array.Copy(stream.GetPayload(), array, stream.GetPhase());
		headerData.AddRange(array);
	}
}
