/*
 * Holds the state of a decoder that reads samples from a stream. This covers format values such as
 * channels, sample rate and bit depth, a byte buffer with its offset and length, a bit accumulator
 * with masks, code tables, and linked lists of contexts and sub-decoders. The constructor is
 * private and sets the state defaults before it creates the decode options. Disposal follows the
 * standard pattern: Dispose(true), then suppressing finalization.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Text;

internal sealed partial class PdmDecoder : IDisposable
{
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	internal static readonly Encoding TextEncoding;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	internal string Label;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	internal int Position;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	internal ContextFlags Input;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	internal uint Flags;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	internal BitReader3 Settings;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	internal int Channels;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	internal int SampleRate;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	internal int BitDepth;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	internal int FrameCount;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	internal DecoderBase2 Chunk;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	internal int ChunkSize;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	internal byte[] Buffer;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	internal int BufferOffset;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	internal int BufferLength;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	internal int Remaining;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	internal object State;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	internal PdmDecoder.SwabMode2 SwabMode;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	internal DecodeOptions Scratch;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private uint _bitBuffer;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private uint[] _bitMasks;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private int _bitCount;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private short _lastValue;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private StreamParser2 _parser;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private int[] _samples;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private uint[] _table;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private short _previousSample;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private uint _crc;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private uint _checksum;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private short _step;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private uint _frameSize;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private int _frameIndex;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private bool _finished;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private CodeEntry[] _codeTable;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private int _codeCount;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private CodeEntry _currentCode;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private PdmDecoder.ContextNode _contexts;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private DecoderBase2[] _decoders;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private PdmDecoder.ChainNode _chain;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private DecodeOptions _options;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private bool _disposed;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private Stream _stream;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private DecoderOptions _decoderOptions;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private static readonly CodeEntry[] DefaultCodes;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private static readonly CodeEntry[] ExtendedCodes;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private static readonly uint[] Masks;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private static readonly int[] StepTable;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private static readonly int[] IndexTable;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private static readonly byte[] ReverseTable;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private static readonly byte[] SignatureBytes;

	private PdmDecoder()
	{
		// State starts as a boxed int 0 rather than null.
		this.State = 0;
		this.SwabMode = PdmDecoder.SwabMode2.pdmNone;
		// Initialize runs before _options is created, so _options is still null while it runs.
		this.Initialize();
		this._options = new DecodeOptions();
	}

	/// <summary>
	/// Calls Dispose(true), then GC.SuppressFinalize, so no finalizer runs for this instance
	/// afterwards.
	/// </summary>
	public void Dispose()
	{
		this.Dispose(true);
		GC.SuppressFinalize(this);
	}

	/// <summary>
	/// Callback that receives a byte buffer with its start offset, and a sample array with a start,
	/// a count and a channel index.
	/// </summary>
	public delegate void BufferCallback(byte[] buffer, int offset, int[] samples, int sampleOffset, int sampleCount, int channel);

	/// <summary>
	/// Modes stored in SwabMode; the constructor selects pdmNone.
	/// </summary>
	internal enum SwabMode2
	{
		pdmNone = 0,
		pdmSwab16Bit = 1,
		pdmSwab24Bit = 2,
		pdmSwab32Bit = 3,
		pdmSwab64Bit = 4
	}

	/// <summary>
	/// Node of a singly linked list that pairs a string key with a payload of any type; the
	/// _contexts field has this node type.
	/// </summary>
	private sealed class ContextNode
	{
		public PdmDecoder.ContextNode Next;

		public object Payload;

		public string Key;
	}

	/// <summary>
	/// Node of a singly linked list of DecoderBase2 items; the _chain field has this node type.
	/// </summary>
	private sealed class ChainNode
	{
		public PdmDecoder.ChainNode Next;

		public DecoderBase2 Item;
	}

	/// <summary>
	/// Callback that receives the decoder itself.
	/// </summary>
	public delegate void StateCallback(PdmDecoder decoder);
}
