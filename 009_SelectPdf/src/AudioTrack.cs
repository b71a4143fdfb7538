/*
 * Builds an embedded sound object that sits in a rectangle on a page and points at a stream of
 * audio data. The stream is required at construction and is stored as the object's "Object" entry.
 * Sample rate, bit depth, channel layout, format and encoding are held as plain fields until
 * writing. WriteTo then copies them into entries on the stream and on this object, registers the
 * stream with the document, and only after that lets the base class serialize.
 */
using System;
using System.Diagnostics;
using System.Drawing;

internal sealed class AudioTrack : OwnerBoundControl, IAudioSource, IHasKind
{
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private SampleFormat format;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private ResourceSource stream;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private EncodingType encoding;

	/// <summary>
	/// Defaults used when no setter is called: 22050 samples per second, 8 bits, mono.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private int sampleRate = 22050;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private ChannelLayout2 channels = ChannelLayout2.Mono;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private int bitDepth = 8;

	/// <summary>
	/// The rectangle and page go to the base constructor. A null data stream throws before any
	/// entry is set, so every instance has an "Object" entry.
	/// </summary>
	public AudioTrack(RectangleF a, PdfPage2 c, BigEndianTextLoader e)
		: base(c, a)
	{
		if (e == null)
		{
			throw new Exception("No 'object' specified.");
		}
		stream = e;
		SetObjectInfo(e);
	}

	public override AnnotationType Style()
	{
		return AnnotationType.Sound;
	}

	public int SampleRate()
	{
		return sampleRate;
	}

	/// <summary>
	/// Stores any integer as given, with no range check; the value reaches output only through
	/// SetObjectInfo at write time.
	/// </summary>
	public void SampleRate(int a)
	{
		if (sampleRate != a)
		{
			sampleRate = a;
		}
	}

	public int BitDepth()
	{
		return bitDepth;
	}

	public void BitDepth(int A_0)
	{
		if (bitDepth != A_0)
		{
			bitDepth = A_0;
		}
	}

	public SampleFormat Format()
	{
		return format;
	}

	public void Format(SampleFormat a)
	{
		if (format != a)
		{
			format = a;
		}
	}

	public ChannelLayout2 Channels()
	{
		return channels;
	}

	public void Channels(ChannelLayout2 a)
	{
		if (channels != a)
		{
			channels = a;
		}
	}

	public EncodingType Encoding()
	{
		return encoding;
	}

	public void Encoding(EncodingType a)
	{
		if (encoding != a)
		{
			encoding = a;
		}
	}

	/// <summary>
	/// The entries must be refreshed before base.WriteTo runs, so that values changed through the
	/// setters after construction appear in the output.
	/// </summary>
	public override void WriteTo(CompressingWriter a)
	{
		if (a == null)
		{
			throw new Exception("No 'target' specified.");
		}
		SetObjectInfo(a.GetCurrentSink());
		base.WriteTo(a);
	}

	private void SetObjectInfo(BigEndianTextLoader a)
	{
		if (a == null)
		{
			throw new Exception("No 'object' specified.");
		}
		WrappedSource wrappedSource = new WrappedSource(a);
		SetNamed("Object", wrappedSource);
	}

	/// <summary>
	/// Puts the sample rate under "Sound", the channels under "Channels", the bit depth under
	/// "Bits" and the Format() name under "Encoding" on the stream itself; Encoding() goes under
	/// "Encoding" on this object instead.
	/// </summary>
	private void SetObjectInfo(Document2 a)
	{
		FixedValue value = new FixedValue((long)SampleRate());
		FixedValue value2 = new FixedValue((long)BitDepth());
		// Channels is written as the enum's numeric value.
		FixedValue value3 = new FixedValue((long)(int)Channels());
		ObjectUri objectUri = new ObjectUri(DrawingHelpers.EnumToName(Format()));
		stream.AddNamedItem("Sound", value);
		stream.AddNamedItem("Channels", value3);
		stream.AddNamedItem("Bits", value2);
		stream.AddNamedItem("Encoding", objectUri);
		// The Contains check keeps repeated writes from adding the same stream to the registry
		// twice.
		if (!a.GetObjectRegistry().Contains(stream))
		{
			a.AddObject(stream);
		}
		ObjectUri objectUri2 = new ObjectUri(DrawingHelpers.EnumToName(Encoding()));
		AddNamedItem("Encoding", objectUri2);
	}
}
