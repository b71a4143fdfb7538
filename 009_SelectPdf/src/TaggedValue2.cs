/*
 * Wraps a tagged element, keeping its tag number and inner content, and encodes it again through a
 * TaggedEncoder with the same tag and false as its first argument. Content under tag 0 is wrapped
 * through ValueList. Other tags go through ElementSet.GetInstanceOptional.
 */
using System;

internal sealed class TaggedValue2 : DerEncodableBase
{
	internal TaggedValue2(ResourceKey a)
	{
		this.kind = a.GetKind();
		if (this.kind == 0)
		{
			ValueList valueList = new ValueList();
			this.inner = valueList.Wrap(a, false);
			return;
		}
		this.inner = ElementSet.GetInstanceOptional(a, false);
	}

	internal TaggedValue2 ReadFrom(ResourceKey a, bool c)
	{
		// The flag c is not used. The key is always unwrapped with true and then cast.
		return this.CastFrom(ResourceKey.Unwrap(a, true));
	}

	internal TaggedValue2 CastFrom(object a)
	{
		// Null returns null, an existing instance is returned as is, and a ResourceKey is wrapped
		// in a new instance.
		if (a == null || a is TaggedValue2)
		{
			return (TaggedValue2)a;
		}
		if (a is ResourceKey)
		{
			return new TaggedValue2((ResourceKey)a);
		}
		throw new ArgumentException(StringResolver.Decode(-75586074));
	}

	internal int GetKind()
	{
		return this.kind;
	}

	internal DerEncodableBase GetInner()
	{
		return this.inner;
	}

	public override EncodedValue GetMetadata()
	{
		return new TaggedEncoder(false, this.kind, this.inner);
	}

	private DerEncodableBase inner;

	private int kind;
}
