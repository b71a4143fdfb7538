/*
 * Reads and writes a set with two optional tagged parts. When reading, each entry of a sequence is
 * sorted by tag: tag 0 becomes the tree and tag 2 the value list, and other tags are ignored. When
 * writing, each part that is present is emitted with its tag, tree first.
 */
using System;

internal sealed class ContentSet : DerEncodableBase
{
	private TaggedValue2 tree;
	private ValueList values;

	private ContentSet(EncodableSequence sequence)
		: base()
	{
		for (int i = 0; i != sequence.GetCount(); i++) {
			ResourceKey key = ResourceKey.From(sequence[i]);
			switch (key.GetKind()) {
			case 0:
				this.tree = new TaggedValue2().ReadFrom(key, true);
				break;
			case 2:
				this.values = new ValueList().Wrap(key, false);
				break;
			}
		}
	}
	
	/// <summary>
	/// Existing instances and null pass through. A sequence is parsed, and anything else is
	/// rejected.
	/// </summary>
	public static ContentSet GetInstance(object obj)
	{
		if (obj == null || obj is ContentSet) {
			return (ContentSet)obj;
		}
		EncodableSequence sequence = obj as EncodableSequence;
		if (sequence != null) {
			return new ContentSet(sequence);
		}
		throw new ArgumentException(StringResolver.Decode(-75924557));
	}
	
	internal TaggedValue2 Tree()
	{
		return tree;
	}
	
	public override EncodedValue GetMetadata()
	{
		ElementList4 list = new ElementList4(Array.Empty<DerEncodableBase>());
		if (this.tree != null) {
			list.AddRange(new DerEncodableBase[]
			{
				new TaggedEncoder(0, this.tree)
			});
		}
		// The value list is written with the false flag, matching the false used when it was read.
		if (this.values != null) {
			list.AddRange(new DerEncodableBase[]
			{
				new TaggedEncoder(false, 2, this.values)
			});
		}
		return new ElementCollection2(list);
	}
}
