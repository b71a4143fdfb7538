/*
 * Builds the appearance stream for a bordered shape annotation from the border entry kept in its
 * property bag. ReadBorder parses width, style and dash array into a reused AnnotationBorder, and
 * GetFillStyle writes that border back to the bag on every call. Draw runs CreateAppearance, which
 * sizes a pen and an inset rectangle and then paints either an effect outline or a plain pattern
 * fill, with opacity applied inside a pushed state. The page it builds is then drawn straight onto
 * the owner canvas, or added to Children and stored as a reference in the bag. dashPatternCopied
 * stays set once the dash array is captured, so later cycles keep the original pattern.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;

internal sealed class ShapeBorderPainter : Annotation3
{
    private DocumentWriter2 writer;
    /// <summary>
    /// Set by ReadBorder from the dash array as it was before ReadBorder rewrote it; AdjustBounds
    /// turns it into the pen's dash pattern, so GetFillStyle has to run before AdjustBounds.
    /// </summary>
    private ObjectArray2 dashPattern;
    private bool dashPatternCopied;
    /// <summary>
    /// Reused across calls: ReadBorder changes this instance's fields rather than making a new one.
    /// </summary>
    private AnnotationBorder border = new AnnotationBorder();

    internal ShapeBorderPainter(PropertyBag3 properties, DocumentWriter2 documentWriter, RectangleF bounds, string text)
        : base(properties, documentWriter)
    {
        if (text == null)
        {
            // The writer is stored only after rqx, and ReadBorder dereferences it, so no border
            // read may happen earlier in construction.
            throw new ArgumentNullException(StringResolver.Decode(-75578878));
        }
        rqx(properties);
        writer = documentWriter;
        __n7baff8b3f8efde746a3d1825(text);
    }

    /// <summary>
    /// Created on the first call and cached; the primary brush passes true and the secondary brush
    /// passes false to the same constructor.
    /// </summary>
    public SelectionSet GetPrimaryBrush()
    {
        if (alnf == null)
        {
            alnf = new SelectionSet(GetOwner(), GetProperties(), true);
        }
        return alnf;
    }

    public SelectionSet GetSecondaryBrush()
    {
        if (alng == null)
        {
            alng = new SelectionSet(GetOwner(), GetProperties(), false);
        }
        return alng;
    }

    /// <summary>
    /// This is not a plain getter: each call parses the bag again and writes the result back under
    /// the border key, and CreateAppearance calls it several times.
    /// </summary>
    public AnnotationBorder GetFillStyle()
    {
        border = ReadBorder();
        GetProperties().SetWrapped(StringResolver.Decode(-75575025), border);
        return border;
    }

    public void SetFillStyle(AnnotationBorder value)
    {
        border = value;
        GetProperties().SetWrapped(StringResolver.Decode(-75575025), border);
    }

    /// <summary>
    /// With no border entry, the current border comes back unchanged. Otherwise a dash array such
    /// as [3, 5] is overwritten in place as [3, 3], and the dash length becomes 3.
    /// </summary>
    private AnnotationBorder ReadBorder()
    {
        if (GetProperties().ContainsKey2(StringResolver.Decode(-75575025)))
        {
            PropertyBag3 borderEntries = writer.WriteObject(GetProperties().GetValue(StringResolver.Decode(-75575025))) as PropertyBag3;
            if (borderEntries.ContainsKey2(StringResolver.Decode(-75685414)))
            {
                border.SetWidth((borderEntries.GetValue(StringResolver.Decode(-75685414)) as NumericValue).IntValue());
            }
            if (borderEntries.ContainsKey2(StringResolver.Decode(-75685778)))
            {
                PdfName styleName = borderEntries.GetValue(StringResolver.Decode(-75685778)) as PdfName;
                border.SetStyle(ParseBorderStyle(styleName.GetName().ToString()));
            }
            if (borderEntries.ContainsKey2(StringResolver.Decode(-75684883)))
            {
                ObjectArray2 dashes = borderEntries.GetValue(StringResolver.Decode(-75684883)) as ObjectArray2;
                // GetFillStyle runs several times per draw, so a later read would only see the
                // already-rewritten pair; the flag ensures CopyFor runs once, on the first read of
                // the dash array.
                if (!dashPatternCopied)
                {
                    dashPattern = dashes.CopyFor(GetResolver()) as ObjectArray2;
                    dashPatternCopied = true;
                }
                int dashLength = (dashes[0] as NumericValue).IntValue();
                dashes.Clear();
                dashes.Insert(0, new NumericValue(dashLength));
                dashes.Insert(1, new NumericValue(dashLength));
                border.SetDashLength(dashLength);
            }
        }
        return border;
    }

    /// <summary>
    /// Any name that matches none of the compared names, including an unknown one, gives Solid.
    /// </summary>
    private BorderStyle2 ParseBorderStyle(string name)
    {
        BorderStyle2 style = BorderStyle2.Solid;
        if (name == StringResolver.Decode(-75685778))
        {
            style = BorderStyle2.Solid;
        }
        else if (name == StringResolver.Decode(-75684883))
        {
            style = BorderStyle2.Dashed;
        }
        else if (name == StringResolver.Decode(-75685317))
        {
            style = BorderStyle2.Beveled;
        }
        else if (name == StringResolver.Decode(-75685020))
        {
            style = BorderStyle2.Inset;
        }
        else if (name == StringResolver.Decode(-75685872))
        {
            style = BorderStyle2.Underline;
        }
        return style;
    }

    protected override void Draw()
    {
        ClampToPage();
        // An appearance is built when the annotation is locked, when the owner's flag is set, or
        // when it is dirty. CreateAppearance itself still returns null unless the annotation is
        // dirty.
        if (IsLocked() || (GetOwner().zfs().rwh() || IsDirty()))
        {
            PdfPage3 appearance = CreateAppearance();
            // When the owner's flag is set or the annotation is locked, the page is drawn straight
            // onto the owner canvas. Otherwise a non-null page is added to Children, and a
            // reference to Children is stored in the bag.
            if (IsLocked() || GetOwner().zfs().rwh())
            {
                ApplyAppearance((DocumentCanvas)GetOwner(), appearance);
            }
            else if (appearance != null)
            {
                Children().alrb(appearance);
                GetProperties().SetEntry(StringResolver.Decode(-75574937), new ValueReference((ISource)Children()));
            }
        }
        if (IsVisible())
        {
            DrawContent();
        }
    }

    /// <summary>
    /// Covers four cases: a stored appearance entry with no page, no entry and no page, no entry
    /// with a page, and an entry with a page. Each path ends in DrawSelf, with the flag returned by
    /// rre.
    /// </summary>
    private void ApplyAppearance(DocumentCanvas canvas, PdfPage3 page)
    {
        if (GetProperties().ContainsKey2(StringResolver.Decode(-75574937)) && page == null)
        {
            PropertyBag3 appearances = DocumentWriter2.UnwrapIndirect(GetProperties().GetValue(StringResolver.Decode(-75574937))) as PropertyBag3;
            if (appearances == null)
            {
                return;
            }
            // If the normal sub-entry is a property bag but not a stream, nothing is drawn. If it
            // is absent, the appearance is regenerated below.
            PropertyBag3 normal = DocumentWriter2.UnwrapIndirect(appearances.GetValue(StringResolver.Decode(-75685673))) as PropertyBag3;
            if (normal != null)
            {
                PdfStream2 stream = normal as PdfStream2;
                if (stream == null)
                {
                    return;
                }
                page = new PdfPage3(stream);
                bool changed = rre(normal);
                DrawSelf(page, changed);
                return;
            }
            // When there is no usable sub-entry, rre is called with true and CreateAppearance
            // builds a page; that page can be null if the annotation is not dirty.
            rre(true);
            page = CreateAppearance();
            if (page != null)
            {
                bool changed = rre((PropertyBag3)page.aelt);
                DrawSelf(page, changed);
            }
        }
        else if (!GetProperties().ContainsKey2(StringResolver.Decode(-75574937)) && page == null)
        {
            rre(true);
            page = CreateAppearance();
            if (page != null)
            {
                bool changed = rre((PropertyBag3)page.aelt);
                DrawSelf(page, changed);
            }
        }
        else
        {
            if (!GetProperties().ContainsKey2(StringResolver.Decode(-75574937)) && page != null)
            {
                bool changed = rre((PropertyBag3)page.aelt);
                DrawSelf(page, changed);
                return;
            }
            if (GetProperties().ContainsKey2(StringResolver.Decode(-75574937)) && page != null)
            {
                bool changed = rre((PropertyBag3)page.aelt);
                DrawSelf(page, changed);
            }
        }
    }

    private PdfPage3 CreateAppearance()
    {
        // A page is built only for a dirty annotation; in every other case this returns null, and
        // callers check for that.
        if (IsDirty())
        {
            RenderState2 state = new RenderState2();
            PageCanvas canvas;
            PdfPage3 page;
            // The first GetFillStyle call also fills dashPattern, which AdjustBounds later reads.
            // Example: a width of 4 gives halfWidth 2.
            float halfWidth = GetFillStyle().GetWidth() / 2f;
            Pen2 pen = new Pen2(FillColor(), (float)GetFillStyle().GetWidth());
            CloneableNode strokeBrush = null;
            RectangleF bounds = new RectangleF(0f, 0f, __ncce2382315a208291b92788f().Width, __ncce2382315a208291b92788f().Height);
            page = new PdfPage3(bounds);
            rra((PropertyBag3)page.aelt);
            // When the effect entry is present, autoStart is turned off on the page, and the
            // effect path draws the border further down.
            if (GetProperties().ContainsKey2(StringResolver.Decode(-75519971)))
            {
                page.autoStart = false;
            }
            canvas = page.GetOrCreateWriter();
            // The stroke brush stays null unless StrokeColor().aivr() is non-zero.
            if (StrokeColor().aivr() != 0)
            {
                strokeBrush = new ColorStyle(StrokeColor());
            }
            // A zero-width border leaves the layout unset, so no pen reaches the render state.
            if (GetFillStyle().GetWidth() > 0)
            {
                state.SetLayout(pen);
            }
            state.SetPrevious(new ColorStyle(FillColor()));
            state.SetCurrent(strokeBrush);
            RectangleF rect = AdjustBounds(pen, bounds, halfWidth);
            // The opacity value is written between PushState and PopState, so it does not affect
            // anything drawn after this annotation.
            if (Opacity() < 1f)
            {
                canvas.PushState();
                canvas.WriteFontSize(Opacity());
            }
            if (GetProperties().ContainsKey2(StringResolver.Decode(-75519971)))
            {
                DrawEffectBorder(rect, halfWidth, canvas, state);
            }
            else
            {
                // Example: bounds of 100×50 with a width of 4 and no inset entry become rect (0,
                // 2, 100, 46), filled at x 2, y 2, width 96, height 46.
                BorderPainter.DrawPatternRectFill(canvas, state, rect.X + halfWidth, rect.Y, rect.Width - GetFillStyle().GetWidth(), rect.Height);
            }
            if (Opacity() < 1f)
            {
                canvas.PopState();
            }
            return page;
        }
        return null;
    }

    /// <summary>
    /// The intensity comes from the first element of the same array AdjustBounds reads as four edge
    /// insets.
    /// </summary>
    private void DrawEffectBorder(RectangleF rect, float halfWidth, PageCanvas canvas, RenderState2 state)
    {
        GraphicsPath path = new GraphicsPath();
        RectangleF inner = new RectangleF(rect.X + halfWidth, rect.Y, rect.Width - GetFillStyle().GetWidth(), rect.Height);
        path.AddRectangle(inner);
        PointF[] points = path.PathPoints;
        path.Dispose();
        float intensity = 0f;
        if (GetProperties().ContainsKey2(StringResolver.Decode(-75575528)))
        {
            ObjectArray2 differences = DocumentWriter2.UnwrapIndirect(GetProperties().GetEntries()[new PdfName(StringResolver.Decode(-75575528))]) as ObjectArray2;
            if (differences != null)
            {
                intensity = (differences.GetChildren()[0] as NumericValue).FloatValue();
            }
        }
        // A positive intensity draws the outline through the rectangle's path points. A zero or
        // missing intensity falls back to the same plain fill used when there is no effect.
        if (intensity > 0f)
        {
            BuildOutline(canvas, state.GetCurrent(), state.GetLayout(), intensity, 0.833f, points, true);
            return;
        }
        BorderPainter.DrawPatternRectFill(canvas, state, rect.X + halfWidth, rect.Y, rect.Width - GetFillStyle().GetWidth(), rect.Height);
    }

    /// <summary>
    /// Two jobs: it applies the dash pattern to the pen, and it shrinks the bounds by the border
    /// width and any insets.
    /// </summary>
    private RectangleF AdjustBounds(Pen2 pen, RectangleF bounds, float halfWidth)
    {
        if (GetProperties().ContainsKey2(StringResolver.Decode(-75575025)))
        {
            PropertyBag3 borderEntries = DocumentWriter2.UnwrapIndirect(GetProperties().GetValue(StringResolver.Decode(-75575025))) as PropertyBag3;
            if (borderEntries != null && borderEntries.ContainsKey2(StringResolver.Decode(-75684883)))
            {
                // dashPattern is read without a null check, so it depends on ReadBorder having run
                // during this draw.
                ObjectArray2 dashes = dashPattern;
                float[] pattern = new float[dashes.GetCount()];
                for (int i = 0; i < dashes.GetCount(); i++)
                {
                    pattern[i] = (dashes.GetChildren()[i] as NumericValue).FloatValue();
                }
                pen.DashStyle(DashKind.Dash);
                pen.DashPattern(pattern);
            }
        }
        // Example: with insets [1, 2, 3, 4], halfWidth 2, width 4 and bounds 100×50, the result is
        // X 1, Y 4, Width 94, Height 50 − 4 − 8 = 38. If the entry exists but is not an array, the
        // bounds come back unchanged.
        if (!alna && GetProperties().GetValue(StringResolver.Decode(-75575528)) != null)
        {
            ObjectArray2 differences = GetProperties().GetValue(StringResolver.Decode(-75575528)) as ObjectArray2;
            if (differences != null)
            {
                NumericValue left = differences.GetChildren()[0] as NumericValue;
                NumericValue top = differences.GetChildren()[1] as NumericValue;
                NumericValue right = differences.GetChildren()[2] as NumericValue;
                NumericValue bottom = differences.GetChildren()[3] as NumericValue;
                bounds.X = bounds.X + left.FloatValue();
                bounds.Y = bounds.Y + halfWidth + top.FloatValue();
                bounds.Width = bounds.Width - 2f * right.FloatValue();
                bounds.Height = bounds.Height - GetFillStyle().GetWidth();
                bounds.Height = bounds.Height - 2f * bottom.FloatValue();
            }
        }
        else
        {
            // Used when alna is set or there is no inset entry: only a top offset of halfWidth is
            // applied, and the height is taken again from the full size minus the width.
            bounds.Y = bounds.Y + halfWidth;
            bounds.Height = __ncce2382315a208291b92788f().Height - GetFillStyle().GetWidth();
        }
        return bounds;
    }
}
