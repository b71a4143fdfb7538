/*
 * Base for shapes that show several lines of text, holding the lines or measured content together
 * with font, pen, paragraph format, a margin (10 by default) and padding (5 by default). Drawing,
 * painting and measuring all go through a new PageLayoutEngine built on this shape, which reads
 * these settings back. Two callback lists, painting and activated, are kept as multicast delegates
 * that callers add to and remove from, and OnPainting and OnActivated raise them with this shape
 * as the sender.
 */
using System;
using System.Drawing;
using System.Threading;

#nullable disable

internal abstract class ShapeBase : CanvasElement2
{
    ElementCollection lines;
    MeasuredText content;
    Pen2 pen;
    CloneableNode font;
    Paragraph2 format;
    ChangeHandler painting;
    PayloadHandler activated;

    protected static readonly char[] LineSeparators = new char[] { '\n' };
    float margin = 10f, padding = 5f;

    internal ShapeBase() { }

    internal ShapeBase(ElementCollection lines)
    {
        // Null lines are rejected here, unlike the parameterless path, where GetLines creates an
        // empty collection on first use.
        if (lines == null) throw new ArgumentException(StringResolver.Decode(-75565853), StringResolver.Decode(-75565948));
        this.lines = lines;
    }

    internal ShapeBase(MeasuredText content)
    {
        // SetContent throws ArgumentNullException for null, so this constructor never leaves
        // content null.
        this.SetContent(content);
    }

    /// <summary>
    /// Splits only on '\n', so "a\r\nb" yields "a\r" and "b", and a trailing newline gives a final
    /// empty line.
    /// </summary>
    protected static ElementCollection ParseLines(string text)
    {
        if (text == null) throw new ArgumentNullException(StringResolver.Decode(-75565933));
        else return new ElementCollection(text.Split(LineSeparators));
    }

    public ElementCollection GetLines()
    {
        // Created lazily, so callers always get a collection and additions through it are kept.
        if (lines == null) lines = new ElementCollection();
        return lines;
    }

    public float GetMargin()
    {
        return margin;
    }

    public void SetMargin(float value)
    {
        margin = value;
    }

    public float GetPadding()
    {
        return padding;
    }

    public void SetPadding(float value)
    {
        padding = value;
    }

    public MeasuredText GetContent()
    {
        return content;
    }

    public void SetContent(MeasuredText value)
    {
        if (value == null) throw new ArgumentNullException(StringResolver.Decode(-75599821));
        else content = value;
    }

    public CloneableNode GetFont()
    {
        return font;
    }

    public void SetFont(CloneableNode value)
    {
        font = value;
    }

    public Pen2 GetPen()
    {
        return pen;
    }

    public void SetPen(Pen2 value)
    {
        pen = value;
    }

    public Paragraph2 GetFormat()
    {
        return format;
    }

    public void SetFormat(Paragraph2 value)
    {
        format = value;
    }

    internal bool HasPaintingHandlers() { return painting != null; }

    internal bool HasActivatedHandlers() { return activated != null; }

    /// <summary>
    /// Lock-free add: the combined list is published only if no other thread replaced the field
    /// meanwhile; otherwise the loop retries with the newer list.
    /// </summary>
    public void AddPainting(ChangeHandler handler)
    {
        ChangeHandler current = painting;
        ChangeHandler previous;
        do
        {
            previous = current;
            ChangeHandler combined = (ChangeHandler)Delegate.Combine(previous, handler);
            current = Interlocked.CompareExchange(ref painting, combined, previous);
        }
        while (!ReferenceEquals(current, previous));
    }

    public void RemovePainting(ChangeHandler handler)
    {
        ChangeHandler current = painting;
        ChangeHandler previous;
        do
        {
            previous = current;
            // Delegate.Remove returns the list unchanged when the handler is absent, and null when
            // it was the last one, which makes HasPaintingHandlers false.
            ChangeHandler remaining = (ChangeHandler)Delegate.Remove(previous, handler);
            current = Interlocked.CompareExchange(ref painting, remaining, previous);
        }
        while (!ReferenceEquals(current, previous));
    }

    public void AddActivated(PayloadHandler handler)
    {
        PayloadHandler current = activated;
        PayloadHandler previous;
        do
        {
            previous = current;
            PayloadHandler combined = (PayloadHandler)Delegate.Combine(previous, handler);
            current = Interlocked.CompareExchange(ref activated, combined, previous);
        }
        while (!ReferenceEquals(current, previous));
    }

    public void RemoveActivated(PayloadHandler handler)
    {
        PayloadHandler current = activated;
        PayloadHandler previous;
        do
        {
            previous = current;
            PayloadHandler remaining = (PayloadHandler)Delegate.Remove(previous, handler);
            current = Interlocked.CompareExchange(ref activated, remaining, previous);
        }
        while (!ReferenceEquals(current, previous));
    }

    /// <summary>
    /// Each draw builds a new engine, so no layout state is kept between calls.
    /// </summary>
    public override void DrawAt(PageCanvas canvas, float x, float y)
    {
        new PageLayoutEngine(this).LayoutAt(canvas, x, y);
    }

    protected override void Paint(PageCanvas canvas)
    {
        // Paint places the shape at the canvas origin, whereas DrawAt takes an explicit point.
        new PageLayoutEngine(this).LayoutAtPoint(canvas, PointF.Empty);
    }

    protected override PlacedItem Render(ElementLayout layout)
    {
        return new PageLayoutEngine(this).Measure(layout);
    }

    internal void OnPainting(NodePair args)
    {
        // Handlers run only if at least one is attached, and the shape itself is passed as the
        // sender.
        if (HasPaintingHandlers())
            painting(this, args);
    }

    internal void OnActivated(PageContext context)
    {
        if (HasActivatedHandlers())
            activated(this, context);
    }
}
