/// <summary>
/// Maps the XMP paged-text schema onto XmlNodeBase2. The overrides supply the definition, name and
/// value, and each accessor looks up a child node by a resolved name through base-class lookups.
/// Dimensions yields null when its cached node is not a TextField3. PageCount reads and writes one
/// child as an integer.
/// </summary>
internal sealed class PagedTextMetadata : XmlNodeBase2
{
	public override NodeDefinition GetDefinition()
	{
		return NodeDefinition.XmpPagedTextSchema;
	}

	protected override string NodeValue()
	{
		return StringResolver.Decode(-75940192);
	}

	protected override string NodeName()
	{
		return StringResolver.Decode(-75940264);
	}

	public TextField3 Dimensions()
	{
		return (object)GetCachedNode(StringResolver.Decode(-75940267), NodeKind.Dimensions) as TextField3;
	}

	public int PageCount()
	{
		return GetPlainNode(StringResolver.Decode(-75940229)).GetIntValue();
	}

	public void PageCount(int value)
	{
		XmlElementValue element = GetPlainNode(StringResolver.Decode(-75940229));
		int count = value;
		element.SetIntValue(count);
	}

	public XmlValueElement Bag()
	{
		return GetTypedNode(StringResolver.Decode(-75588329), CharacterSet.Bag);
	}

	public XmlValueElement Sequence()
	{
		return GetTypedNode(StringResolver.Decode(-75940236), CharacterSet.Seq);
	}

	public XmlValueElement BackupSequence()
	{
		return GetTypedNode(StringResolver.Decode(-75940347), CharacterSet.Seq);
	}
}
