/// <summary>
/// Describes one XMP schema node. GetDefinition reports PdfXmpSchema, and the node name and value
/// come from decoded strings. Title, description and keywords are each read and written as the
/// inner XML of a child node that GetPlainNode fetches under its own decoded key.
/// </summary>
internal sealed class XmpMetadataSchema : XmlNodeBase2
{
    public override NodeDefinition GetDefinition()
    {
        return NodeDefinition.PdfXmpSchema;
    }
    protected override string NodeValue()
    {
        return StringResolver.Decode(-75940100);
    }
    protected override string NodeName()
    {
        return StringResolver.Decode(-75652869);
    }
    public string Title()
    {
        return this.GetPlainNode(StringResolver.Decode(-75526485)).GetInnerXml();
    }
    /// <summary>
    /// Null is rejected before GetPlainNode is called, so a failed set leaves the node untouched;
    /// the Description and Keywords setters use the same check and the same message.
    /// </summary>
    public void Title(string value)
    {
        if ((value) == null)
        {
            throw new System.Exception(StringResolver.Decode(-75901179));
        }
        this.GetPlainNode(StringResolver.Decode(-75526485)).SetInnerXml(value);
    }
    public string Description()
    {
        return this.GetPlainNode(StringResolver.Decode(-75940205)).GetInnerXml();
    }
    public void Description(string value)
    {
        if ((value) == null)
        {
            throw new System.Exception(StringResolver.Decode(-75901179));
        }
        this.GetPlainNode(StringResolver.Decode(-75940205)).SetInnerXml(value);
    }
    public string Keywords()
    {
        return this.GetPlainNode(StringResolver.Decode(-75526470)).GetInnerXml();
    }
    public void Keywords(string value)
    {
        if ((value) == null)
        {
            throw new System.Exception(StringResolver.Decode(-75901179));
        }
        this.GetPlainNode(StringResolver.Decode(-75526470)).SetInnerXml(value);
    }
}
