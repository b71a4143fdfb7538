/// <summary>
/// Element whose bounds come from the subclass's GetBounds, exposed publicly through Bounds. Each
/// Render overload rejects a null argument with ArgumentNullException, then passes this element to
/// a new PageLayoutEngine2, calling Measure for an ElementLayout and Find for a LayoutEntry2.
/// </summary>
public abstract class BoundedElement3 : CanvasElement2
{
    protected abstract System.Drawing.RectangleF GetBounds();

    public System.Drawing.RectangleF Bounds()
    {
        return GetBounds();
    }

    protected override PlacedItem Render(ElementLayout layout)
    {
        if (layout == null)
        {
            throw new System.ArgumentNullException(StringResolver.Decode(-75625028));
        }
        return new PageLayoutEngine2(this).Measure(layout);
    }

    internal override PlacedItem Render(LayoutEntry2 entry)
    {
        if (entry == null)
        {
            throw new System.ArgumentNullException(StringResolver.Decode(-75625141));
        }
        return new PageLayoutEngine2(this).Find(entry);
    }
}
