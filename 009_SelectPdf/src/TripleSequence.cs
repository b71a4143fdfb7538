/*
 * Holds a three-element encoded sequence as an envelope, a mode value and a bit-string salt,
 * exposes the envelope's parts through accessors, and encodes all three back in the same order.
 * FromData returns an existing instance unchanged, parses any other non-null object, and maps null
 * to null.
 */
using System;

internal sealed class TripleSequence : DerEncodableBase
{
	private readonly EnvelopeInfo envelope;

	private readonly ValueNode mode;

	private readonly BitString salt;

	private TripleSequence(EncodableSequence sequence)
	{
		// Any count other than three is rejected before the elements are read, so indexes 0 to 2
		// below always exist.
		if (sequence.GetCount() != 3)
		{
			throw new ArgumentException(StringResolver.Decode(-75587186));
		}
		this.envelope = EnvelopeInfo.FromObject(sequence[0]);
		this.mode = ValueNode.Wrap(sequence[1]);
		this.salt = BitString.FromObject(sequence[2]);
	}

	internal ValueNode Mode()
	{
		return this.mode;
	}

	internal BitString Salt()
	{
		return this.salt;
	}

	internal SourceItem Primary()
	{
		return this.envelope.KeyInfo();
	}

	internal SourceItem Secondary()
	{
		return this.envelope.OptionalInfo();
	}

	internal DistinguishedName Digest()
	{
		return this.envelope.Parameters();
	}

	internal EnvelopeInfo Key()
	{
		return this.envelope;
	}

	internal static TripleSequence FromData(object data)
	{
		if (data is TripleSequence)
		{
			return (TripleSequence)data;
		}
		if (data != null)
		{
			return new TripleSequence(EncodableSequence.ParseObject(data));
		}
		return null;
	}

	internal bool Matches(Record record)
	{
		// Compares the record's number with the number of each certificate's key; entries without
		// a key are skipped, and a null array or no match gives false.
		TaggedPair2[] array = this.envelope.GetCertificates();
		if (array != null)
		{
			BigInteger number = record.Format();
			for (int num = 0; num != array.Length; num++)
			{
				if (array[num].GetKey() != null && array[num].GetKey().GetNumber().Equals(number))
				{
					return true;
				}
			}
		}
		return false;
	}

	public override EncodedValue GetMetadata()
	{
		DerEncodableBase[] array = new DerEncodableBase[3];
		array[0] = this.envelope;
		array[1] = this.mode;
		array[2] = this.salt;
		return new ElementCollection2(array);
	}
}
