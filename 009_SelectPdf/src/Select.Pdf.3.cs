/*
 * Holds the settings, shared state and drawing steps used to turn page content into PDF output.
 * Paragraph2 keeps per-paragraph text settings as plain values that Clone copies. Formatting2
 * gathers the font, paragraph and alignment objects that a formatter shares. LayoutBuilder reads a
 * font entry table from a packet reader, and BuildComposer must run before GetRuns.
 * SelectionElement draws a list box with its selected rows highlighted, and TransformVisitor is a
 * parser step that pushes the top value a second time.
 */
using System.Runtime.CompilerServices;
using System;
using System.Buffers;
using System.Collections;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Drawing.Imaging;
using System.Drawing.Text;
using System.Security.Cryptography;

/// <summary>
/// Every field is a value type, so the memberwise Clone gives a copy whose settings can change
/// without touching the original, including the internal Dirty flag.
/// </summary>
public sealed class Paragraph2 : ICloneable
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private TextAlignment alignment;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private VerticalAlignment verticalAlignment;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool enabled;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private TextDirection direction;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private float width;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private float height;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private float opacity;

    /// <summary>
    /// Starts at 100 and can only be set to a positive value through SetZoomPercent.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private float zoomPercent = 100f;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool pinned;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private ScriptPosition scriptPosition;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private float spacing;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private float margin;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool visible;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool locked;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool wrapped;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private WrapMode2 wrapMode;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal bool Dirty;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool bold;

    /// <summary>
    /// The other constructors chain here, so every instance starts visible and with word wrapping;
    /// the remaining settings keep their type defaults, such as false, zero or the first enum
    /// member.
    /// </summary>
    public Paragraph2()
    {
        visible = true;
        wrapMode = WrapMode2.Word;
    }

    public Paragraph2(TextAlignment alignment)
        : this()
    {
        this.alignment = alignment;
    }

    public Paragraph2(TextAlignment alignment, VerticalAlignment verticalAlignment)
        : this(alignment)
    {
        this.verticalAlignment = verticalAlignment;
    }

    public TextDirection GetFill()
    {
        return direction;
    }

    public void SetFill(TextDirection value)
    {
        direction = value;
    }

    public bool GetBold()
    {
        return bold;
    }

    public void SetBold(bool value)
    {
        bold = value;
    }

    public TextAlignment GetSource()
    {
        return alignment;
    }

    public void SetSource(TextAlignment value)
    {
        alignment = value;
    }

    public VerticalAlignment GetOptions()
    {
        return verticalAlignment;
    }

    public void SetOptions(VerticalAlignment value)
    {
        verticalAlignment = value;
    }

    public bool GetEnabled()
    {
        return enabled;
    }

    public void SetEnabled(bool value)
    {
        enabled = value;
    }

    public float GetWidth()
    {
        return width;
    }

    public void SetWidth(float value)
    {
        width = value;
    }

    public float GetHeight()
    {
        return height;
    }

    public void SetHeight(float value)
    {
        height = value;
    }

    public float GetOpacity()
    {
        return opacity;
    }

    public void SetOpacity(float value)
    {
        opacity = value;
    }

    public bool GetPinned()
    {
        return pinned;
    }

    public void SetPinned(bool value)
    {
        pinned = value;
    }

    public ScriptPosition GetEffect()
    {
        return scriptPosition;
    }

    public void SetEffect(ScriptPosition value)
    {
        scriptPosition = value;
    }

    public float GetMargin()
    {
        return margin;
    }

    /// <summary>
    /// Setting the margin also overwrites spacing with the same value, so a later SetSpacing call
    /// is needed for the two to differ.
    /// </summary>
    public void SetMargin(float value)
    {
        margin = value;
        SetSpacing(value);
    }

    public bool GetVisible()
    {
        return visible;
    }

    public void SetVisible(bool value)
    {
        visible = value;
    }

    public bool GetLocked()
    {
        return locked;
    }

    public void SetLocked(bool value)
    {
        locked = value;
    }

    public bool GetWrapped()
    {
        return wrapped;
    }

    public void SetWrapped(bool value)
    {
        wrapped = value;
    }

    public WrapMode2 GetUnit()
    {
        return wrapMode;
    }

    public void SetUnit(WrapMode2 value)
    {
        wrapMode = value;
    }

    internal float GetZoomPercent()
    {
        return zoomPercent;
    }

    internal void SetZoomPercent(float value)
    {
        // Zero and negative values are rejected before the field changes, so a failed call leaves
        // the previous zoom in place.
        if(value <= 0f)
        {
            throw new ArgumentOutOfRangeException(StringResolver.Decode(-75625895), StringResolver.Decode(-75625978));
        }

        zoomPercent = value;
    }

    internal float GetSpacing()
    {
        return spacing;
    }

    internal void SetSpacing(float value)
    {
        spacing = value;
    }
    public object Clone()
    {
        return MemberwiseClone();
    }

}

/// <summary>
/// Only stores references and does no copying, so formatters that are handed the same Paragraph2 or
/// font object share its later changes.
/// </summary>
internal abstract class Formatting2
{
    private MeasuredText pen;

    private CloneableNode border;

    private Pen2 layout;

    private Paragraph2 style;

    private Alignment alignment;

    public MeasuredText GetPen()
    {
        return pen;
    }

    public void SetPen(MeasuredText value)
    {
        pen = value;
    }

    public CloneableNode GetBorder()
    {
        return border;
    }

    public void SetBorder(CloneableNode value)
    {
        border = value;
    }

    public Pen2 GetLayout()
    {
        return layout;
    }

    public void SetLayout(Pen2 value)
    {
        layout = value;
    }

    public Paragraph2 GetStyle()
    {
        return style;
    }

    public void SetStyle(Paragraph2 value)
    {
        style = value;
    }

    public Alignment GetAlignment()
    {
        return alignment;
    }

    public void SetAlignment(Alignment value)
    {
        alignment = value;
    }

    /// <summary>
    /// True only for Alignment.Right; every other alignment value gives false.
    /// </summary>
    internal bool IsRightAligned()
    {
        return alignment == Alignment.Right;
    }

}

internal sealed class LayoutBuilder
{
    private readonly BinaryPacketReader reader;

    /// <summary>
    /// Stays null until BuildComposer runs.
    /// </summary>
    private LazyEntryTable table;

    public LayoutBuilder(BinaryPacketReader reader)
    {
        this.reader = reader;
    }

    internal BinaryPacketReader GetSurface()
    {
        return reader;
    }

    /// <summary>
    /// Needs BuildComposer to have run first, because table is only assigned there and the call on
    /// it would fail while it is null.
    /// </summary>
    public IEnumerable<FontBase2> GetRuns()
    {
        return table.Entries();
    }

    public void BuildComposer()
    {
        // The table is created before ReadOffsets is called and is given this builder, so it can
        // reach the same reader later through GetSurface.
        table = new LazyEntryTable(this);
        table.ReadOffsets(GetSurface());
    }
}

internal sealed class SelectionElement : SelectionBase
{
    private bool multiSelect;

    public bool GetSelectable()
    {
        return nks();
    }

    public void SetSelectable(bool value)
    {
        nkt(value);
    }

    public bool GetMultiSelect()
    {
        return multiSelect;
    }

    public void SetMultiSelect(bool value)
    {
        // Returning early on an unchanged value means the style flag is only added or removed when
        // the setting actually changes.
        if(multiSelect == value)
        {
            return;
        }

        multiSelect = value;
        if(multiSelect)
        {
            __naa2aeec451058e9645bbe96a(__n39d961423646d7007599e96b() | ControlStyle.MultiSelect);
        }
        else
        {
            __naa2aeec451058e9645bbe96a(__n39d961423646d7007599e96b() - 2097152);
        }
    }

    internal override void DrawContent()
    {
        base.DrawContent();
        // When this lookup gives a non-null result, it draws the content instead, and the list box
        // rows are not drawn by this method.
        if(slw().nad() != null)
        {
            __nbd3c38190abe05eacd06bcb7().hyf().aonl(hug().alrb(), slf());
        }
        else
        {
            RectangleF bounds = __ncd8b60f1f1acdb291f0365f7();
            // The rows are drawn in the new page's own coordinates, so the bounds start at the
            // origin here; the field's real location is applied only when the page is placed at
            // the end.
            bounds.Location = PointF.Empty;
            MeasuredText font = slq();
            // Falls back to the document's default font when none is set, which differs from
            // Paint, where Times Roman at 12 points is used.
            if(font == null)
            {
                font = PdfDocument2.GetDefaultFont();
            }

            RenderState2 state = new RenderState2(bounds, sly(), sma(), slz(), slt(), slo(), slv(), nky());
            PdfPage3 page = new PdfPage3(bounds.Size);
            // With more than one selected row, all of them are highlighted; for example, selected
            // indices {1, 3} highlight rows 1 and 3. Otherwise only GetSelectedIndex is wrapped in
            // a one-element array, so a single selection {2} becomes [2].
            if(GetSelectedIndices().Length > 1)
            {
                BorderPainter.DrawHighlightedRows(page.GetOrCreateWriter(), state, GetItems(), GetSelectedIndices(), font, smb());
            }
            else
            {
                BorderPainter.DrawHighlightedRows(page.GetOrCreateWriter(), state, GetItems(), new int[]
                {
                    GetSelectedIndex()
                }, font, smb());
            }

            // Places the finished page at the field's original location, at the same size it was
            // drawn.
            __nbd3c38190abe05eacd06bcb7().hyf().aonl(page, __ncd8b60f1f1acdb291f0365f7().Location, bounds.Size);
        }
    }

    protected override void ApplyComboStyle()
    {
        base.ApplyComboStyle();
    }

    /// <summary>
    /// Unlike DrawContent, this path always highlights only the single GetSelectedIndex row, even
    /// when multiple selection is on.
    /// </summary>
    protected override void Paint(PdfPage3 page)
    {
        base.Paint(page);
        // The state covers a rectangle from the origin with the size given by slg(), matching the
        // page that is passed in.
        RenderState2 state = new RenderState2(new RectangleF(PointF.Empty, slg()), sly(), sma(), slz(), slt(), slo(), slv(), nky());
        MeasuredText font = slq();
        if(font == null)
        {
            font = new StandardFontMetrics(Standard14Font.TimesRoman, 12f);
        }

        BorderPainter.DrawHighlightedRows(page.GetOrCreateWriter(), state, GetItems(), new int[]
        {
            GetSelectedIndex()
        }, font, smb());
    }
}

internal sealed class TransformVisitor : HandlerRegistry
{
    /// <summary>
    /// Reads the top value and pushes it twice, which leaves the same value duplicated; for
    /// example, a stack holding a, b ends up holding a, b, b.
    /// </summary>
    public override void Apply(ObjectParser parser)
    {
        object value = parser.GetSink().rjl();
        parser.GetSink().rjk(value);
        parser.GetSink().rjk(value);
    }
}
