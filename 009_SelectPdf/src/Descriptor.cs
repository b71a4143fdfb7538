/// <summary>
/// Holds the drawing settings of one shape: an index, a source ShapeBase and a label, plus an
/// optional paint node, arrow cap pen, measured text and paragraph. Each value is read and replaced
/// through a get/set pair that does no checks. The constructor fills only index, source and label,
/// so the other four stay null until a setter runs. Scale is a plain public field that callers read
/// and write directly.
/// </summary>
internal sealed class Descriptor : object
{
    private int index;

    private ShapeBase source;

    private string label;

    private CloneableNode paint;

    private Pen2 arrowCap;

    private MeasuredText stroke;

    private Paragraph2 fill;

    internal float Scale;

    internal Descriptor(ShapeBase source, int index, string label)
    {
        this.source = source;
        this.index = index;
        this.label = label;
    }

    internal int GetIndex()
    {
        return this.index;
    }

    internal void SetIndex(int index)
    {
        this.index = index;
    }

    internal ShapeBase GetSource()
    {
        return this.source;
    }

    internal void SetSource(ShapeBase source)
    {
        this.source = source;
    }

    internal string GetLabel()
    {
        return this.label;
    }

    internal void SetLabel(string label)
    {
        this.label = label;
    }

    internal CloneableNode GetPaint()
    {
        return this.paint;
    }

    internal void SetPaint(CloneableNode paint)
    {
        this.paint = paint;
    }

    internal Pen2 GetArrowCap()
    {
        return this.arrowCap;
    }

    internal void SetArrowCap(Pen2 arrowCap)
    {
        this.arrowCap = arrowCap;
    }

    internal MeasuredText GetStroke()
    {
        return this.stroke;
    }

    internal void SetStroke(MeasuredText stroke)
    {
        this.stroke = stroke;
    }

    internal Paragraph2 GetFill()
    {
        return this.fill;
    }

    internal void SetFill(Paragraph2 fill)
    {
        this.fill = fill;
    }
}
