/*
 * Gathers several helpers that do not call one another. SourcePair serializes two big numbers.
 * TextAccumulator rebuilds text from render events, putting a line break or a space between runs
 * based on their geometry. EncodingWrapper delegates every conversion but reports no preamble.
 * FormatSpec presets build attribute sets, and EntryLog keeps entries at or above a minimum level
 * until they are flushed. ConfigRecord2 is a validated three-byte header, and ElementStyle gives
 * typed accessors over an element's attributes.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Text;

internal sealed class SourcePair : Component, INamed
{
	private readonly BitStringHolder first;

	private readonly BitStringHolder second;

	/// <summary>
	/// Both holders read from the same source in turn, so the first value must come before the
	/// second in the stream; swapping these lines would swap the values.
	/// </summary>
	public SourcePair(ByteSource source)
	{
		first = new BitStringHolder(source);
		second = new BitStringHolder(source);
	}

	public SourcePair(BigNumber firstValue, BigNumber secondValue)
	{
		first = new BitStringHolder(firstValue);
		second = new BitStringHolder(secondValue);
	}

	public BigNumber GetSecondValue()
	{
		return second.GetBits();
	}

	public BigNumber GetFirstValue()
	{
		return first.GetBits();
	}

	public string Name => StringTable.qdu(-1703237835);

	/// <summary>
	/// Any exception from base serialization is swallowed and reported as a null array, so callers
	/// must check for null.
	/// </summary>
	public override byte[] ToBytes()
	{
		try
		{
			return base.ToBytes();
		}
		catch (Exception)
		{
			return null;
		}
	}

	/// <summary>
	/// Writes the two holders as one group, first then second, matching the read order of the
	/// stream constructor.
	/// </summary>
	public override void WriteTo(ByteWriter2 writer)
	{
		writer.hea(new Component[2] { first, second });
	}
}
/// <summary>
/// Joins text runs in arrival order; lastStart and lastEnd hold the previous run's baseline
/// endpoints and decide what separator goes before the next run.
/// </summary>
internal sealed class TextAccumulator : INamedStatement, IStatementSource
{
	private Vector3 lastStart;

	private Vector3 lastEnd;

	private readonly StringBuilder text = new StringBuilder();

	public void Dispatch(IPathSource data, Listener type)
	{
		// Only text render events are handled; any other event leaves the buffer and endpoints
		// untouched.
		if (!type.Equals(Listener.RENDER_TEXT))
		{
			return;
		}
		TextRun run = (TextRun)data;
		bool isFirst = text.Length == 0;
		bool hardReturn = false;
		TransformPair segment = run.aajm();
		Vector3 start = segment.First();
		Vector3 end = segment.Second();
		if (!isFirst)
		{
			Vector3 previousStart = lastStart;
			Vector3 previousEnd = lastEnd;
			// With d = previousEnd − previousStart, |d × (previousStart − start)|² / |d|² is the
			// squared distance of the new start from the previous baseline. For example, previous
			// (0,0)→(10,0) and new start (0,−12) give 14400 / 100 = 144 > 1, so a line break is
			// added.
			if (previousEnd.Subtract(previousStart).Cross(previousStart.Subtract(start)).SqrMagnitude() / previousEnd.Subtract(previousStart).SqrMagnitude() > 1f)
			{
				hardReturn = true;
			}
		}
		if (hardReturn)
		{
			AppendText(StringTable.qdu(-1703382927));
		}
		else if (!isFirst && text[text.Length - 1] != ' ' && run.aaji().Length > 0 && run.aaji()[0] != ' ' && lastEnd.Subtract(start).Magnitude() > run.aajt() / 2f)
		{
			AppendText(StringTable.qdu(-1703176974));
		}
		AppendText(run.aaji());
		// The endpoints are updated only after appending, so the next run is always compared with
		// this one.
		lastStart = start;
		lastEnd = end;
	}

	public string GetText()
	{
		return text.ToString();
	}

	/// <summary>
	/// All appends go through here, so the buffer Length tested as isFirst in Dispatch counts every
	/// separator too.
	/// </summary>
	protected internal void AppendText(string str)
	{
		text.Append(str);
	}
}
internal sealed class ContentNode3 : ContentBase
{
	public ExpressionBuilder2 GetSection()
	{
		return ((AttributedElement<ContentBase>)this).ltc<ExpressionBuilder2>(88);
	}

	/// <summary>
	/// Builds the name table on the first call only, then returns the cached aeao.
	/// </summary>
	public override FluentBuilderBase GetNameTable()
	{
		if (aeao == null)
		{
			aeao = new ConfigurationBuilder(StringTable.qdu(-1702928347));
		}
		return aeao;
	}

	protected internal override IIterator CreateCursor()
	{
		return new CursorImpl(this, aean);
	}
}
/// <summary>
/// Forwards all conversions and metadata to the wrapped encoding but reports an empty preamble, so
/// writers that emit GetPreamble output write no byte-order mark.
/// </summary>
internal sealed class EncodingWrapper : Encoding
{
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private Encoding inner;

	public EncodingWrapper(Encoding encoding)
	{
		inner = encoding;
	}

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private static readonly byte[] emptyPreamble = new byte[0];

	public override int GetByteCount(char[] chars, int index, int count)
	{
		return inner.GetByteCount(chars, index, count);
	}

	public override int GetBytes(char[] chars, int charIndex, int charCount, byte[] bytes, int byteIndex)
	{
		return inner.GetBytes(chars, charIndex, charCount, bytes, byteIndex);
	}

	public override int GetCharCount(byte[] bytes, int index, int count)
	{
		return inner.GetCharCount(bytes, index, count);
	}

	public override int GetChars(byte[] bytes, int byteIndex, int byteCount, char[] chars, int charIndex)
	{
		return inner.GetChars(bytes, byteIndex, byteCount, chars, charIndex);
	}

	public override int GetMaxByteCount(int charCount)
	{
		return inner.GetMaxByteCount(charCount);
	}

	public override int GetMaxCharCount(int byteCount)
	{
		return inner.GetMaxCharCount(byteCount);
	}

	public override string BodyName => inner.BodyName;

	public override string HeaderName => inner.HeaderName;

	public override bool IsBrowserDisplay => inner.IsBrowserDisplay;

	public override bool IsBrowserSave => inner.IsBrowserSave;

	public override bool IsMailNewsDisplay => inner.IsMailNewsDisplay;

	public override bool IsMailNewsSave => inner.IsMailNewsSave;

	public override int WindowsCodePage => inner.WindowsCodePage;

	public override int CodePage => inner.CodePage;

	public override string EncodingName => inner.EncodingName;

	public override string WebName => inner.WebName;

	public override Decoder GetDecoder()
	{
		return inner.GetDecoder();
	}

	public override Encoder GetEncoder()
	{
		return inner.GetEncoder();
	}

	/// <summary>
	/// Every call returns the same shared zero-length array.
	/// </summary>
	public override byte[] GetPreamble()
	{
		return emptyPreamble;
	}
}
public sealed class FormatSpec
{
	protected internal AttributeKey first;

	protected internal AttributeKey second;

	protected internal int level;

	/// <summary>
	/// The presets share the second key; Default uses aejm with level 3, Compact and Extended use
	/// aesj with levels 2 and 5.
	/// </summary>
	public static readonly FormatSpec Default = new FormatSpec(AttributeKey.aejm, AttributeKey.afej, 3);

	public static readonly FormatSpec Compact = new FormatSpec(AttributeKey.aesj, AttributeKey.afej, 2);

	public static readonly FormatSpec Extended = new FormatSpec(AttributeKey.aesj, AttributeKey.afej, 5);

	public FormatSpec(AttributeKey firstKey, AttributeKey secondKey, int level)
	{
		first = firstKey;
		second = secondKey;
		this.level = level;
	}

	public AttributeKey GetFirst()
	{
		return first;
	}

	public AttributeKey GetSecond()
	{
		return second;
	}

	public int GetLevel()
	{
		return level;
	}

	/// <summary>
	/// Only the second key and the level go into the set; the first key is left out, so Default
	/// yields aelr = afej and aesx = 3.
	/// </summary>
	public AttributeSet BuildSettings()
	{
		AttributeSet obj = new AttributeSet();
		obj.aagt(AttributeKey.aelr, second);
		obj.aagt(AttributeKey.aesx, new NumberValue(level));
		return obj;
	}
}
internal sealed partial class CloneNode : NodeBase2
{
	public override IIterator Clone()
	{
		// ofn is cast to NodeData, so the cast throws at run time if ofn holds any other type.
		return new CloneNode((NodeData)ofn);
	}
}
internal class EntryLog
{
	private readonly AccessLevel minimumLevel;

	private readonly List<Entry> entries = new List<Entry>();

	public EntryLog(AccessLevel level)
	{
		minimumLevel = level;
	}

	/// <summary>
	/// Hands out a copy of the pending entries and then empties the list, so each entry appears in
	/// at most one snapshot.
	/// </summary>
	public virtual Snapshot Flush()
	{
		Snapshot result = new Snapshot(new List<Entry>(entries));
		entries.Clear();
		return result;
	}

	/// <summary>
	/// Returns the live list, not a copy; changes made through it show up in the next Flush.
	/// </summary>
	protected internal virtual List<Entry> GetEntries()
	{
		return entries;
	}

	public Entry Log(AccessLevel level, DateTime when, PathBuilder2 path, string message, object[] arguments)
	{
		Entry entry = null;
		// Entries below the minimum are neither formatted nor stored and the method returns null,
		// yet OnEntryAdded still runs and receives that null.
		if (level.IsAtLeast(minimumLevel))
		{
			entry = new Entry(level, when, path.ToPath(), MessageFormatter.abzr(message, arguments));
			entries.Add(entry);
		}
		OnEntryAdded(entry);
		return entry;
	}

	protected internal virtual void OnEntryAdded(Entry entry)
	{
	}
}
internal sealed class ConfigRecord2 : RecordBase2
{
	private byte version;

	private CipherSuite mode;

	private RecordKind kind;

	public ConfigRecord2(ByteSource source)
		: base(source)
	{
		// The first byte is a length prefix that must be 3; it is checked before the body is read,
		// so a wrong length throws before the three bytes are read.
		byte[] array = new byte[source.ReadByte()];
		if (array.Length != 3)
		{
			throw new InvalidOperationException(StringTable.qdu(-1703237949));
		}
		source.ljm(array);
		version = array[0];
		mode = (CipherSuite)array[1];
		kind = (RecordKind)array[2];
		// Both constructors validate, so every instance holds mode 8, 9 or 10 and kind 7, 8 or 9.
		ValidateMode();
		ValidateKind();
	}

	public ConfigRecord2(ObjectIdentifier2 identifier, FieldElement2 field, CipherSuite mode, RecordKind kind)
		: base(identifier, field)
	{
		// Records built in code always get version 1, while parsed records keep whatever version
		// byte was read, without a check.
		version = 1;
		this.mode = mode;
		this.kind = kind;
		ValidateMode();
		ValidateKind();
	}

	public byte GetVersion()
	{
		return version;
	}

	public CipherSuite GetMode()
	{
		return mode;
	}

	public RecordKind GetKind()
	{
		return kind;
	}

	public override void WriteTo(ByteWriter2 writer)
	{
		base.WriteTo(writer);
		// After the base part comes the length 3, then version, mode and kind, which is the layout
		// the stream constructor reads back.
		writer.WriteByte(3);
		writer.WriteByte(version);
		writer.WriteByte((byte)mode);
		writer.WriteByte((byte)kind);
	}

	private void ValidateMode()
	{
		switch ((int)mode)
		{
		default:
			throw new InvalidOperationException(StringTable.qdu(-1703237894));
		case 8:
		case 9:
		case 10:
			break;
		}
	}

	private void ValidateKind()
	{
		switch ((int)kind)
		{
		default:
			throw new InvalidOperationException(StringTable.qdu(-1703237976));
		case 7:
		case 8:
		case 9:
			break;
		}
	}
}
/// <summary>
/// Each setter stores a value under one AttributeKey through fuj and returns that result cast to
/// ElementStyle for chaining; getters read the same keys back through lqq().
/// </summary>
internal sealed class ElementStyle : ElementBuilder
{
	public override AttributeKey GetKind6()
	{
		return AttributeKey.afgf;
	}

	public TextValue GetTransform()
	{
		return lqq().aagy(AttributeKey.aepl);
	}

	public ElementStyle SetTransform(TextValue value)
	{
		return (ElementStyle)fuj(AttributeKey.aepl, value);
	}

	public ElementStyle SetTransform(TextStyleBuilder builder)
	{
		return SetTransform(builder.BuildDescriptor());
	}

	public ElementStyle SetClip(TextValue value)
	{
		return (ElementStyle)fuj(AttributeKey.afdc, value);
	}

	public TextValue GetClip()
	{
		return lqq().aagy(AttributeKey.afdc);
	}

	public ElementStyle SetFont(AttributeNode font)
	{
		return (ElementStyle)fuj(AttributeKey.afha, font);
	}

	public AttributeNode GetFont()
	{
		return lqq().aagv(AttributeKey.afha);
	}

	public ElementStyle SetBrush(BooleanValue brush)
	{
		return (ElementStyle)fuj(AttributeKey.afgn, brush);
	}

	public BooleanValue GetBrush()
	{
		return lqq().aagz(AttributeKey.afgn);
	}

	public NodeList GetOffset()
	{
		return lqq().aags(AttributeKey.affr);
	}

	public ElementStyle SetOffset(NodeList offset)
	{
		return (ElementStyle)fuj(AttributeKey.affr, offset);
	}

	/// <summary>
	/// The color is stored as a node list under aewo and converted through ColorConverter.odz on
	/// each read.
	/// </summary>
	public ColorValue2 GetColor()
	{
		return ColorConverter.odz(lqq().aags(AttributeKey.aewo));
	}

	public ElementStyle SetColor(NodeList color)
	{
		return (ElementStyle)fuj(AttributeKey.aewo, color);
	}

	public ElementStyle SetOffset(float[] array)
	{
		return SetOffset(new NodeList(array));
	}

	public int GetWidth()
	{
		NumberValue width = lqq().aagw(AttributeKey.affp);
		// A missing width attribute reads as 0, so an explicit 0 and an unset width look the same
		// to callers.
		if (width == null)
		{
			return 0;
		}
		return width.idc();
	}

	public ElementStyle SetWidth(int value)
	{
		return (ElementStyle)fuj(AttributeKey.affp, new NumberValue(value));
	}
}
