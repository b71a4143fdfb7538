/*
 * Holds layout settings for a positioned box (projection, display mode, position kind, and width,
 * height, depth and spacing) together with a property bag that starts with a CSSText entry of
 * default CSS. A changing handler registered on that bag calls AddLayoutProperties, which turns
 * the current field values into display, z-index, perspective, stage-left, stage-top and position
 * entries in the same bag. Provide exposes the bag to callers through ISource.
 */
#nullable enable

internal sealed class DimensionStyle : ISource
{
    private PropertyBag3 children = new PropertyBag3();

    private ProjectionKind projection;

    private DisplayKind mode;

    private PositionKind alignment;

    private float width;

    private float height;

    private float depth;

    private float spacing;

    public DimensionStyle()
    {
        InitializeChildren();
    }

    public DimensionStyle(ProjectionKind value)
        : this()
    {
        projection = value;
    }

    public ProjectionKind Projection()
    {
        return projection;
    }

    public void Projection(ProjectionKind value)
    {
        projection = value;
    }

    public DisplayKind Mode()
    {
        return mode;
    }

    public void Mode(DisplayKind value)
    {
        mode = value;
    }

    public PositionKind Alignment()
    {
        return alignment;
    }

    public void Alignment(PositionKind value)
    {
        alignment = value;
    }

    public float Width()
    {
        return width;
    }

    public void Width(float value)
    {
        width = value;
    }

    public float Height()
    {
        return height;
    }

    public void Height(float value)
    {
        height = value;
    }

    public float Depth()
    {
        return depth;
    }

    public void Depth(float value)
    {
        depth = value;
    }

    public float Spacing()
    {
        return spacing;
    }

    public void Spacing(float value)
    {
        spacing = value;
    }

    internal PropertyBag3 Children()
    {
        return children;
    }

    protected void InitializeChildren()
    {
        // The handler is registered before the CSSText entry is written.
        children.AddChangingHandler(OnChildrenChanging);
        children.SetEntry("CSSText", new PdfName("position: static; border-style: none; border-width: medium; outline-style: none; outline-width: medium; font-weight: normal; font-size: 1em; margin: 0px; padding: 0px; vertical-align: baseline; list-style-position: outside; list-style-image: none; clear: none; float: none; min-width: 0; max-width: none; min-height: 0; box-sizing: border-box;"));
    }

    private void OnChildrenChanging(object sender, ContextEventArgs2 args)
    {
        AddLayoutProperties();
    }

    protected void AddLayoutProperties()
    {
        // Only the default display mode maps to inline; every other mode value maps to block.
        if (Mode() == default(DisplayKind))
        {
            Children().SetEntry("display", new PdfName("inline"));
        }
        else
        {
            Children().SetEntry("display", new PdfName("block"));
        }

        // Width is written as z-index only in the default display mode and only when it is not
        // negative. For example, a width of 0 gives z-index 0, while -1 writes nothing.
        if (Mode() == default(DisplayKind) && width >= 0f)
        {
            Children().SetEntry("z-index", new NumericValue(width));
        }

        // Depth becomes perspective either under Perspective projection, or under the default
        // projection combined with the default display mode. In both cases a negative depth is
        // skipped.
        if (projection == ProjectionKind.Perspective && depth >= 0f)
        {
            Children().SetEntry("perspective", new NumericValue(depth));
        }
        else if (projection == default(ProjectionKind) && mode == default(DisplayKind) && depth >= 0f)
        {
            Children().SetEntry("perspective", new NumericValue(depth));
        }

        // Height is written as stage-left under Perspective projection whatever its sign.
        if (projection == ProjectionKind.Perspective)
        {
            Children().SetEntry("stage-left", new NumericValue(height));
        }

        // Spacing is written as stage-top only when it is positive and the projection is
        // Perspective or the default.
        if (spacing > 0f)
        {
            if (projection == ProjectionKind.Perspective)
            {
                Children().SetEntry("stage-top", new NumericValue(spacing));
            }

            if (projection == default(ProjectionKind))
            {
                Children().SetEntry("stage-top", new NumericValue(spacing));
            }
        }

        // Absolute and Max both map to absolute, Height maps to relative, Min maps to fixed and
        // the default maps to static. Any other value writes no position entry.
        switch (alignment)
        {
            case PositionKind.Absolute:
                Children().SetEntry("position", new PdfName("absolute"));
                break;
            case PositionKind.Height:
                Children().SetEntry("position", new PdfName("relative"));
                break;
            case PositionKind.Max:
                Children().SetEntry("position", new PdfName("absolute"));
                break;
            case PositionKind.Min:
                Children().SetEntry("position", new PdfName("fixed"));
                break;
            case default(PositionKind):
                Children().SetEntry("position", new PdfName("static"));
                break;
        }
    }

    PdfObject2 ISource.Provide()
    {
        return children;
    }
}
