/*
 * Wraps a PointSymbol in a ShapeBase, optionally built over an ElementCollection passed to the
 * base constructor.
 */
using System;

internal sealed class ContentWrapper : ShapeBase
{
    private PointSymbol symbol;

    public ContentWrapper(PointSymbol value)
    {
        SetSink(value);
    }

    public ContentWrapper(ElementCollection elements, PointSymbol value)
        : base(elements)
    {
        SetSink(value);
    }

    public PointSymbol GetSink()
    {
        return symbol;
    }

    /// <summary>
    /// Both constructors go through this method, so symbol is never null after construction.
    /// </summary>
    public void SetSink(PointSymbol value)
    {
        if (value == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75566460));
        }

        symbol = value;
    }
}
