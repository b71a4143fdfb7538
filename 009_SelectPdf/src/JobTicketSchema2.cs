/// <summary>
/// Supplies the XmlResourceBase base class with this schema's kind, resource id and resource name,
/// and exposes one bag-typed field through CreateBagSettings.
/// </summary>
public sealed class JobTicketSchema2 : XmlResourceBase
{
    [System.Runtime.CompilerServices.SpecialName]
    public override SchemaKind CreateRoot() { return SchemaKind.BasicJobTicketSchema; }
    /// <summary>
    /// The cast throws InvalidCastException if GetField returns a field that is not an
    /// XmlValueField.
    /// </summary>
    public XmlValueField CreateBagSettings() { return (XmlValueField)this.GetField(StringResolver.Decode(-75956040), ArrayKind.Bag); }

    [System.Runtime.CompilerServices.SpecialName]
    protected override string GetResourceId() { return StringResolver.Decode(-75956086); }

    [System.Runtime.CompilerServices.SpecialName]
    protected override string GetResourceName() { return StringResolver.Decode(-75956052); }
}
