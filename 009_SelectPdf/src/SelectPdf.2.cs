/*
 * Places a repeating element on document pages and decides which pages show it. LayoutItem2 lazily
 * creates a frame whose text calls are watched, so text with patterns is held back and redrawn on
 * each page with that page's number and total. ComputeRect picks the placement: dock first, then
 * anchor, then the raw bounds. Its setters for geometry are locked once a bar kind is set.
 * GeometryUtil holds value conversions and bounding-box math, and IndexSorter2 returns a sorted
 * permutation of item indices.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Text.RegularExpressions;

/// <summary>
/// Event arguments that carry one on/off flag, read and written through the overloaded Enabled
/// pair.
/// </summary>
internal sealed class ToggleState : ElementEventArgs
{
    private bool enabled;

    public bool Enabled()
    {
        return enabled;
    }

    public void Enabled(bool value)
    {
        enabled = value;
    }
}

internal static class GeometryUtil
{
    /// <summary>
    /// Shifts horizontally only, by (leading * width + x + y) scaled by spacing as a percentage.
    /// For example, leading 2, width 10, x 3, y 5 and spacing 50 give (20 + 8) * 0.5 = 14. The
    /// translation matrix is the left operand of the product with the given transform.
    /// </summary>
    public static AffineTransform ComputeTransform(AffineTransform transform, TextElement4 element)
    {
        double offset = (element.GetLeading() * element.GetWidth() + element.GetX() + element.GetY()) * (element.GetSpacing() / 100d);
        return new AffineTransform(1d, 0d, 0d, 1d, offset, 0d) * transform;
    }

    /// <summary>
    /// Accepts only boxed byte, int or double. Every other type, including float, long and decimal,
    /// returns false with result 0.
    /// </summary>
    public static bool TryGetDouble(object value, out double result)
    {
        result = 0d;
        if (value == null)
        {
            return false;
        }
        if (value is byte)
        {
            result = (byte)value;
            return true;
        }
        if (value is int)
        {
            result = (int)value;
            return true;
        }
        if (value is double)
        {
            result = (double)value;
            return true;
        }
        return false;
    }

    /// <summary>
    /// Shift count works as in C#, so only its low five bits count. For example, value 10 (binary
    /// 1010) with bit 3 tests 8 &amp; 10 = 8, giving true.
    /// </summary>
    public static bool IsBitSet(int value, byte bit)
    {
        return (value & 1 << bit) != 0;
    }

    /// <summary>
    /// Euclidean distance, for example (0,0) to (3,4) gives 5.
    /// </summary>
    public static double Distance(PointD first, PointD second)
    {
        return Math.Sqrt((first.GetX() - second.GetX()) * (first.GetX() - second.GetX()) + (first.GetY() - second.GetY()) * (first.GetY() - second.GetY()));
    }

    /// <summary>
    /// Only a boxed bool succeeds. A null or any other type yields false with result false.
    /// </summary>
    public static bool TryGetBool(object value, out bool result)
    {
        result = false;
        if (value == null)
        {
            return false;
        }
        if (value is bool)
        {
            result = (bool)value;
            return true;
        }
        return false;
    }

    /// <summary>
    /// A double is truncated toward zero, so 2.9 becomes 2 and -2.9 becomes -2. Types other than
    /// byte, int and double are refused.
    /// </summary>
    public static bool TryGetInt(object value, out int result)
    {
        result = 0;
        if (value == null)
        {
            return false;
        }
        if (value is byte)
        {
            result = (byte)value;
            return true;
        }
        if (value is int)
        {
            result = (int)value;
            return true;
        }
        if (value is double)
        {
            result = (int)(double)value;
            return true;
        }
        return false;
    }

    /// <summary>
    /// Every failure from Enum.Parse is caught, such as null, empty or unknown names, and turned
    /// into false with default(TEnum). Numeric strings are accepted by Enum.Parse even when they
    /// match no named value.
    /// </summary>
    public static bool TryParseEnum<TEnum>(string value, out TEnum result, bool ignoreCase) where TEnum : struct
    {
        try
        {
            result = (TEnum)Enum.Parse(typeof(TEnum), value, ignoreCase);
            return true;
        }
        catch
        {
            result = default(TEnum);
            return false;
        }
    }

    /// <summary>
    /// Returns the axis-aligned box around the four transformed corners. With a transform that
    /// flips x, the box 0..10 maps to corners at -10..0, and the min/max pass puts the edges back
    /// in order. An identity transform returns the input untouched.
    /// </summary>
    public static DoubleRect TransformBounds(DoubleRect rect, AffineTransform transform)
    {
        if (transform.IsIdentity())
        {
            return rect;
        }
        PointD[] corners = new PointD[]
        {
            new PointD(rect.Left(), rect.Top()),
            new PointD(rect.Right(), rect.Top()),
            new PointD(rect.Right(), rect.Bottom()),
            new PointD(rect.Left(), rect.Bottom())
        };
        TransformPoints(transform, corners);
        double minX = Math.Min(Math.Min(corners[0].GetX(), corners[1].GetX()), Math.Min(corners[2].GetX(), corners[3].GetX()));
        double maxX = Math.Max(Math.Max(corners[0].GetX(), corners[1].GetX()), Math.Max(corners[2].GetX(), corners[3].GetX()));
        double minY = Math.Min(Math.Min(corners[0].GetY(), corners[1].GetY()), Math.Min(corners[2].GetY(), corners[3].GetY()));
        double maxY = Math.Max(Math.Max(corners[0].GetY(), corners[1].GetY()), Math.Max(corners[2].GetY(), corners[3].GetY()));
        return new DoubleRect(new PointD(minX, minY), new PointD(maxX, maxY));
    }

    /// <summary>
    /// Overwrites each point in place, so the caller's array holds the transformed corners
    /// afterwards.
    /// </summary>
    private static void TransformPoints(AffineTransform transform, PointD[] points)
    {
        for (int index = 0; index < points.Length; index++)
        {
            PointD transformed = transform.TransformPoint(points[index]);
            points[index].SetX(transformed.GetX());
            points[index].SetY(transformed.GetY());
        }
    }
}

internal sealed partial class LayoutItem2
{
    /// <summary>
    /// Despite its name, when true this flag shows the item on pages with an even zero-based index
    /// after the first (see IsItemVisible).
    /// </summary>
    private bool allowResize;
    /// <summary>
    /// When true, shows the item on pages with an odd zero-based index, which are page numbers 2, 4
    /// and so on.
    /// </summary>
    private bool allowMove;
    /// <summary>
    /// Extra zero-based page indices on which the item is shown. The setter keeps it sorted so
    /// IsItemVisible can binary-search it.
    /// </summary>
    private int[] sortedIndices;
    /// <summary>
    /// Frame holding the item's content. It is created on first access by CreateView and resized
    /// whenever the bounds change.
    /// </summary>
    private ContentBlock view;
    private Document2 document;
    private Anchor2 anchor;
    private bool visible;
    private RectangleF bounds;
    private DockSide dock;
    /// <summary>
    /// Text draw calls held back because their text contains patterns. They are replayed for each
    /// page in DrawDeferred.
    /// </summary>
    private ArrayList deferredDraws;
    private BarPosition barKind;
    /// <summary>
    /// Added to the one-based page number written into deferred text.
    /// </summary>
    private int firstIndexOffset;
    /// <summary>
    /// Added to the document's page count written into deferred text.
    /// </summary>
    private int countOffset;
    /// <summary>
    /// Decides visibility on the first page (index 0) alone.
    /// </summary>
    private bool selectable = true;

    /// <summary>
    /// Starts at the origin with the given size. The visibility flags all default to true, so every
    /// page shows the item.
    /// </summary>
    internal LayoutItem2(Document2 document, SizeF size)
    {
        if (document == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        this.document = document;
        bounds = new RectangleF(0f, 0f, 0f, 0f);
        bounds.Size = size;
        allowResize = true;
        allowMove = true;
        selectable = true;
        visible = true;
    }

    /// <summary>
    /// Keeps the given location as well as the size. That location is used only when neither dock
    /// nor anchor is set.
    /// </summary>
    internal LayoutItem2(Document2 document, RectangleF bounds)
    {
        if (document == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        this.document = document;
        this.bounds = bounds;
        allowResize = true;
        allowMove = true;
        selectable = true;
        visible = true;
    }

    public DockSide Dock()
    {
        return dock;
    }

    /// <summary>
    /// Ignored once a bar kind is set, because a bar's dock side comes from its kind.
    /// </summary>
    public void Dock(DockSide value)
    {
        if (dock != value && BarKind() == BarPosition.None)
        {
            dock = value;
        }
    }

    public RectangleF Bounds()
    {
        return bounds;
    }

    /// <summary>
    /// Like the other geometry setters, this does nothing for bars. A real change also resizes the
    /// frame, creating it if needed.
    /// </summary>
    public void Bounds(RectangleF value)
    {
        if (bounds != value && BarKind() == BarPosition.None)
        {
            bounds = value;
            UpdateViewSize();
        }
    }

    public bool Visible()
    {
        return visible;
    }

    /// <summary>
    /// Hidden is the inverse view of this same field.
    /// </summary>
    public void Visible(bool value)
    {
        if (visible != value)
        {
            visible = value;
        }
    }

    public bool Hidden()
    {
        return !visible;
    }

    public void Hidden(bool value)
    {
        visible = !value;
    }

    public SizeF Size()
    {
        return bounds.Size;
    }

    public void Size(SizeF value)
    {
        if (bounds.Size != value && BarKind() == BarPosition.None)
        {
            bounds.Size = value;
            UpdateViewSize();
        }
    }

    public float Width()
    {
        return Bounds().Width;
    }

    /// <summary>
    /// Changes the field directly, not through Bounds, then resizes the frame to match.
    /// </summary>
    public void Width(float value)
    {
        if (Bounds().Width != value)
        {
            if (BarKind() == BarPosition.None)
            {
                bounds.Width = value;
                UpdateViewSize();
            }
        }
    }

    public float Height()
    {
        return Bounds().Height;
    }

    public void Height(float value)
    {
        if (Bounds().Height != value)
        {
            if (BarKind() == BarPosition.None)
            {
                bounds.Height = value;
                UpdateViewSize();
            }
        }
    }

    /// <summary>
    /// Creates the frame on first use and returns its renderer, which callers draw the item's
    /// content onto.
    /// </summary>
    public IGraphicsContext GetRenderSurface()
    {
        if (view == null)
        {
            view = CreateView();
        }
        return view.GetRenderer();
    }

    public bool AllowResize()
    {
        return allowResize;
    }

    public void AllowResize(bool value)
    {
        if (allowResize != value)
        {
            allowResize = value;
        }
    }

    public bool AllowMove()
    {
        return allowMove;
    }

    public void AllowMove(bool value)
    {
        if (allowMove != value)
        {
            allowMove = value;
        }
    }

    public bool Selectable()
    {
        return selectable;
    }

    public void Selectable(bool value)
    {
        if (selectable != value)
        {
            selectable = value;
        }
    }

    public Anchor2 Anchor()
    {
        return anchor;
    }

    /// <summary>
    /// Anchor is ignored while a dock side is set, because ComputeRect checks dock first.
    /// </summary>
    public void Anchor(Anchor2 value)
    {
        if (anchor != value && BarKind() == BarPosition.None)
        {
            anchor = value;
        }
    }

    internal int[] GetSortedIndices()
    {
        return sortedIndices;
    }

    /// <summary>
    /// Stores a sorted copy, so the caller's array can change later without effect. For example,
    /// [5, 1, 3] is stored as [1, 3, 5]. Passing the same array that is already stored does
    /// nothing, and null clears the list.
    /// </summary>
    internal void SortedIndices(int[] value)
    {
        if (sortedIndices != value && value != null)
        {
            sortedIndices = new int[value.Length];
            value.CopyTo(sortedIndices, 0);
            Array.Sort(sortedIndices, Comparer.Default);
            return;
        }
        if (value == null)
        {
            sortedIndices = null;
        }
    }

    internal ContentBlock GetView()
    {
        if (view == null)
        {
            view = CreateView();
        }
        return view;
    }

    internal BarPosition BarKind()
    {
        return barKind;
    }

    /// <summary>
    /// ApplyBarKind runs before the new kind is stored. That way its Dock and Anchor calls still
    /// pass the "no bar kind" guard when moving from None.
    /// </summary>
    internal void BarKind(BarPosition value)
    {
        if (barKind != value)
        {
            ApplyBarKind(value);
            barKind = value;
        }
    }

    public int FirstIndexOffset()
    {
        return firstIndexOffset;
    }

    public void FirstIndexOffset(int value)
    {
        firstIndexOffset = value;
    }

    public int CountOffset()
    {
        return countOffset;
    }

    public void CountOffset(int value)
    {
        countOffset = value;
    }

    /// <summary>
    /// Creates the list on first use. DrawDeferred checks the field first, so it never creates an
    /// empty list.
    /// </summary>
    private ArrayList GetDeferredDraws()
    {
        if (deferredDraws == null)
        {
            deferredDraws = new ArrayList();
        }
        return deferredDraws;
    }

    /// <summary>
    /// Draws the frame, and optionally the pattern text, on one page. With embedded files the
    /// drawing is wrapped between Restore and EndState on the page renderer. Deferred text is drawn
    /// only when replacePatterns is true, after the frame, so it lands on top.
    /// </summary>
    internal void DrawTo(DocumentPage page, bool replacePatterns)
    {
        if (page == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        RectangleF rect = ComputeRect(page);
        // For the four side docks, the size computed by DockRect is dropped and the item's own
        // size is used, but the docked location is kept. For example, a top dock of 200x30 on a
        // 500-wide page is placed at (0,0) at 200x30. Fill keeps the full content size.
        if (dock != DockSide.None && dock != DockSide.Fill)
        {
            rect.Size = Size();
        }
        bool embedsFiles = document != null && document.GetEmbedsFiles();
        if (embedsFiles)
        {
            page.GetRenderer().Restore();
        }
        page.GetRenderer().DrawLayoutSized(rect.Location, rect.Size, GetView());
        if (replacePatterns)
        {
            DrawDeferred(page, rect, replacePatterns);
        }
        if (embedsFiles)
        {
            page.GetRenderer().EndState();
        }
    }

    /// <summary>
    /// Dock has priority over anchor. With neither set, the stored bounds are used as they are,
    /// location included.
    /// </summary>
    internal RectangleF ComputeRect(DocumentPage page)
    {
        if (page == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        RectangleF rect = bounds;
        if (dock == DockSide.None && anchor != Anchor2.None)
        {
            rect = AnchorRect(page.GetContentSize());
        }
        else if (dock != DockSide.None)
        {
            rect = DockRect(page);
        }
        return rect;
    }

    /// <summary>
    /// The first page (index 0) uses only Selectable. Other pages show the item if AllowMove is on
    /// and the index is odd, or AllowResize is on and the index is even, or the index is in
    /// sortedIndices. For example, with only AllowMove on and sortedIndices [4], pages at index 1,
    /// 3 and 4 show it.
    /// </summary>
    internal bool IsItemVisible(PdfPage2 page)
    {
        if (page == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        int index = document.GetPageTree().IndexOf(page);
        bool result = false;
        if (index == 0)
        {
            return Selectable();
        }
        if (AllowMove())
        {
            result = AllowMove() == (index % 2 != 0);
        }
        if (!result)
        {
            if (AllowResize())
            {
                result = AllowResize() == ((index & 1) == 0);
            }
            if (!result && sortedIndices != null)
            {
                result = Array.BinarySearch(sortedIndices, index, Comparer.Default) >= 0;
            }
        }
        return result;
    }

    /// <summary>
    /// Positions the item within the page content area, ignoring its stored location. For example,
    /// area 600x800 with size 200x100 at Center gives (200, 350). Anchor values not handled here
    /// keep the item at (0,0).
    /// </summary>
    private RectangleF AnchorRect(SizeF area)
    {
        SizeF size = Size();
        RectangleF rect = new RectangleF(0f, 0f, size.Width, size.Height);
        switch (anchor)
        {
            case Anchor2.Center:
                rect.Location = new PointF(area.Width / 2f - size.Width / 2f, area.Height / 2f - size.Height / 2f);
                break;
            case Anchor2.TopLeft:
                rect.Location = new PointF(0f, 0f);
                break;
            case Anchor2.TopRight:
                rect.Location = new PointF(area.Width - size.Width, 0f);
                break;
            case Anchor2.BottomLeft:
                rect.Location = new PointF(0f, area.Height - size.Height);
                break;
            case Anchor2.BottomRight:
                rect.Location = new PointF(area.Width - size.Width, area.Height - size.Height);
                break;
            case Anchor2.MiddleLeft:
                rect.Location = new PointF(0f, area.Height / 2f - size.Height / 2f);
                break;
            case Anchor2.MiddleRight:
                rect.Location = new PointF(area.Width - size.Width, area.Height / 2f - size.Height / 2f);
                break;
            case Anchor2.CenterTop:
                rect.Location = new PointF(area.Width / 2f - size.Width / 2f, 0f);
                break;
            case Anchor2.CenterBottom:
                rect.Location = new PointF(area.Width / 2f - size.Width / 2f, area.Height - size.Height);
                break;
        }
        return rect;
    }

    /// <summary>
    /// Bars go outside the content area into the page margins. Other docks go inside it.
    /// </summary>
    private RectangleF DockRect(DocumentPage page)
    {
        if (page == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        RectangleF rect = new RectangleF(0f, 0f, Size().Width, Size().Height);
        if (BarKind() != BarPosition.None)
        {
            rect = BarDockRect(page);
        }
        else
        {
            rect = PageDockRect(page);
        }
        return rect;
    }

    /// <summary>
    /// Side docks stretch along one axis of the content area. For example, Bottom with content
    /// 500x700 and height 40 gives (0, 660) with size 500x40. An unhandled dock keeps the item's
    /// size at the origin.
    /// </summary>
    private RectangleF PageDockRect(DocumentPage page)
    {
        if (page == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        SizeF content = page.GetContentSize();
        RectangleF rect = new RectangleF(0f, 0f, Size().Width, Size().Height);
        switch (dock)
        {
            case DockSide.Left:
                rect.Location = new PointF(0f, 0f);
                rect.Size = new SizeF(Size().Width, content.Height);
                break;
            case DockSide.Right:
                rect.Location = new PointF(content.Width - Size().Width, 0f);
                rect.Size = new SizeF(Size().Width, content.Height);
                break;
            case DockSide.Top:
                rect.Location = new PointF(0f, 0f);
                rect.Size = new SizeF(content.Width, Size().Height);
                break;
            case DockSide.Bottom:
                rect.Location = new PointF(0f, content.Height - Size().Height);
                rect.Size = new SizeF(content.Width, Size().Height);
                break;
            case DockSide.Fill:
                rect.Location = new PointF(0f, 0f);
                rect.Size = new SizeF(content.Width, content.Height);
                break;
        }
        return rect;
    }

    /// <summary>
    /// Uses negative coordinates to reach into the margins. For example, Top with left bar 20,
    /// right bar 30, content width 500 and header 50 gives (-20, -50) with size 550x50. Fill is not
    /// handled here and keeps the item's size at the origin.
    /// </summary>
    private RectangleF BarDockRect(DocumentPage page)
    {
        if (page == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        SizeF content = page.GetContentSize();
        RectangleF rect = new RectangleF(0f, 0f, Size().Width, Size().Height);
        switch (dock)
        {
            case DockSide.Left:
                rect.Location = new PointF(-page.GetLeftBarWidth(), 0f);
                rect.Size = new SizeF(page.GetLeftBarWidth(), content.Height);
                break;
            case DockSide.Right:
                rect.Location = new PointF(content.Width, 0f);
                rect.Size = new SizeF(page.GetRightBarWidth(), content.Height);
                break;
            case DockSide.Top:
                rect.Location = new PointF(-page.GetLeftBarWidth(), -page.GetHeaderHeight());
                rect.Size = new SizeF(content.Width + page.GetLeftBarWidth() + page.GetRightBarWidth(), page.GetHeaderHeight());
                break;
            case DockSide.Bottom:
                rect.Location = new PointF(-page.GetLeftBarWidth(), content.Height);
                rect.Size = new SizeF(content.Width + page.GetLeftBarWidth() + page.GetRightBarWidth(), page.GetFooterHeight());
                break;
        }
        return rect;
    }

    /// <summary>
    /// Hooks OnChanged to the frame's layout so every text draw on the frame can be checked for
    /// patterns.
    /// </summary>
    private ContentBlock CreateView()
    {
        ContentBlock block = document.CreateFrame(bounds.Size);
        DocumentLayout layout = block.GetRenderer() as DocumentLayout;
        layout.AddChangedHandler(new ChangedEventHandler(OnChanged));
        return block;
    }

    /// <summary>
    /// Header, footer and side bars each map to one dock side and clear the anchor. None returns
    /// early and leaves the dock and anchor as they were.
    /// </summary>
    private void ApplyBarKind(BarPosition kind)
    {
        switch (kind)
        {
            case BarPosition.Header:
                Dock(DockSide.Top);
                break;
            case BarPosition.Footer:
                Dock(DockSide.Bottom);
                break;
            case BarPosition.LeftBar:
                Dock(DockSide.Left);
                break;
            case BarPosition.RightBar:
                Dock(DockSide.Right);
                break;
            case BarPosition.None:
                return;
        }
        Anchor(Anchor2.None);
    }

    private void UpdateViewSize()
    {
        GetView().SetSize(Bounds().Size);
    }

    /// <summary>
    /// Only single-point and multi-line text calls matter here. Other drawing on the frame is
    /// ignored.
    /// </summary>
    private void OnChanged(object sender, InvocationContext context)
    {
        DrawOperation2 operation = context.Context();
        if (operation == DrawOperation2.DrawText || operation == DrawOperation2.DrawMultiText)
        {
            CollectDeferredDraw(context);
        }
    }

    /// <summary>
    /// The second argument is taken as the text. Only calls whose text contains a pattern are kept.
    /// The context is marked ready and its whole argument array is stored for replay.
    /// </summary>
    private void CollectDeferredDraw(InvocationContext context)
    {
        if (context.Context() != DrawOperation2.DrawText && context.Context() != DrawOperation2.DrawMultiText)
        {
            return;
        }
        if (context.Arguments() != null && context.Arguments().Length > 1 && TextPatterns.HasPatterns((string)context.Arguments()[1]))
        {
            context.Ready(true);
            DeferredDraw draw = new DeferredDraw(context.Arguments(), context.Context());
            GetDeferredDraws().Add(draw);
        }
    }

    /// <summary>
    /// Each stored call is replayed on the page with its text patterns filled in. Positions and
    /// clip are shifted from frame-relative to the area where the item was placed.
    /// </summary>
    private void DrawDeferred(DocumentPage page, RectangleF area, bool replacePatterns)
    {
        if (page == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (deferredDraws != null && deferredDraws.Count > 0)
        {
            int count = GetDeferredDraws().Count;
            for (int index = 0; index < count; index++)
            {
                DeferredDraw draw = GetDeferredDraws()[index] as DeferredDraw;
                if (draw.Operation() != DrawOperation2.DrawText && draw.Operation() != DrawOperation2.DrawMultiText)
                {
                    continue;
                }
                // Works on a copy, because the stored array is reused for every page and must keep
                // the original text and offsets.
                object[] arguments = new object[draw.Arguments().Length];
                draw.Arguments().CopyTo(arguments, 0);
                string text = (string)arguments[1];
                PageSlot slot = default(PageSlot);
                // For example, the third page (index 2) with firstIndexOffset 10 gets number 13. A
                // 5-page document with countOffset 0 gets total 5.
                slot.Number = document.GetPageTree().IndexOf(page) + 1 + firstIndexOffset;
                slot.Total = document.GetPageTree().Count + countOffset;
                if (replacePatterns)
                {
                    text = TextPatterns.ApplyPatterns(text, slot);
                }
                arguments[1] = text;
                RenderContext2 renderContext = null;
                RenderMode previousMode = RenderMode.None;
                // If the second-to-last argument is a render context, it is set to Cropping during
                // the replay and its previous mode is restored afterwards.
                int contextIndex = arguments.Length - 2;
                if (contextIndex >= 0)
                {
                    renderContext = arguments[contextIndex] as RenderContext2;
                    if (renderContext != null)
                    {
                        previousMode = renderContext.GetRenderMode();
                        renderContext.SetRenderMode(RenderMode.Cropping);
                    }
                }
                Delegate drawCall;
                if (draw.Operation() == DrawOperation2.DrawText)
                {
                    PointF point = (PointF)arguments[0];
                    point.X += area.X;
                    point.Y += area.Y;
                    arguments[0] = point;
                    OffsetClip(arguments, area);
                    drawCall = new TextDelegate(((ITextRenderer2)page.GetRenderer()).DrawTextAtPoint);
                }
                else
                {
                    RectangleF box = (RectangleF)arguments[0];
                    box.X += area.X;
                    box.Y += area.Y;
                    arguments[0] = box;
                    OffsetClip(arguments, area);
                    drawCall = new MultiTextDelegate(((ITextRenderer2)page.GetRenderer()).MeasureTextInRect);
                }
                // DynamicInvoke passes the argument array in order, so the argument positions used
                // above must match the delegate signatures.
                drawCall.DynamicInvoke(arguments);
                if (renderContext != null)
                {
                    renderContext.SetRenderMode(previousMode);
                }
            }
        }
    }

    /// <summary>
    /// Argument 4, when present, is a clip rectangle. An empty rectangle is left as it is instead
    /// of being offset.
    /// </summary>
    private void OffsetClip(object[] arguments, RectangleF area)
    {
        if (arguments.Length > 4)
        {
            RectangleF clip = (RectangleF)arguments[4];
            if (clip != RectangleF.Empty)
            {
                clip.X += area.X;
                clip.Y += area.Y;
                arguments[4] = clip;
            }
        }
    }

    private sealed partial class TextPatterns
    {
        /// <summary>
        /// Two patterns from resolved strings, kept both as plain strings and as compiled regexes
        /// built from the same values.
        /// </summary>
        private static readonly string[] patterns = new string[] { StringResolver.Decode(-75918181), StringResolver.Decode(-75918191) };
        private static Regex firstRegex = new Regex(StringResolver.Decode(-75918181), RegexOptions.Compiled);
        private static Regex secondRegex = new Regex(StringResolver.Decode(-75918191), RegexOptions.Compiled);
    }

    private sealed partial class DeferredDraw
    {
        /// <summary>
        /// Holds the caller's array by reference. It is not copied here.
        /// </summary>
        private object[] arguments;
        private DrawOperation2 operation;

        public DeferredDraw(object[] arguments, DrawOperation2 operation)
        {
            if (arguments == null)
            {
                throw new Exception(StringResolver.Decode(-75901179));
            }
            this.arguments = arguments;
            this.operation = operation;
        }
    }

    /// <summary>
    /// Values written into deferred text for one page: its adjusted number and the adjusted total.
    /// </summary>
    private struct PageSlot
    {
        public int Number;
        public int Total;
    }
}

/// <summary>
/// Sorts a permutation of indices rather than the items themselves. A subclass captures the items
/// in Prepare, and Compare then orders two original indices.
/// </summary>
internal abstract class IndexSorter2<T0>
{
    internal abstract int Compare(int first, int second);

    internal abstract void Prepare(T0[] items, int count);

    /// <summary>
    /// In-place quicksort that is not stable. The pivot is an item index, not a position. After
    /// partitioning, it recurses on the smaller side and loops on the larger one, which keeps
    /// recursion depth logarithmic.
    /// </summary>
    private void QuickSort(int[] indices, int left, int right)
    {
        do
        {
            int low = left;
            int high = right;
            int pivot = indices[low + (high - low >> 1)];
            while (true)
            {
                // The bounds checks keep both scans inside the array even if Compare is not
                // consistent.
                while (low < indices.Length && Compare(pivot, indices[low]) > 0)
                {
                    low++;
                }
                while (high >= 0 && Compare(pivot, indices[high]) < 0)
                {
                    high--;
                }
                if (low > high)
                {
                    break;
                }
                if (low < high)
                {
                    int swap = indices[low];
                    indices[low] = indices[high];
                    indices[high] = swap;
                }
                low++;
                high--;
                if (low > high)
                {
                    break;
                }
            }
            if (high - left > right - low)
            {
                if (low < right)
                {
                    QuickSort(indices, low, right);
                }
                right = high;
            }
            else
            {
                if (left < high)
                {
                    QuickSort(indices, left, high);
                }
                left = low;
            }
        } while (left < right);
    }

    /// <summary>
    /// Prepare always runs first, even when count is 0. For example, with count 3 the permutation
    /// starts as [0, 1, 2] and is reordered by Compare.
    /// </summary>
    internal int[] SortIndices(T0[] items, int count)
    {
        Prepare(items, count);
        int[] indices = new int[count];
        for (int index = 0; index < count; index++)
        {
            indices[index] = index;
        }
        if (count > 0)
        {
            QuickSort(indices, 0, count - 1);
        }
        return indices;
    }
}
