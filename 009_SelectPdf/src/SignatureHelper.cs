/*
 * Holds several helpers. TypedValue pairs an identifier with an octet string taken from a
 * two-element sequence, and ValueList turns each element of a sequence into a TaggedObject.
 * PathBuilder2 moves the interpreter's current point by integer offsets, adds line and curve
 * segments to the current element set, or starts a new one in the path. ConnectionSettings holds a
 * proxy's host, port, credentials and type.
 */
using System;
using System.IO;

internal sealed class TypedValue : DerEncodableBase
{
	private ValueNode identifier;

	private OctetStringValue payload;

	/// <summary>
	/// Throws unless the sequence has exactly two elements, the identifier first and then the octet
	/// string.
	/// </summary>
	private TypedValue(EncodableSequence seq)
	{
		if (seq.GetCount() != 2)
		{
			throw new ArgumentException("Bad sequence size");
		}
		this.identifier = ValueNode.Wrap(seq[0]);
		this.payload = OctetStringValue.GetInstance(seq[1]);
	}

	internal ValueNode Identifier()
	{
		return this.identifier;
	}

	internal byte[] Payload()
	{
		return this.payload.GetOctets();
	}

	/// <summary>
	/// A null argument matches neither type check and so throws the same ArgumentException as an
	/// unknown type.
	/// </summary>
	internal static TypedValue FromObject(object obj)
	{
		if (obj is TypedValue)
		{
			return (TypedValue)obj;
		}
		if (obj is EncodableSequence)
		{
			return new TypedValue((EncodableSequence)obj);
		}
		throw new ArgumentException("Unknown object in factory");
	}

	/// <summary>
	/// Rebuilds the two-element sequence in the order it was parsed: identifier, then payload.
	/// </summary>
	public override EncodedValue GetMetadata()
	{
		DerEncodableBase[] array = new DerEncodableBase[2];
		array[0] = this.identifier;
		array[1] = this.payload;
		return new ElementCollection2(array);
	}
}

internal abstract class PathBuilder2
{
	public abstract void Draw(ContentInterpreter block);

	/// <summary>
	/// Moves the block's current point by the offsets and returns the new position, so repeated
	/// calls add up. For example, a current point of (10,5) with offsets (3,-2) becomes (13,3).
	/// </summary>
	internal static PointD OffsetPoint(ContentInterpreter block, int xOff, int yOff)
	{
		PointD point = block.CurrentPoint();
		double x = point.GetX() + xOff;
		point = block.CurrentPoint();
		block.CurrentPoint(new PointD(x, point.GetY() + yOff));
		point = block.CurrentPoint();
		double newX = point.GetX();
		point = block.CurrentPoint();
		return new PointD(newX, point.GetY());
	}

	internal static void AddHorizontal(ContentInterpreter block, int offset)
	{
		PathBuilder2.AddLine(block, offset, 0);
	}

	internal static void AddVertical(ContentInterpreter block, int yOffset)
	{
		PathBuilder2.AddLine(block, 0, yOffset);
	}

	/// <summary>
	/// The segment goes into the items of block.Matrix(), so an element set must already have been
	/// started, for example by AddArc.
	/// </summary>
	internal static void AddLine(ContentInterpreter block, int xOffset, int yOffset)
	{
		SlotHolder slot = new SlotHolder();
		slot.SetSlot(PathBuilder2.OffsetPoint(block, xOffset, yOffset));
		block.Matrix().GetItems().Add(slot);
	}

	/// <summary>
	/// The three control points are offset one after another, each from the one before. For
	/// example, from (0,0) the offsets (1,0), (1,1) and (0,1) give (1,0), (2,1) and (2,2).
	/// </summary>
	internal static void AddCurve(ContentInterpreter block, int p2X, int p2Y, int p3X, int p3Y, int p4X, int p4Y)
	{
		PointTriple triple = new PointTriple();
		triple.SetStartPoint(PathBuilder2.OffsetPoint(block, p2X, p2Y));
		triple.SetMidPoint(PathBuilder2.OffsetPoint(block, p3X, p3Y));
		triple.SetEndPoint(PathBuilder2.OffsetPoint(block, p4X, p4Y));
		block.Matrix().GetItems().Add(triple);
	}

	/// <summary>
	/// Replaces the block's current element set with a new locked, visible one whose settings are
	/// the moved point, and adds it to the path. Later lines and curves are added to this set.
	/// </summary>
	internal static void AddArc(ContentInterpreter block, int x, int y)
	{
		block.Matrix(new ElementSet2());
		block.Matrix().SetIsLocked(true);
		block.Matrix().SetIsVisible(true);
		block.Matrix().SetSettings(PathBuilder2.OffsetPoint(block, x, y));
		block.Path().Add(block.Matrix());
	}

	/// <summary>
	/// Sets Mark only when it is still null, so the first call wins. Mark is set to the pending rjp
	/// value when the pending rjh equals indentation + 1, and to 0 otherwise.
	/// </summary>
	internal static void SetOptionalIndex(ContentInterpreter block, int indentation)
	{
		if (block.Mark() == null)
		{
			if (block.Pending().rjh() == indentation + 1)
			{
				block.Mark(new int?(block.Pending().rjp()));
			}
			else
			{
				block.Mark(new int?(0));
			}
		}
	}
}

internal sealed class ValueList : DerEncodableBase
{
	private TaggedObject[] items;

	private ValueList(EncodableSequence seq)
	{
		this.items = new TaggedObject[seq.GetCount()];
		int num = 0;
		while (num != seq.GetCount())
		{
			TaggedObject tagged = new TaggedObject();
			this.items[num] = tagged.ParseTagged(seq[num]);
			num++;
		}
	}

	/// <summary>
	/// Returns a shallow copy, so callers can reorder or replace entries without changing this
	/// list.
	/// </summary>
	internal TaggedObject[] Items()
	{
		return (TaggedObject[])this.items.Clone();
	}

	/// <summary>
	/// Null is returned as null, and any type other than ValueList or a sequence throws.
	/// </summary>
	public ValueList Coerce(object obj)
	{
		if (obj == null || obj is ValueList)
		{
			return (ValueList)obj;
		}
		if (obj is EncodableSequence)
		{
			return new ValueList((EncodableSequence)obj);
		}
		throw new ArgumentException("Unknown object in factory");
	}

	public ValueList Wrap(ResourceKey obj, bool constructed)
	{
		return this.Coerce(EncodableSequence.ParseEncodable(obj, constructed));
	}

	public override EncodedValue GetMetadata()
	{
		DerEncodableBase[] array = this.items;
		return new ElementCollection2(array);
	}
}

internal sealed class ConnectionSettings
{
	private string host = string.Empty;

	private int port = 80;

	private string userName = string.Empty;

	private string password = string.Empty;

	private ProxyType mode = ProxyType.Http;

	public ConnectionSettings()
	{
	}

	/// <summary>
	/// The mode is set to None before parsing, so a method string that Enum.Parse rejects,
	/// including null, leaves None instead of the default Http. Enum.Parse is case-sensitive here
	/// and also accepts numeric strings.
	/// </summary>
	public ConnectionSettings(string url, int port, string username, string password, string method)
	{
		this.host = url;
		this.port = port;
		this.userName = username;
		this.password = password;
		this.mode = ProxyType.None;
		try
		{
			this.mode = (ProxyType)Enum.Parse(typeof(ProxyType), method);
		}
		catch
		{
		}
	}

	public string Host()
	{
		return this.host;
	}

	public void Host(string value)
	{
		this.host = value;
	}

	public int Port()
	{
		return this.port;
	}

	public void Port(int value)
	{
		this.port = value;
	}

	public string UserName()
	{
		return this.userName;
	}

	public void UserName(string value)
	{
		this.userName = value;
	}

	public string Password()
	{
		return this.password;
	}

	public void Password(string value)
	{
		this.password = value;
	}

	public ProxyType Mode()
	{
		return this.mode;
	}

	public void Mode(ProxyType value)
	{
		this.mode = value;
	}
}
