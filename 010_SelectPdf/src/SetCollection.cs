/// <summary>
/// Wraps a list whose first key must be ResetForm, Hide or SubmitForm, otherwise ArgumentException
/// is thrown. Form-field objects or another collection's list can be added, each addition marking
/// it dirty.
/// </summary>
internal sealed class SetCollection : NodeBase3<NodeList>
{
    public SetCollection(NodeList list) : base(list)
    {if(list.GetCount()<1){throw new System.ArgumentException(StringTable.Get(-1702929413));}AttributeKey first=list.GetKeyAt(0);if(!AttributeKey.ResetForm.Equals(first)&&
    !AttributeKey.Hide.Equals(first)&&!AttributeKey.SubmitForm.Equals(first))
    {throw new System.ArgumentException(StringTable.Get(-1702929413));}}
    
    public void AddItem(FormField field)
    {
    GetObject().Add(field.GetObject());
    GetObject().MarkDirty();
    }
    
    public void AddAll(SetCollection other)
    {
    GetObject().Add(other.GetObject());
    GetObject().MarkDirty();
    }
    
    protected internal override bool AllowsDuplicates()
    {
    
    return false;}
}
