/*
 * Pairs a placed item, passed to the base context, with the shape that owns it.
 */
using System.Diagnostics;

internal sealed class ItemPart : ConnectionContext
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private ShapeBase owner;

    internal ItemPart(PlacedItem a, ShapeBase c)
        : base(a)
    {
        owner = c;
    }

    public ShapeBase Owner()
    {
        return owner;
    }
}
