/*
 * Wraps a decoded sequence of two or three elements (an algorithm identifier, an octet payload and
 * an optional BinaryValue) and encodes them again. FromObject accepts an existing instance or a
 * sequence and rejects anything else. GetMetadata writes the header and payload, then adds the
 * third element only when options differs from BigInteger.DefaultValue.
 */
using System;
using System.Collections.Generic;

internal sealed class SealedEnvelope : DerEncodableBase
{
	private SealedEnvelope(EncodableSequence a)
	{
		header = AlgorithmSignature.FromObject(a[0]);
		payload = ((OctetStringValue)a[1]).GetOctets();
		// The third element is optional. Without it, options falls back to
		// BigInteger.DefaultValue, which GetMetadata treats as absent.
		if (a.GetCount() == 3)
		{
			options = ((BinaryValue)a[2]).ToBuffer();
			return;
		}
		options = BigInteger.DefaultValue;
	}

	internal static SealedEnvelope FromObject(object a)
	{
		if (a is SealedEnvelope)
		{
			return (SealedEnvelope)a;
		}
		if (a is EncodableSequence)
		{
			return new SealedEnvelope((EncodableSequence)a);
		}
		throw new Exception(StringResolver.Decode(-75586439));
	}

	public override EncodedValue GetMetadata()
	{
		ElementList4 a = new ElementList4(new DerEncodableBase[]
		{
			this.header,
			new PayloadWriter(this.payload)
		});
		// Leaving out the default means a two-element input is encoded again as two elements.
		if (!this.options.Equals(BigInteger.DefaultValue))
		{
			a.AddRange(new DerEncodableBase[]
			{
				new BinaryValue(this.options)
			});
		}
		return new ElementCollection2(a);
	}

	internal AlgorithmSignature header;

	internal byte[] payload;

	internal BigInteger options;
}
