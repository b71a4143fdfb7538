/*
 * Wraps an object identifier and an optional second element so they can be written out as a DER
 * sequence. Instances come from the constructors or from Wrap, which turns null, identifiers,
 * identifier strings or parsed sequences into a node. GetMetadata emits the identifier followed,
 * when a second element was supplied, by that element. The constructor that takes an
 * ObjectIdentifierValue and an EncodedValue only fills the sequence that GetBytes encodes.
 */
using System;

internal sealed class ValueNode : DerEncodableBase
{

	private EncodableSequence sequence;

	private ObjectIdentifier identifier;

	private DerEncodableBase secondary;

	private bool hasSecondary;

	/// <summary>
	/// Keeps the pair as a prepared two-item sequence; identifier and secondary stay unset in this
	/// form.
	/// </summary>
	internal ValueNode(ObjectIdentifierValue value, EncodedValue encoded)
	{
		sequence = new EncodableSequence();
		sequence.GetItemList().Add(value);
		sequence.GetItemList().Add(encoded);
	}

	internal ValueNode(ObjectIdentifier id)
	{
		identifier = id;
	}

	internal ValueNode(string id)
	{
		identifier = new ObjectIdentifier(id);
	}

	/// <summary>
	/// Sets hasSecondary even when value is null, so GetMetadata still writes a second element and
	/// substitutes BinaryChunk.Instance for it.
	/// </summary>
	internal ValueNode(ObjectIdentifier id, DerEncodableBase value)
	{
		identifier = id;
		secondary = value;
		hasSecondary = true;
	}

	internal ValueNode(EncodableSequence source)
	{
		// Accepts only one or two items: the identifier, then an optional second element. For
		// example, a three-item sequence throws here.
		if (source.GetCount() < 1 || source.GetCount() > 2)
		{
			throw new ArgumentException("The general name constructor requires a sequence of general names.");
		}
		identifier = ObjectIdentifier.FromObject(source[0]);
		hasSecondary = source.GetCount() == 2;
		if (hasSecondary)
		{
			secondary = source[1];
		}
	}

	/// <summary>
	/// Null comes back as null, and an existing node is returned unchanged. Any other object has to
	/// parse as a sequence.
	/// </summary>
	internal static ValueNode Wrap(object value)
	{
		if (value == null || value is ValueNode)
		{
			return (ValueNode)value;
		}
		if (value is ObjectIdentifier)
		{
			return new ValueNode((ObjectIdentifier)value);
		}
		if (value is string)
		{
			return new ValueNode((string)value);
		}
		return new ValueNode(EncodableSequence.ParseObject(value));
	}

	public ObjectIdentifier GetIdentifier()
	{
		return identifier;
	}

	public DerEncodableBase GetSecondary()
	{
		return secondary;
	}

	internal byte[] GetBytes()
	{
		return sequence.GetEncoded3();
	}

	public override EncodedValue GetMetadata()
	{
		ElementList4 list = new ElementList4(new DerEncodableBase[1] { identifier });
		if (hasSecondary)
		{
			if (secondary != null)
			{
				list.AddRange(new DerEncodableBase[1] { secondary });
			}
			else
			{
				list.AddRange(new DerEncodableBase[1] { BinaryChunk.Instance });
			}
		}
		return new ElementCollection2(list);
	}
}
