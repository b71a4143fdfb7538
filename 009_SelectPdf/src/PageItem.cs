/*
 * Holds display settings and several collections for one item: visibility and lock flags, owner
 * mode, fit view, bounds and a few numeric fields, exposed as paired getter and setter methods.
 * Setting bounds also records that bounds were given. The collections start empty but can be
 * replaced wholesale.
 */
using System.Collections;
using System.Collections.Generic;
using System.Drawing;

internal sealed class PageItem
{
    /// <summary>
    /// Set only by the Bounds setter, so it separates bounds that were assigned, even an empty
    /// rectangle, from bounds never set.
    /// </summary>
    private bool hasBounds;

    private RectangleF bounds;

    private PageMode owner;

    private FitMode view;

    private bool visible;

    private bool locked;

    internal float floatValue;

    internal int firstNumber;

    internal int secondNumber;

    internal double doubleValue;

    /// <summary>
    /// Each collection starts empty, not null. The setters store whatever is passed, including
    /// null, and the getters return the live instance rather than a copy.
    /// </summary>
    private ShapeList attributes = new ShapeList();

    private ValueCollection2 options = new ValueCollection2();

    private ShapeList metadata = new ShapeList();

    private ArrayList entries = new ArrayList();

    private List<HeadingNode> elements = new List<HeadingNode>();

    public bool Visible()
    {
        return this.visible;
    }

    public void Visible(bool value)
    {
        this.visible = value;
    }

    public bool Locked()
    {
        return this.locked;
    }

    public void Locked(bool value)
    {
        this.locked = value;
    }

    public PageMode Owner()
    {
        return this.owner;
    }

    public void Owner(PageMode value)
    {
        this.owner = value;
    }

    public FitMode View()
    {
        return this.view;
    }

    public void View(FitMode value)
    {
        this.view = value;
    }

    public RectangleF Bounds()
    {
        return this.bounds;
    }

    public void Bounds(RectangleF value)
    {
        this.bounds = value;
        this.hasBounds = true;
    }

    internal ValueCollection2 Options()
    {
        return this.options;
    }

    internal void Options(ValueCollection2 value)
    {
        this.options = value;
    }

    internal ArrayList Entries()
    {
        return this.entries;
    }

    internal void Entries(ArrayList value)
    {
        this.entries = value;
    }

    internal List<HeadingNode> Elements()
    {
        return this.elements;
    }

    internal void Elements(List<HeadingNode> value)
    {
        this.elements = value;
    }

    internal ShapeList Attributes()
    {
        return this.attributes;
    }

    internal void Attributes(ShapeList value)
    {
        this.attributes = value;
    }

    internal ShapeList Metadata()
    {
        return this.metadata;
    }

    internal void Metadata(ShapeList value)
    {
        this.metadata = value;
    }

    internal bool HasBounds()
    {
        return this.hasBounds;
    }
}
