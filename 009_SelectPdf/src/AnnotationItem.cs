/*
 * Holds a hidden flag together with border, selected, width and index values. Only the hidden flag
 * survives cloning and writing, so the other values stay local to one instance.
 */
using System;

internal sealed class AnnotationItem : PdfObject2
{
    private bool hidden;

    private Holder border;

    private bool selected;

    private int width;

    /// <summary>
    /// Starts at -1 until Index(int) sets it.
    /// </summary>
    private int index = -1;

    internal AnnotationItem()
    {
    }

    internal AnnotationItem(bool value)
    {
        hidden = value;
    }

    public bool IsHidden()
	{
        return hidden;
    }

    public void SetHidden(bool value)
	{
        hidden = value;
    }

    public Holder Border()
	{
        return border;
    }

    public void Border(Holder value)
	{
        border = value;
    }

    public bool Selected()
	{
        return selected;
    }

    public void Selected(bool value)
	{
        selected = value;
    }

    public int Width()
	{
        return width;
    }

    public void Width(int value)
	{
        width = value;
    }

    public int Index()
	{
        return index;
    }

    public void Index(int value)
	{
        index = value;
    }

    public PdfObject2 Parent()
	{
        // Always null; the item reports no parent.
        return null;
    }

    /// <summary>
    /// Maps the flag to one of two fixed labels.
    /// </summary>
    private string ToOnOff(bool value)
	{
        if (value)
		{
            return StringResolver.Decode(-75673253);
        }

        return StringResolver.Decode(-75673265);
    }

    public PdfObject2 Clone(DocumentWriter2 documentWriter)
	{
        // The clone carries only the hidden flag; border, selection, width and index fall back to
        // their defaults.
        return new AnnotationItem(hidden);
    }

    public void WriteTo(IValueAccessor accessor)
	{
        accessor.SetLabel(ToOnOff(hidden));
    }
}
