/// <summary>
/// Holds measured layout data (text, size, scale and an item array) in fields exposed through
/// getters. A null or zero-length item array both count as empty, so GetItemCount returns 0 for
/// either instead of failing on null.
/// </summary>
internal sealed class TextLayout3
{
    internal ElementDescriptor[] items;

    internal string Text;

    internal System.Drawing.SizeF Size;

    internal float Scale;

    public string GetText()
    {
        return Text;
    }

    public System.Drawing.SizeF GetSize()
    {
        return Size;
    }

    public ElementDescriptor[] GetItems()
    {
        return items;
    }

    public float GetScale()
    {
        return Scale;
    }

    internal bool IsEmpty()
    {
        if (items != null)
        {
            return items.Length == 0;
        }
        return true;
    }

    internal int GetItemCount()
    {
        if (IsEmpty())
        {
            return 0;
        }
        return items.Length;
    }
}
