/*
 * Holds one decoder's settings, buffers and code tables as private fields, each behind a pair of
 * same-named overloads. The parameterless overload reads the field and the one-argument overload
 * replaces it. The constructor fills its thirteen arguments through those setters, so a setter
 * that gains logic also runs at construction. Other fields keep their default zero or null until
 * set.
 */
using System;
using System.Linq;

internal sealed class InflateState2
{
	private int level;
	private int windowBits;
	private int memLevel;
	private int strategy;
	private int method;
	private int flags;
	private ChannelState stream;
	private int position;
	private float ratio;
	private float factor;
	private float threshold;
	private ChannelState buffer;
	private int offset;
	private int length;
	private int mask;
	private int limit;
	private ByteQueue tables;
	private FrameState source;
	private FrameState target;
	private CodeTableSet codes;
	private ChannelState header;
	private SampleBuffer lookup;
	private SampleBuffer reference;
	private ChannelState input;
	private ChannelState output;
	private SampleBuffer distances;
	private SampleBuffer literals;

	/// <summary>
	/// Seeds only the fields passed in. MemLevel, Strategy, Method, Flags, Position, Ratio, Factor,
	/// Threshold, Offset, Length, Mask, Limit, Codes and Literals keep their defaults (0, 0.0f or
	/// null).
	/// </summary>
	internal InflateState2(int level, int windowBits, ChannelState stream, ByteQueue tables, FrameState source, FrameState target, ChannelState header, ChannelState buffer, SampleBuffer lookup, SampleBuffer reference, ChannelState input, ChannelState output, SampleBuffer distances)
	{
		this.Level(level);
		this.WindowBits(windowBits);
		this.Stream(stream);
		this.Tables(tables);
		this.Source(source);
		this.Target(target);
		this.Header(header);
		this.Buffer(buffer);
		this.Lookup(lookup);
		this.Reference(reference);
		this.Input(input);
		this.Output(output);
		this.Distances(distances);
	}

	/// <summary>
	/// Setters store the given value with no range or null check, so a negative level or a null
	/// reference is kept as is; callers own validation.
	/// </summary>
	internal int Level()
	{
		return this.level;
	}

	internal void Level(int value)
	{
		this.level = value;
	}

	internal int WindowBits()
	{
		return this.windowBits;
	}

	internal void WindowBits(int value)
	{
		this.windowBits = value;
	}

	/// <summary>
	/// The constructor takes no MemLevel argument, so this reads 0 until MemLevel(int) is called;
	/// Strategy, Method and Flags behave the same.
	/// </summary>
	internal int MemLevel()
	{
		return this.memLevel;
	}

	internal void MemLevel(int value)
	{
		this.memLevel = value;
	}

	internal int Strategy()
	{
		return this.strategy;
	}

	internal void Strategy(int value)
	{
		this.strategy = value;
	}

	internal int Method()
	{
		return this.method;
	}

	internal void Method(int value)
	{
		this.method = value;
	}

	internal int Flags()
	{
		return this.flags;
	}

	internal void Flags(int value)
	{
		this.flags = value;
	}

	internal ChannelState Stream()
	{
		return this.stream;
	}

	internal void Stream(ChannelState value)
	{
		this.stream = value;
	}

	/// <summary>
	/// Position reads 0, and Ratio, Factor and Threshold read 0.0f, until their setters run.
	/// </summary>
	internal int Position()
	{
		return this.position;
	}

	internal void Position(int value)
	{
		this.position = value;
	}

	internal float Ratio()
	{
		return this.ratio;
	}

	internal void Ratio(float value)
	{
		this.ratio = value;
	}

	internal float Factor()
	{
		return this.factor;
	}

	internal void Factor(float value)
	{
		this.factor = value;
	}

	internal float Threshold()
	{
		return this.threshold;
	}

	internal void Threshold(float value)
	{
		this.threshold = value;
	}

	internal ChannelState Buffer()
	{
		return this.buffer;
	}

	internal void Buffer(ChannelState value)
	{
		this.buffer = value;
	}

	/// <summary>
	/// Offset, Length, Mask and Limit likewise read 0 until set.
	/// </summary>
	internal int Offset()
	{
		return this.offset;
	}

	internal void Offset(int value)
	{
		this.offset = value;
	}

	internal int Length()
	{
		return this.length;
	}

	internal void Length(int value)
	{
		this.length = value;
	}

	internal int Mask()
	{
		return this.mask;
	}

	internal void Mask(int value)
	{
		this.mask = value;
	}

	internal int Limit()
	{
		return this.limit;
	}

	internal void Limit(int value)
	{
		this.limit = value;
	}

	internal ByteQueue Tables()
	{
		return this.tables;
	}

	internal void Tables(ByteQueue value)
	{
		this.tables = value;
	}

	internal FrameState Source()
	{
		return this.source;
	}

	internal void Source(FrameState value)
	{
		this.source = value;
	}

	internal FrameState Target()
	{
		return this.target;
	}

	internal void Target(FrameState value)
	{
		this.target = value;
	}

	/// <summary>
	/// Reads null until Codes(CodeTableSet) is called, because the constructor has no CodeTableSet
	/// argument; callers that dereference it need that call first.
	/// </summary>
	internal CodeTableSet Codes()
	{
		return this.codes;
	}

	internal void Codes(CodeTableSet value)
	{
		this.codes = value;
	}

	internal ChannelState Header()
	{
		return this.header;
	}

	internal void Header(ChannelState value)
	{
		this.header = value;
	}

	internal SampleBuffer Lookup()
	{
		return this.lookup;
	}

	internal void Lookup(SampleBuffer value)
	{
		this.lookup = value;
	}

	internal SampleBuffer Reference()
	{
		return this.reference;
	}

	internal void Reference(SampleBuffer value)
	{
		this.reference = value;
	}

	internal ChannelState Input()
	{
		return this.input;
	}

	internal void Input(ChannelState value)
	{
		this.input = value;
	}

	internal ChannelState Output()
	{
		return this.output;
	}

	internal void Output(ChannelState value)
	{
		this.output = value;
	}

	internal SampleBuffer Distances()
	{
		return this.distances;
	}

	internal void Distances(SampleBuffer value)
	{
		this.distances = value;
	}

	/// <summary>
	/// Unlike Distances, Literals has no constructor argument and reads null until assigned.
	/// </summary>
	internal SampleBuffer Literals()
	{
		return this.literals;
	}

	internal void Literals(SampleBuffer value)
	{
		this.literals = value;
	}
}
