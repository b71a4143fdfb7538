/*
 * Positions a block of content on a PDF page and then draws it there. The block keeps its own
 * origin and a PdfPage3 that holds its size and writer. Placement comes from that origin, from a
 * DockStyle, or from an AnchorPoint, and ComputeBounds gives the anchor precedence over the dock.
 * Arrange is the entry point: it resolves the rectangle against the page's inner area, or against
 * the page edges when an EdgeSide is set, shifts it by any document margins, and draws the
 * element's appearance into the block's holder. While an EdgeSide other than None is set, the
 * position setters, the size setters and Dock ignore new values.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

/// <summary>
/// The class positions an element by location, docking or anchoring.
/// </summary>
public sealed class ControlLayout
{
    /// <summary>
    /// IsHidden reads and writes this flag inverted, so the two accessors always agree.
    /// </summary>
    private bool _visible;
    private DockStyle _dockStyle;
    /// <summary>
    /// Holds only values that TrySetAnchor accepted for the dock style in force at the time.
    /// </summary>
    private AnchorPoint _anchor;
    /// <summary>
    /// Holds the block's size and writer. Every size accessor reads or resizes it, and Graphics
    /// reaches the canvas through it.
    /// </summary>
    private PdfPage3 _page;
    /// <summary>
    /// Edge the block is pinned to. When it is not None, the position and size setters do nothing
    /// and the compute methods measure against the page edges instead of the inner area.
    /// </summary>
    private EdgeSide _side;
    /// <summary>
    /// Upper-left corner as set by the caller. It is used directly only when neither an anchor nor
    /// a dock applies, and it is the fallback position in the compute methods.
    /// </summary>
    private PointF _origin;
    private ValueHolder3 _style;

    /// <summary>
    /// Initializes a new instance of the ControlLayout class.
    /// </summary>
    /// <param name="left">The left position of the element.</param>
    /// <param name="top">The top position of the element.</param>
    /// <param name="width">The width of the element.</param>
    /// <param name="height">The height of the element.</param>
    public ControlLayout(float left, float top, float width, float height)
    {
        X(left);
        Y(top);
        // The size is stored in the page holder, not in fields of this class.
        _page = new PdfPage3(width, height);
    }

    /// <summary>
    /// Initializes a new instance of the ControlLayout class.
    /// </summary>
    /// <param name="left">The left position of the element.</param>
    /// <param name="top">The top position of the element.</param>
    /// <param name="width">The width of the element.</param>
    /// <param name="height">The height of the element.</param>
    /// <param name="page">The page whose color mode is used.</param>
    public ControlLayout(float left, float top, float width, float height, PdfPage4 page)
    {
        X(left);
        Y(top);
        _page = new PdfPage3(width, height);
        // _page must be assigned before this call, because Graphics reaches the writer through
        // BoundsHolder. The writer then takes the colour mode of the given page's root content.
        Graphics().SetColorMode(page.GetRootContent().GetColorMode());
    }

    public DockStyle Dock()
    {
        return _dockStyle;
    }

    /// <summary>
    /// Ignored while an EdgeSide is set. A change clears the anchor, because the old anchor may not
    /// lie on the new edge. ResetAnchor's None is accepted for every dock style.
    /// </summary>
    public void Dock(DockStyle value)
    {
        if (_dockStyle != value && Side() == EdgeSide.None)
        {
            _dockStyle = value;
            ResetAnchor();
        }
    }

    public AnchorPoint Anchor()
    {
        return _anchor;
    }

    /// <summary>
    /// TrySetAnchor may silently keep the old anchor when the value does not fit the current dock.
    /// </summary>
    public void Anchor(AnchorPoint value)
    {
        if (_anchor != value)
        {
            TrySetAnchor(value);
        }
    }

    public bool IsVisible()
    {
        return _visible;
    }

    public void IsVisible(bool value)
    {
        if (_visible != value)
        {
            _visible = value;
        }
    }

    public bool IsHidden()
    {
        return !_visible;
    }

    public void IsHidden(bool value)
    {
        _visible = !value;
    }

    public PointF Location()
    {
        return _origin;
    }

    /// <summary>
    /// Like the other position and size setters, this does nothing unless Side is None.
    /// </summary>
    public void Location(PointF value)
    {
        if (Side() == EdgeSide.None)
        {
            _origin = value;
        }
    }

    public float X()
    {
        return _origin.X;
    }

    public void X(float value)
    {
        if (Side() == EdgeSide.None)
        {
            _origin.X = value;
        }
    }

    public float Y()
    {
        return _origin.Y;
    }

    public void Y(float value)
    {
        if (Side() == EdgeSide.None)
        {
            _origin.Y = value;
        }
    }

    public SizeF Size()
    {
        return _page.GetSize();
    }

    public void Size(SizeF value)
    {
        if (_page.GetSize() != value && Side() == EdgeSide.None)
        {
            _page.ResizeTo(value);
        }
    }

    public float Width()
    {
        return _page.GetWidth();
    }

    /// <summary>
    /// Copies the current size and replaces only the width, so the height is kept. Nothing is
    /// resized when the width is unchanged.
    /// </summary>
    public void Width(float value)
    {
        if (_page.GetWidth() != value && Side() == EdgeSide.None)
        {
            SizeF sizeF = _page.GetSize();
            sizeF.Width = value;
            _page.ResizeTo(sizeF);
        }
    }

    public float Height()
    {
        return _page.GetHeight();
    }

    public void Height(float value)
    {
        if (_page.GetHeight() != value && Side() == EdgeSide.None)
        {
            SizeF sizeF = _page.GetSize();
            sizeF.Height = value;
            _page.ResizeTo(sizeF);
        }
    }

    /// <summary>
    /// Built from the stored origin and size, so it ignores any anchor or dock. The computed
    /// placement exists only inside Arrange.
    /// </summary>
    public RectangleF Bounds()
    {
        return new RectangleF(Location(), Size());
    }

    /// <summary>
    /// Sets the rectangle of the element. It defines the position of the upper left angle of the bounding rectangle.
    /// </summary>
    public void Bounds(RectangleF value)
    {
        if (Side() == EdgeSide.None)
        {
            // Location is applied before Size, and each goes through its own setter, which repeats
            // the Side check.
            Location(value.Location);
            Size(value.Size);
        }
    }

    public PageCanvas Graphics()
    {
        return BoundsHolder().GetOrCreateWriter();
    }

    /// <summary>
    /// Returns the holder that carries the size and the writer. Graphics, Style and Arrange all
    /// draw through it.
    /// </summary>
    internal PdfPage3 BoundsHolder()
    {
        if (_page == null)
        {
            _page = new PdfPage3(Size());
        }
        return _page;
    }

    internal EdgeSide Side()
    {
        return _side;
    }

    internal void Side(EdgeSide value)
    {
        if (_side != value)
        {
            // ApplySide must run while _side is None, before it takes the new value. It calls Dock,
            // whose setter accepts a value only while Side reports None, so setting the new _side
            // first would make the dock change be ignored.
            _side = EdgeSide.None;
            ApplySide(value);
            _side = value;
        }
    }

    public ValueHolder3 Style()
    {
        return _style;
    }

    public void Style(ValueHolder3 value)
    {
        _style = value;
        // The style is also passed to the page writer as its current element, so this accessor and
        // the writer refer to the same object.
        _page.GetOrCreateWriter().SetCurrentElement(_style);
    }

    internal void Arrange(Annotation2 element, PdfDocument2 document)
    {
        if (element == null)
        {
            throw new ArgumentNullException("element");
        }
        if (document == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75579749));
        }
        // A source that is not a PdfPage4 becomes null here, and ComputeBounds then throws.
        PdfPage4 page = element.GetSource() as PdfPage4;
        RectangleF rect = ComputeBounds(page, document);
        // Without document margins, the computed rectangle is drawn as it is.
        if (document.GetDocumentInfo().Margins == null)
        {
            element.GetAppearance().DrawFormCore(BoundsHolder(), rect.Location, rect.Size);
            return;
        }
        Margins margins = document.GetDocumentInfo().Margins;
        // The margins shift x right by the left margin and narrow the width by both side margins,
        // while the height stays unchanged. Example: rect (0, 0, 500, 40) with a left margin of 20
        // and a right margin of 30 gives x 20 and width 450.
        float x = rect.X + margins.GetLeft();
        float y = rect.Y;
        SizeF size = rect.Size;
        float width = size.Width - margins.GetLeft() - margins.GetRight();
        size = rect.Size;
        float height = size.Height;
        // Only a Top dock adds the top margin. Every other dock style, including None, Left, Right
        // and Fill, subtracts the bottom margin. Example: with a top margin of 10 and a bottom
        // margin of 15, y 0 becomes 10 for Top and -15 otherwise.
        if (Dock() == DockStyle.Top)
        {
            y += margins.GetTop();
        }
        else
        {
            y -= margins.GetBottom();
        }
        element.GetAppearance().DrawFormCore(BoundsHolder(), new PointF(x, y), new SizeF(width, height));
    }

    private void ApplySide(EdgeSide value)
    {
        // Maps each edge to the matching dock style and then clears the anchor. None returns
        // early, so removing the side leaves the current dock and anchor untouched.
        switch (value)
        {
            case EdgeSide.Top:
                Dock(DockStyle.Top);
                break;
            case EdgeSide.Bottom:
                Dock(DockStyle.Bottom);
                break;
            case EdgeSide.Left:
                Dock(DockStyle.Left);
                break;
            case EdgeSide.Right:
                Dock(DockStyle.Right);
                break;
            case EdgeSide.None:
                return;
        }
        ResetAnchor();
    }

    private void ResetAnchor()
    {
        Anchor(AnchorPoint.None);
    }

    private void TrySetAnchor(AnchorPoint value)
    {
        // With no dock, any anchor is stored.
        if (Dock() == DockStyle.None)
        {
            _anchor = value;
            return;
        }
        // Otherwise only None, or an anchor that lies on the docked edge, is stored; for Fill the
        // only such anchor is MiddleCenter. Any other value leaves _anchor unchanged. Example:
        // when docked Top, TopRight is kept and BottomLeft is rejected.
        bool allowed = false;
        switch (Dock())
        {
            case DockStyle.Left:
                allowed = value == AnchorPoint.TopLeft || value == AnchorPoint.MiddleLeft || value == AnchorPoint.BottomLeft || value == AnchorPoint.None;
                break;
            case DockStyle.Top:
                allowed = value == AnchorPoint.TopLeft || value == AnchorPoint.TopCenter || value == AnchorPoint.TopRight || value == AnchorPoint.None;
                break;
            case DockStyle.Right:
                allowed = value == AnchorPoint.TopRight || value == AnchorPoint.MiddleRight || value == AnchorPoint.BottomRight || value == AnchorPoint.None;
                break;
            case DockStyle.Bottom:
                allowed = value == AnchorPoint.BottomLeft || value == AnchorPoint.BottomCenter || value == AnchorPoint.BottomRight || value == AnchorPoint.None;
                break;
            case DockStyle.Fill:
                allowed = value == AnchorPoint.MiddleCenter || value == AnchorPoint.None;
                break;
        }
        if (allowed)
        {
            _anchor = value;
        }
    }

    private RectangleF ComputeBounds(PdfPage4 page, PdfDocument2 document)
    {
        if (page == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75579754));
        }
        if (document == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75579731));
        }
        // The caller-set Bounds are the result when neither an anchor nor a dock is set. The
        // anchor is checked first, so it wins over a dock.
        RectangleF rect = Bounds();
        if (_anchor != AnchorPoint.None)
        {
            rect = ComputeAnchoredBounds(page, document);
        }
        else if (_dockStyle != DockStyle.None)
        {
            rect = ComputeDockedBounds(page, document);
        }
        return rect;
    }

    private RectangleF ComputeAnchoredBounds(PdfPage4 page, PdfDocument2 document)
    {
        if (page == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75579720));
        }
        if (document == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75579721));
        }
        RectangleF rect = Bounds();
        // With no EdgeSide, the anchor is measured inside the document's inner area. With an
        // EdgeSide, it is measured against the page edges beyond that area.
        if (Side() == EdgeSide.None)
        {
            rect = ComputeAnchoredInArea(page, document);
        }
        else
        {
            rect = ComputeAnchoredOnPage(page, document);
        }
        return rect;
    }

    private RectangleF ComputeAnchoredInArea(PdfPage4 page, PdfDocument2 document)
    {
        if (page == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75579838));
        }
        if (document == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75579815));
        }
        // Only X and Y are replaced here; the block keeps its own width and height.
        RectangleF rect = Bounds();
        RectangleF area = page.GetDocument().ComputeInnerBounds(document, page, false);
        float x = X();
        float y = Y();
        // Coordinates are relative to the inner area's origin. Example: an area width of 500 and a
        // Width of 100 give x 200 for TopCenter and x 400 for TopRight. A block wider than the
        // area gets a negative x. AnchorPoint.None keeps the stored X and Y.
        switch (_anchor)
        {
            case AnchorPoint.TopLeft:
                x = 0f;
                y = 0f;
                break;
            case AnchorPoint.TopCenter:
                x = (area.Width - Width()) / 2f;
                y = 0f;
                break;
            case AnchorPoint.TopRight:
                x = area.Width - Width();
                y = 0f;
                break;
            case AnchorPoint.MiddleLeft:
                x = 0f;
                y = (area.Height - Height()) / 2f;
                break;
            case AnchorPoint.MiddleCenter:
                x = (area.Width - Width()) / 2f;
                y = (area.Height - Height()) / 2f;
                break;
            case AnchorPoint.MiddleRight:
                x = area.Width - Width();
                y = (area.Height - Height()) / 2f;
                break;
            case AnchorPoint.BottomLeft:
                x = 0f;
                y = area.Height - Height();
                break;
            case AnchorPoint.BottomCenter:
                x = (area.Width - Width()) / 2f;
                y = area.Height - Height();
                break;
            case AnchorPoint.BottomRight:
                x = area.Width - Width();
                y = area.Height - Height();
                break;
        }
        rect.X = x;
        rect.Y = y;
        return rect;
    }

    private RectangleF ComputeAnchoredOnPage(PdfPage4 page, PdfDocument2 document)
    {
        if (page == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75579820));
        }
        if (document == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75579805));
        }
        RectangleF rect = Bounds();
        ShapeContainer container = page.GetDocument();
        RectangleF area = container.ComputeInnerBounds(document, page, false);
        float x = X();
        float y = Y();
        // Using -area.X and -area.Y moves the block from the inner area's origin to the page's
        // left or top edge. Adding ComputeRightOffset or ComputeBottomOffset to the area size
        // reaches the right or bottom edge. Example: an area width of 500, a right offset of 30
        // and a Width of 100 give x 430.
        switch (_anchor)
        {
            // For corner anchors, a Left or Right side keeps y inside the area, while a Top or
            // Bottom side moves it to the page edge. Any other side leaves the stored X and Y.
            case AnchorPoint.TopLeft:
                if (Side() == EdgeSide.Left)
                {
                    x = -area.X;
                    y = 0f;
                }
                else if (Side() == EdgeSide.Top)
                {
                    x = -area.X;
                    y = -area.Y;
                }
                break;
            case AnchorPoint.TopCenter:
                x = (area.Width - Width()) / 2f;
                y = -area.Y;
                break;
            case AnchorPoint.TopRight:
                if (Side() == EdgeSide.Right)
                {
                    x = area.Width + container.ComputeRightOffset(document, page, false) - Width();
                    y = 0f;
                }
                else if (Side() == EdgeSide.Top)
                {
                    x = area.Width + container.ComputeRightOffset(document, page, false) - Width();
                    y = -area.Y;
                }
                break;
            case AnchorPoint.MiddleLeft:
                x = -area.X;
                y = (area.Height - Height()) / 2f;
                break;
            case AnchorPoint.MiddleCenter:
                x = (area.Width - Width()) / 2f;
                y = (area.Height - Height()) / 2f;
                break;
            case AnchorPoint.MiddleRight:
                x = area.Width + container.ComputeRightOffset(document, page, false) - Width();
                y = (area.Height - Height()) / 2f;
                break;
            case AnchorPoint.BottomLeft:
                if (Side() == EdgeSide.Left)
                {
                    x = -area.X;
                    y = area.Height - Height();
                }
                else if (Side() == EdgeSide.Bottom)
                {
                    x = -area.X;
                    y = area.Height + container.ComputeBottomOffset(document, page, false) - Height();
                }
                break;
            case AnchorPoint.BottomCenter:
                x = (area.Width - Width()) / 2f;
                y = area.Height + container.ComputeBottomOffset(document, page, false) - Height();
                break;
            case AnchorPoint.BottomRight:
                if (Side() == EdgeSide.Right)
                {
                    x = area.Width + container.ComputeRightOffset(document, page, false) - Width();
                    y = area.Height - Height();
                }
                else if (Side() == EdgeSide.Bottom)
                {
                    x = area.Width + container.ComputeRightOffset(document, page, false) - Width();
                    y = area.Height + container.ComputeBottomOffset(document, page, false) - Height();
                }
                break;
        }
        rect.X = x;
        rect.Y = y;
        return rect;
    }

    private RectangleF ComputeDockedBounds(PdfPage4 page, PdfDocument2 document)
    {
        if (page == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75579778));
        }
        if (document == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75579787));
        }
        RectangleF rect = Bounds();
        // Uses the same split as anchoring: with no EdgeSide the block is placed in the inner
        // area, otherwise against the page edges.
        if (Side() == EdgeSide.None)
        {
            rect = ComputeDockedInArea(page, document);
        }
        else
        {
            rect = ComputeDockedOnPage(page, document);
        }
        return rect;
    }

    private RectangleF ComputeDockedInArea(PdfPage4 page, PdfDocument2 document)
    {
        if (page == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75579904));
        }
        if (document == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75579873));
        }
        RectangleF area = page.GetDocument().ComputeInnerBounds(document, page, false);
        float x = X();
        float y = Y();
        float width = Width();
        float height = Height();
        // Unlike anchoring, docking also sets the size. The block stretches along the docked edge
        // and keeps its own thickness across it. Example: for an area of 500 x 700, a Height of 50
        // and Bottom, the result is (0, 650, 500, 50). DockStyle.None keeps the stored bounds.
        switch (_dockStyle)
        {
            case DockStyle.Left:
                x = 0f;
                y = 0f;
                width = Width();
                height = area.Height;
                break;
            case DockStyle.Top:
                x = 0f;
                y = 0f;
                width = area.Width;
                height = Height();
                break;
            case DockStyle.Right:
                x = area.Width - Width();
                y = 0f;
                width = Width();
                height = area.Height;
                break;
            case DockStyle.Bottom:
                x = 0f;
                y = area.Height - Height();
                width = area.Width;
                height = Height();
                break;
            case DockStyle.Fill:
                x = 0f;
                y = 0f;
                width = area.Width;
                height = area.Height;
                break;
        }
        return new RectangleF(x, y, width, height);
    }

    private RectangleF ComputeDockedOnPage(PdfPage4 page, PdfDocument2 document)
    {
        if (page == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75579862));
        }
        if (document == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75579871));
        }
        ShapeContainer container = page.GetDocument();
        RectangleF area = container.ComputeInnerBounds(document, page, false);
        // Top and Bottom docks take their width from this base-format page size instead of the
        // inner area's width.
        SizeF pageSize = container.GetBaseFormat().GetPageSize();
        float x = X();
        float y = Y();
        float width = Width();
        float height = Height();
        switch (_dockStyle)
        {
            case DockStyle.Left:
                x = -area.X;
                y = 0f;
                width = Width();
                height = area.Height;
                break;
            case DockStyle.Top:
                x = -area.X;
                y = -area.Y;
                width = pageSize.Width;
                height = Height();
                // When the inner area's height is negative, the top position is moved down by one
                // page height. In the same situation, the Bottom case below moves up by one page
                // height.
                if (area.Height < 0f)
                {
                    y = -area.Y + pageSize.Height;
                }
                break;
            case DockStyle.Right:
                x = area.Width + container.ComputeRightOffset(document, page, false) - Width();
                y = 0f;
                width = Width();
                height = area.Height;
                break;
            case DockStyle.Bottom:
                x = -area.X;
                y = area.Height + container.ComputeBottomOffset(document, page, false) - Height();
                width = pageSize.Width;
                height = Height();
                if (area.Height < 0f)
                {
                    y -= pageSize.Height;
                }
                break;
            // Fill ignores the side and yields the same rectangle as in the inner area.
            case DockStyle.Fill:
                x = 0f;
                y = 0f;
                width = area.Width;
                height = area.Height;
                break;
        }
        return new RectangleF(x, y, width, height);
    }
}
