/*
 * Wraps a parsed sequence of a header, a kind, a source bit string and an optional fourth options
 * element, and can turn the record back into an element collection. Convert returns null or an
 * existing record unchanged, wraps a sequence, and throws for anything else.
 */
using System;

internal sealed class ResourceRecord : DerEncodableBase
{
	private TaggedSequence header;

	private ValueNode kind;

	private BitString source;

	private EncodableSequence options;

	/// <summary>
	/// Elements 0 to 2 must be present; a fourth element, when there is one, is parsed as the
	/// options sequence.
	/// </summary>
	private ResourceRecord(EncodableSequence a)
	{
		TaggedSequence wrapper = new TaggedSequence();
		header = wrapper.Wrap(a[0]);
		kind = ValueNode.Wrap(a[1]);
		source = (BitString)a[2];
		if (a.GetCount() > 3)
		{
			options = EncodableSequence.ParseEncodable((ResourceKey)a[3], true);
		}
	}

	internal BitString GetSource()
	{
		return source;
	}

	internal ValueNode GetKind()
	{
		return kind;
	}

	internal EncodableSequence GetOptions()
	{
		return options;
	}

	public static ResourceRecord Convert(object a)
	{
		if (a == null || a is ResourceRecord)
		{
			return (ResourceRecord)a;
		}
		if (a is EncodableSequence sequence)
		{
			return new ResourceRecord(sequence);
		}
		throw new global::System.ArgumentException(StringResolver.Decode(-75586074));
	}

	public TaggedSequence GetHeader()
	{
		return header;
	}

	/// <summary>
	/// The result has three elements, or four when options exist, with the options wrapped in a
	/// tagged encoder with tag 0.
	/// </summary>
	public override EncodedValue GetMetadata()
	{
		ElementList4 items = new ElementList4(new DerEncodableBase[3]
		{
			header,
			kind,
			source
		});
		if (options != null)
		{
			items.AddRange(new DerEncodableBase[] { new TaggedEncoder(true, 0, options) });
		}
		return new ElementCollection2(items);
	}
}
