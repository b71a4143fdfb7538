/*
 * Reads JPEG markers and sets up per-frame and per-scan layout for each component, alongside small
 * holder types for bit-reader state, coded entries and frame bookkeeping. ScanDecoder keeps its
 * own flags (started, in headers, deferred, end of image) and works on fields of a shared
 * DecoderContext. ReadMarkers sets up the frame once, at the first start-of-scan seen while still
 * in headers. Start must run before ReadNext hands decoding over to context.ajre, because
 * PrepareScan fills the block counts and ordering table that LatchQuantTables and later steps
 * read.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;

/// <summary>
/// Plain holder with a getter and setter method pair per field; the DebuggerBrowsable attribute
/// hides the raw fields from the debugger's variable view.
/// </summary>
internal struct BitState
{
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private uint bitBuffer;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private uint position;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private uint limit;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private uint offset;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private byte flagD;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private byte flagF;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private byte flagG;

	internal uint BitBuffer()
	{
		return bitBuffer;
	}

	internal void BitBuffer(uint value)
	{
		bitBuffer = value;
	}

	internal uint Position()
	{
		return position;
	}

	internal void Position(uint value)
	{
		position = value;
	}

	internal uint Limit()
	{
		return limit;
	}

	internal void Limit(uint value)
	{
		limit = value;
	}

	internal uint Offset()
	{
		return offset;
	}

	internal void Offset(uint value)
	{
		offset = value;
	}

	internal byte FlagD()
	{
		return flagD;
	}

	internal void FlagD(byte value)
	{
		flagD = value;
	}

	internal byte FlagF()
	{
		return flagF;
	}

	internal void FlagF(byte value)
	{
		flagF = value;
	}

	internal byte FlagG()
	{
		return flagG;
	}

	internal void FlagG(byte value)
	{
		flagG = value;
	}
}
internal sealed class CodeEntry
{
	private Pixels source;

	private short width;

	private short height;

	private ColorTable kind;

	private short code;

	private bool isActive;

	private bool isLocked;

	private string label;

	public CodeEntry(Pixels source, short width, short height, ColorTable kind, short code, bool isActive, bool isLocked, string label)
	{
		this.source = source;
		this.width = width;
		this.height = height;
		this.kind = kind;
		this.code = code;
		this.isActive = isActive;
		this.isLocked = isLocked;
		this.label = label;
	}

	/// <summary>
	/// Returns the label only when code is 65 and the label is non-empty; otherwise it falls back
	/// to the source's text, so "A" entries with an empty label still print something.
	/// </summary>
	public override string ToString()
	{
		if (code != 65 || label.Length == 0)
		{
			return source.ToString();
		}
		return label;
	}

	public Pixels Source()
	{
		return source;
	}

	public short Width()
	{
		return width;
	}

	public short Height()
	{
		return height;
	}

	public ColorTable Kind()
	{
		return kind;
	}

	public short Code()
	{
		return code;
	}

	public bool IsActive()
	{
		return isActive;
	}

	public bool IsLocked()
	{
		return isLocked;
	}

	public string Label()
	{
		return label;
	}

	internal void Label(string value)
	{
		label = value;
	}
}
/// <summary>
/// The private isDeferred field is also set by InitializeFrame through context.ajrg, so
/// context.ajrg is itself a ScanDecoder.
/// </summary>
internal sealed class ScanDecoder
{
	private DecoderContext context;

	private bool isStarted;

	private bool inHeaders;

	private bool isDeferred;

	private bool isEndOfImage;

	public ScanDecoder(DecoderContext context)
	{
		this.context = context;
		inHeaders = true;
	}

	/// <summary>
	/// Once Start has run, every call is delegated to context.ajre; before that, calls read
	/// markers.
	/// </summary>
	public JpegReadResult ReadNext()
	{
		if (isStarted)
		{
			return context.ajre.qnl();
		}
		return ReadMarkers();
	}

	/// <summary>
	/// Restores the constructor's state so the next ReadMarkers call treats markers as headers
	/// again.
	/// </summary>
	public void Reset()
	{
		isStarted = false;
		isDeferred = false;
		isEndOfImage = false;
		inHeaders = true;
		context.ajrh.lpa();
		context.ajpt = null;
	}

	/// <summary>
	/// The order matters: block layout first, then quantization copies per scanned component, then
	/// the context hooks, and only then the started flag that switches ReadNext.
	/// </summary>
	public void Start()
	{
		PrepareScan();
		LatchQuantTables();
		context.ajri.__n5f334bf227d4d714f74ae4d8();
		context.ajre.qnk();
		isStarted = true;
	}

	public void Stop()
	{
		isStarted = false;
	}

	public bool IsDeferred()
	{
		return isDeferred;
	}

	public bool IsEndOfImage()
	{
		return isEndOfImage;
	}

	/// <summary>
	/// After EOI is seen, later calls return EOI again without reading further.
	/// </summary>
	private JpegReadResult ReadMarkers()
	{
		if (isEndOfImage)
		{
			return JpegReadResult.JPEG_REACHED_EOI;
		}
		JpegReadResult result = context.ajrh.lpb();
		switch (result)
		{
		case JpegReadResult.JPEG_REACHED_SOS:
			// Only the first start-of-scan sets up the frame; later ones restart the decoder held
			// in context.ajrg.
			if (inHeaders)
			{
				InitializeFrame();
				inHeaders = false;
			}
			else
			{
				context.ajrg.Start();
			}
			break;
		case JpegReadResult.JPEG_REACHED_EOI:
			isEndOfImage = true;
			if (inHeaders)
			{
				if (context.ajrh.lpf())
				{
					break;
				}
			}
			else if (context.ajpr > context.ajpp)
			{
				context.ajpr = context.ajpp;
			}
			break;
		case JpegReadResult.JPEG_HEADER_OK:
		case JpegReadResult.JPEG_HEADER_TABLES_ONLY:
		case JpegReadResult.JPEG_SUSPENDED:
			break;
		}
		return result;
	}

	/// <summary>
	/// Both maxima start at 1, so they stay positive for the divisions below even with zero
	/// components.
	/// </summary>
	private void InitializeFrame()
	{
		context.ajql = 1;
		context.ajqm = 1;
		for (int i = 0; i < context.ajoq; i++)
		{
			context.ajql = Math.Max(context.ajql, context.ajth()[i].Depth());
			context.ajqm = Math.Max(context.ajqm, context.ajth()[i].Stride());
		}
		context.ajqn = 8;
		for (int i = 0; i < context.ajoq; i++)
		{
			context.ajth()[i].adeh = 8;
			// Rounds up, e.g. ajoo=100, Depth=1, ajql=2 gives ceil(100/16)=7.
			context.ajth()[i].Gain(BitMath.CeilDivide(context.ajoo * context.ajth()[i].Depth(), context.ajql * 8));
			context.ajth()[i].adeg = BitMath.CeilDivide(context.ajop * context.ajth()[i].Stride(), context.ajqm * 8);
			context.ajth()[i].adei = BitMath.CeilDivide(context.ajoo * context.ajth()[i].Depth(), context.ajql);
			context.ajth()[i].adej = BitMath.CeilDivide(context.ajop * context.ajth()[i].Stride(), context.ajqm);
			context.ajth()[i].adek = true;
			// Clearing ader makes LatchQuantTables take a fresh table copy for this frame.
			context.ajth()[i].ader = null;
		}
		context.ajqo = BitMath.CeilDivide(context.ajop, context.ajqm * 8);
		// Deferred whenever the scan covers fewer components than ajoq, or when ajpz is set.
		if (context.ajqr < context.ajoq || context.ajpz)
		{
			context.ajrg.isDeferred = true;
		}
		else
		{
			context.ajrg.isDeferred = false;
		}
	}

	/// <summary>
	/// Copies each scanned component's table only once per frame, so a later change to the shared
	/// table in ajpu does not alter a component already latched.
	/// </summary>
	private void LatchQuantTables()
	{
		for (int i = 0; i < context.ajqr; i++)
		{
			CodecSettings component = context.ajth()[context.ajqs[i]];
			if (component.ader == null)
			{
				int tableIndex = component.Pitch();
				CoefficientBlock block = new CoefficientBlock();
				// BlockCopy counts bytes, so Length*2 copies the whole array when its elements are
				// two bytes wide.
				Buffer.BlockCopy(context.ajpu[tableIndex].Coefficients, 0, block.Coefficients, 0, block.Coefficients.Length * 2);
				block.SetIsReady(context.ajpu[tableIndex].GetIsReady());
				component.ader = block;
				context.ajth()[context.ajqs[i]] = component;
			}
		}
	}

	/// <summary>
	/// A single-component scan uses one block per unit; otherwise each unit holds Depth×Stride
	/// blocks of every component.
	/// </summary>
	private void PrepareScan()
	{
		if (context.ajqr == 1)
		{
			CodecSettings component = context.ajth()[context.ajqs[0]];
			context.ajqt = component.Gain();
			context.ajqu = component.adeg;
			component.adel = 1;
			component.adem = 1;
			component.aden = 1;
			component.adeo = component.adeh;
			component.adep = 1;
			// A remainder of zero means the last column is full, e.g. adeg=7 with Stride 2 gives
			// 1, while adeg=8 gives 2, not 0.
			int remainder = component.adeg % component.Stride();
			if (remainder == 0)
			{
				remainder = component.Stride();
			}
			component.adeq = remainder;
			context.ajth()[context.ajqs[0]] = component;
			context.ajqv = 1;
			context.ajqw[0] = 0;
			return;
		}
		context.ajqt = BitMath.CeilDivide(context.ajoo, context.ajql * 8);
		context.ajqu = BitMath.CeilDivide(context.ajop, context.ajqm * 8);
		context.ajqv = 0;
		for (int i = 0; i < context.ajqr; i++)
		{
			CodecSettings component = context.ajth()[context.ajqs[i]];
			component.adel = component.Depth();
			component.adem = component.Stride();
			component.aden = component.adel * component.adem;
			component.adeo = component.adel * component.adeh;
			int remainder = component.Gain() % component.adel;
			if (remainder == 0)
			{
				remainder = component.adel;
			}
			component.adep = remainder;
			remainder = component.adeg % component.adem;
			if (remainder == 0)
			{
				remainder = component.adem;
			}
			component.adeq = remainder;
			int blocks = component.aden;
			context.ajth()[context.ajqs[i]] = component;
			// Fills ajqw with the component index once per block, e.g. aden of 4 then 1 gives
			// [0,0,0,0,1] with ajqv=5.
			while (blocks-- > 0)
			{
				context.ajqw[context.ajqv++] = i;
			}
		}
	}
}
internal sealed class FrameState
{
	private int currentIndex;

	private int capacity;

	private int step;

	private List<WorkState> items;

	private BufferState owner;

	/// <summary>
	/// Starts at index 0 with step 1 and an empty list; the owner stays null until it is set.
	/// </summary>
	internal FrameState(int capacity)
	{
		Capacity(capacity);
		CurrentIndex(0);
		Step(1);
		Items(new List<WorkState>());
	}

	internal int CurrentIndex()
	{
		return currentIndex;
	}

	internal void CurrentIndex(int value)
	{
		currentIndex = value;
	}

	internal int Capacity()
	{
		return capacity;
	}

	internal void Capacity(int value)
	{
		capacity = value;
	}

	internal int Step()
	{
		return step;
	}

	internal void Step(int value)
	{
		step = value;
	}

	internal List<WorkState> Items()
	{
		return items;
	}

	internal void Items(List<WorkState> value)
	{
		items = value;
	}

	internal BufferState Owner()
	{
		return owner;
	}

	internal void Owner(BufferState value)
	{
		owner = value;
	}
}
