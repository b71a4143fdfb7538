/// <summary>
/// Wraps a two- or three-item sequence, taking its first item as the key and its second as the
/// value; any other size leaves every field null.
/// </summary>
internal sealed class TaggedPair2 : DerEncodableBase
{
	internal EncodableSequence Sequence;

	internal BinaryValue Key;

	internal SourceItem ValueItem;

	internal ExpressionTable ExtraItem;

	internal TaggedPair2(EncodableSequence sequence)
	{
		if (sequence.GetCount() >= 2 && sequence.GetCount() <= 3)
		{
			Sequence = sequence;
			Key = BinaryValue.FromObject(sequence[0]);
			ValueItem = SourceItem.FromObject(sequence[1]);
		}
	}

	internal BinaryValue GetKey()
	{
		return Key;
	}

	public override EncodedValue GetMetadata()
	{
		return Sequence;
	}
}
