/*
 * A text value that is encoded as UTF-8 bytes under tag 12 and compares equal by ordinal string
 * content. Read either casts the stored value, when c is true or the value is already a
 * TextValue2, or decodes an octet string's bytes as UTF-8.
 */
using System;
using System.Text;

internal sealed class TextValue2 : NamedItem2
{
	internal TextValue2(string text)
	{
		if (text == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75932390));
		}
		this.value = text;
	}

	internal static TextValue2 FromObject(object a)
	{
		// Null passes through as null. Any type other than TextValue2 throws.
		if (a == null || a is TextValue2)
		{
			return (TextValue2)a;
		}
		throw new ArgumentException(StringResolver.Decode(-75586439));
	}

	internal static TextValue2 Read(ResourceKey a, bool c)
	{
		EncodedValue encodedValue = a.GetSourceKey();
		// When c is true, the stored value must already be a TextValue2 or null, or FromObject
		// throws.
		if (c || encodedValue is TextValue2)
		{
			return TextValue2.FromObject(encodedValue);
		}
		return new TextValue2(Encoding.UTF8.GetString(OctetStringValue.GetInstance(encodedValue).GetOctets()));
	}

	public override string GetDescription()
	{
		return this.value;
	}

	protected override bool IsEqualTo(EncodedValue a)
	{
		// Anything that is not a TextValue2 compares unequal.
		TextValue2 other = a as TextValue2;
		if (other == null)
		{
			return false;
		}
		return this.value.Equals(other.value);
	}

	internal override void WriteTo(TlvWriter a)
	{
		a.WriteBytes(12, Encoding.UTF8.GetBytes(this.value));
	}

	private string value;
}
