/*
 * Holds the state of a fax-image decoder that sits on DecoderBase2. That state includes pending
 * input bits, runs from the previous row for reference, and a bit-level output buffer. The code
 * tables are static and shared by every instance. The mode enums select a one-dimensional,
 * two-dimensional or run-length path for decoding and a one- or two-dimensional path for encoding.
 */
using System.Diagnostics;

internal sealed class FaxDecoder : DecoderBase2
{
	/// <summary>
	/// Each entry pairs a code of the given bit length with the value it stands for.
	/// </summary>
	private struct HuffmanEntry
	{
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		public short length;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		public short code;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		public short value;

		public HuffmanEntry(short length, short code, short value)
		{
			this.length = length;
			this.code = code;
			this.value = value;
		}
	}

	private struct RunEntry
	{
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		public byte width;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		public byte state;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		public int parameter;

		public RunEntry(byte width, byte state, int parameter)
		{
			this.width = width;
			this.state = state;
			this.parameter = parameter;
		}
	}

	/// <summary>
	/// Values run from 0 to 3 in declaration order.
	/// </summary>
	private enum DecoderMode
	{
		useFax3_1DDecoder,
		useFax3_2DDecoder,
		useFax4Decoder,
		useFax3RLEDecoder
	}

	private enum EncoderMode
	{
		useFax1DEncoder,
		useFax2DEncoder
	}

	internal zn contextInfo;

	internal btv reader;

	internal bd target;

	internal int imageWidth;

	internal int imageLength;

	internal int rowBytes;

	internal string sourceName;

	internal int pageIndex;

	internal string description;

	internal PdmDecoder.BufferCallback options;

	/// <summary>
	/// The readonly keyword fixes the array references, not their contents. Any change to an
	/// element is seen by every decoder.
	/// </summary>
	private static readonly CodeEntry[] whiteTable;

	private static readonly CodeEntry[] blackTable;

	private static readonly CodeEntry[] modeTable;

	private DecodeOptions currentOptions;

	private DecodeOptions defaultOptions;

	/// <summary>
	/// bitBuffer holds input bits not yet consumed, and bitCount says how many of them are valid.
	/// </summary>
	private int bitBuffer;

	private int bitCount;

	private int lineCount;

	private DecoderMode mode;

	private byte[] inputBuffer;

	private int inputPosition;

	private int inputLength;

	private int runLength;

	/// <summary>
	/// Runs from the previous row, which two-dimensional decoding compares the current row against.
	/// </summary>
	private int[] referenceRuns;

	private int runIndex;

	private int currentColor;

	private int position;

	private int changeCount;

	private int rowsDecoded;

	private int kFactor;

	private int maxLines;

	private EncoderMode encoderMode;

	private bool isEncoding;

	private byte[] outputBuffer;

	private int outputPosition;

	private int outputBitCount;

	private int outputBits;

	private byte[] previousRow;

	private int rowLength;

	private static readonly int[] maskTable;

	private static readonly int[] whiteTerminatingCodes;

	private static readonly int[] blackTerminatingCodes;

	private static readonly byte[] bitReverseTable;

	public FaxDecoder(PdmDecoder decoder, DecoderState state, string name)
		: base(decoder, state, name)
	{
		// The base constructor runs first with the decoder, state and name. After construction
		// currentOptions is still null and only defaultOptions is set.
		this.defaultOptions = new dzr();
	}
}
