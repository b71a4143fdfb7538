using System;

/// <summary>
/// Appends a non-null item and returns its position, which is the new count minus one: appending to
/// three items returns 3.
/// </summary>
internal sealed class ObjectListAdapter : ObjectCollection2
{
    public int AddAndGetIndex(ElementTransform item)
    {
        if (item == null)
        {
            throw new ArgumentNullException("oItem");
        }

        this.GetItems().Add(item);
        int index = this.GetItems().Count - 1;
        return index;
    }
}
