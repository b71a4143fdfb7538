/// <summary>
/// Append-only LayoutInfo2 list whose ToArray copies the items, in insertion order, into a new
/// array on each call.
/// </summary>
internal sealed class ItemCollection5
{
    private System.Collections.ArrayList items = new System.Collections.ArrayList();
    public ItemCollection5()
    {
    }
    public void AddItem(LayoutInfo2 item)
    {
        items.Add(item);
    }
    public LayoutInfo2[] ToArray()
    {
        LayoutInfo2[] result = new LayoutInfo2[items.Count];
        items.CopyTo((System.Array)result);
        return result;
    }
}
