/*
 * Holds an ordered table of extensions, each keyed by an identifier and carrying an optional
 * boolean flag and an octet-string payload. Instances come from Create, which accepts an existing
 * table, a parsed sequence or a key that wraps one. Entries live in a hashtable for lookup, while
 * a separate key list keeps their order. GetMetadata walks that list to rebuild the encoded
 * sequence, so output order matches input order.
 */
using System;
using System.Collections;
using System.Collections.Generic;

internal sealed class ExpressionTable : DerEncodableBase
{
	/// <summary>
	/// Identifiers shared with callers for looking up known entries in a table.
	/// </summary>
	internal static readonly ObjectIdentifier Key01 = new ObjectIdentifier("Alt");

	internal static readonly ObjectIdentifier Key02 = new ObjectIdentifier("Prev");

	internal static readonly ObjectIdentifier Key03 = new ObjectIdentifier("Next");

	internal static readonly ObjectIdentifier Key04 = new ObjectIdentifier("Parent");

	internal static readonly ObjectIdentifier Key05 = new ObjectIdentifier("Kids");

	internal static readonly ObjectIdentifier Key06 = new ObjectIdentifier("First");

	internal static readonly ObjectIdentifier Key07 = new ObjectIdentifier("FirstChar");

	internal static readonly ObjectIdentifier Key08 = new ObjectIdentifier("Last");

	internal static readonly ObjectIdentifier Key09 = new ObjectIdentifier("LastChar");

	internal static readonly ObjectIdentifier Key10 = new ObjectIdentifier("Rect");

	internal static readonly ObjectIdentifier Key11 = new ObjectIdentifier("P");

	internal static readonly ObjectIdentifier Key12 = new ObjectIdentifier("T");

	internal static readonly ObjectIdentifier Key13 = new ObjectIdentifier("V");

	internal static readonly ObjectIdentifier Key14 = new ObjectIdentifier("Border");

	internal static readonly ObjectIdentifier Key15 = new ObjectIdentifier("MK");

	internal static readonly ObjectIdentifier Key16 = new ObjectIdentifier("H");

	internal static readonly ObjectIdentifier Key17 = new ObjectIdentifier("AA");

	internal static readonly ObjectIdentifier Key18 = new ObjectIdentifier("I");

	internal static readonly ObjectIdentifier Key19 = new ObjectIdentifier("IF");

	internal static readonly ObjectIdentifier Key20 = new ObjectIdentifier("TV");

	internal static readonly ObjectIdentifier Key21 = new ObjectIdentifier("Annot");

	internal static readonly ObjectIdentifier Key22 = new ObjectIdentifier("BS");

	internal static readonly ObjectIdentifier Key23 = new ObjectIdentifier("Popup");

	internal static readonly ObjectIdentifier Key24 = new ObjectIdentifier("Page");

	internal static readonly ObjectIdentifier Key25 = new ObjectIdentifier("TM");

	internal static readonly ObjectIdentifier Key26 = new ObjectIdentifier("Parents");

	internal static readonly ObjectIdentifier Key27 = new ObjectIdentifier("Sorts");

	internal static readonly ObjectIdentifier Key28 = new ObjectIdentifier("Labels");

	internal static readonly ObjectIdentifier Key29 = new ObjectIdentifier("Names");

	internal static readonly ObjectIdentifier Key30 = new ObjectIdentifier("Descendants");

	internal static readonly ObjectIdentifier Key31 = new ObjectIdentifier("Scripts");

	/// <summary>
	/// Keeps insertion order, which the hashtable does not.
	/// </summary>
	private readonly IList keys;

	private readonly IDictionary entries = new Hashtable();

	/// <summary>
	/// Each item must be a sequence of 2 or 3 elements: identifier, an optional boolean, then the
	/// payload. A 2-element item is unflagged; with 3 elements the middle boolean sets the flag.
	/// </summary>
	private ExpressionTable(EncodableSequence a)
	{
		keys = new ArrayList();
		EncodableSequence sequence;
		foreach (object item in a)
		{
			sequence = EncodableSequence.ParseObject(((DerEncodableBase)item).GetMetadata());
			if (sequence.GetCount() < 2 || sequence.GetCount() > 3)
			{
				// Counts outside 2 to 3 throw with the count in the message; for example, a
				// 4-element item reports 4.
				throw new ArgumentException("PdfObjectArray does not contain a name-object pair: " + sequence.GetCount());
			}
			ObjectIdentifier identifier = ObjectIdentifier.FromObject(sequence[0].GetMetadata());
			bool flag = sequence.GetCount() == 3 && PdfBoolean.GetInstance(sequence[1].GetMetadata()).IsTrue();
			OctetStringValue value = OctetStringValue.GetInstance(sequence[sequence.GetCount() - 1].GetMetadata());
			// Hashtable.Add throws on a repeated identifier, so a duplicate key in the input fails
			// construction.
			entries.Add(identifier, new LookupKey(flag, value));
			keys.Add(identifier);
		}
	}

	/// <summary>
	/// When no order is given, the order comes from enumerating the dictionary's keys, which a
	/// Hashtable does not define. Every key in the list must be an ObjectIdentifier, and a repeated
	/// key makes Add throw.
	/// </summary>
	internal ExpressionTable(IList a, IDictionary c)
	{
		if (a == null)
		{
			List<object> list = new List<object>();
			foreach (object key in c.Keys)
			{
				list.Add(key);
			}
			keys = list;
		}
		else
		{
			keys = a;
		}
		foreach (ObjectIdentifier item in keys)
		{
			entries.Add(item, (LookupKey)c[item]);
		}
	}

	internal static ExpressionTable Create(ResourceKey a, bool c)
	{
		EncodableSequence a2 = EncodableSequence.ParseEncodable(a, c);
		return Create((object)a2);
	}

	/// <summary>
	/// Null passes through as null, and an existing table is returned unchanged. A key is unwrapped
	/// to its source and tried again, and any other type throws.
	/// </summary>
	internal static ExpressionTable Create(object a)
	{
		if (a == null || a is ExpressionTable)
		{
			return (ExpressionTable)a;
		}
		if (a is EncodableSequence)
		{
			return new ExpressionTable(a as EncodableSequence);
		}
		if (a is ResourceKey)
		{
			return Create((object)((ResourceKey)a).GetSourceKey());
		}
		throw new ArgumentException("Unexpected value type: " + a.GetType().Name, "obj");
	}

	internal IEnumerable Items()
	{
		return new EnumerableWrapper(keys);
	}

	/// <summary>
	/// The Hashtable indexer gives null for an identifier not in the table, so callers get null
	/// rather than an exception.
	/// </summary>
	internal LookupKey Find(ObjectIdentifier a)
	{
		return (LookupKey)entries[a];
	}

	public override EncodedValue GetMetadata()
	{
		ElementList4 elementList = new ElementList4(new DerEncodableBase[0]);
		ElementList4 elementList2;
		foreach (ObjectIdentifier identifier in keys)
		{
			LookupKey entry = (LookupKey)entries[identifier];
			elementList2 = new ElementList4(new DerEncodableBase[1] { identifier });
			// The boolean is written only when the flag is set, so an unflagged entry becomes a
			// 2-element sequence. That matches what the parsing constructor reads back.
			if (entry.IsFlagged())
			{
				elementList2.AddRange(new DerEncodableBase[1] { PdfBoolean.True });
			}
			elementList2.AddRange(new DerEncodableBase[1] { entry.GetPayload() });
			elementList.AddRange(new DerEncodableBase[1] { new ElementCollection2(elementList2) });
		}
		return new ElementCollection2(elementList);
	}
}
