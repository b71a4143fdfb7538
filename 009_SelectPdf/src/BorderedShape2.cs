/*
 * Builds and applies the appearance for a bordered annotation, drawn as a rectangle or, when a
 * particular dictionary key is present, as an ellipse or cloud outline. Draw is the entry point:
 * it clamps to the page and regenerates the appearance through CreateAppearance when locked, asked
 * by the renderer, or dirty. It then either paints the result onto the owner canvas or stores it
 * as the annotation's appearance entry. GetLineStyle collapses the dictionary's dash array but
 * first saves an untouched copy, which AdjustBounds turns into the pen's dash pattern.
 * dashArrayCopied guards that copy for one drawing pass.
 */
using System;
using System.Collections.Generic;
using System.Drawing;

internal sealed class BorderedShape2 : Annotation3 {
    private DocumentWriter2 writer;
    /// <summary>
    /// Copy of the dash array taken before ReadBorder rewrites it; AdjustBounds reads the pen
    /// pattern from it, so a GetLineStyle call must come first.
    /// </summary>
    private ObjectArray2 originalDashArray;
    /// <summary>
    /// True once originalDashArray has been copied in the current pass; Draw clears it at the end.
    /// </summary>
    private bool dashArrayCopied;
    /// <summary>
    /// Updated in place by ReadBorder, so border keys missing from the dictionary keep their
    /// earlier values.
    /// </summary>
    private AnnotationBorder border = new AnnotationBorder();

    /// <summary>
    /// A null text throws before the dictionary or writer is used.
    /// </summary>
    internal BorderedShape2(PropertyBag3 dictionary, DocumentWriter2 writer, RectangleF bounds, string text) : base(dictionary, writer) {
        if (text == null) {
            throw new ArgumentNullException(StringResolver.Decode(-75578878));
        }
        rqx(dictionary);
        this.writer = writer;
        __n7baff8b3f8efde746a3d1825(text);
    }

    /// <summary>
    /// Created on the first call and cached in alnf, so later calls return the same instance; the
    /// true flag is the only difference from BuildStrokeBrush.
    /// </summary>
    public SelectionSet BuildFillBrush() {
        if (alnf == null) {
            alnf = new SelectionSet(GetOwner(), GetProperties(), true);
        }
        return alnf;
    }

    public SelectionSet BuildStrokeBrush() {
        if (alng == null) {
            alng = new SelectionSet(GetOwner(), GetProperties(), false);
        }
        return alng;
    }

    /// <summary>
    /// Rereads the border on every call and writes it back wrapped under the same key, so each call
    /// also runs ReadBorder's dash rewrite; CreateAppearance calls it several times per pass.
    /// </summary>
    public AnnotationBorder GetLineStyle() {
        border = ReadBorder();
        GetProperties().SetWrapped(StringResolver.Decode(-75575025), border);
        return border;
    }

    /// <summary>
    /// Replaces the whole border and stores it, leaving originalDashArray as it was.
    /// </summary>
    public void SetLineStyle(AnnotationBorder value) {
        border = value;
        GetProperties().SetWrapped(StringResolver.Decode(-75575025), border);
    }

    private AnnotationBorder ReadBorder() {
        if (GetProperties().ContainsKey2(StringResolver.Decode(-75575025))) {
            PropertyBag3 borderDict = writer.WriteObject(GetProperties().GetValue(StringResolver.Decode(-75575025))) as PropertyBag3;
            if (borderDict.ContainsKey2(StringResolver.Decode(-75685414))) {
                border.SetWidth((borderDict.GetValue(StringResolver.Decode(-75685414)) as NumericValue).IntValue());
            }
            if (borderDict.ContainsKey2(StringResolver.Decode(-75685778))) {
                PdfName styleName = borderDict.GetValue(StringResolver.Decode(-75685778)) as PdfName;
                border.SetStyle(ParseStyle(styleName.GetName().ToString()));
            }
            if (borderDict.ContainsKey2(StringResolver.Decode(-75684883))) {
                ObjectArray2 dashArray = borderDict.GetValue(StringResolver.Decode(-75684883)) as ObjectArray2;
                // Copy only on the first read of a pass; after the rewrite below, later reads see
                // the collapsed array instead of the original.
                if (!dashArrayCopied) {
                    originalDashArray = dashArray.CopyFor(GetResolver()) as ObjectArray2;
                    dashArrayCopied = true;
                }
                // The array keeps its first two entries (a lone length is repeated), e.g. [3 2]
                // stays [3 2], so a later pass copies the same pattern.
                int dashLength = (dashArray[0] as NumericValue).IntValue();
                int gapLength = dashArray.GetCount() > 1 ? (dashArray[1] as NumericValue).IntValue() : dashLength;
                dashArray.Clear();
                dashArray.Insert(0, new NumericValue(dashLength));
                dashArray.Insert(1, new NumericValue(gapLength));
                border.SetDashLength(dashLength);
            }
        }
        return border;
    }

    private BorderStyle2 ParseStyle(string name) {
        // Unknown names fall back to Solid because the default is set before any comparison.
        BorderStyle2 style = BorderStyle2.Solid;
        if (name == StringResolver.Decode(-75685778)) {
            style = BorderStyle2.Solid;
        } else if (name == StringResolver.Decode(-75684883)) {
            style = BorderStyle2.Dashed;
        } else if (name == StringResolver.Decode(-75685317)) {
            style = BorderStyle2.Beveled;
        } else if (name == StringResolver.Decode(-75685020)) {
            style = BorderStyle2.Inset;
        } else if (name == StringResolver.Decode(-75685872)) {
            style = BorderStyle2.Underline;
        }
        return style;
    }

    protected override void Draw() {
        ClampToPage();
        // Regeneration runs when locked, when the renderer's rwh() is set, or when dirty;
        // CreateAppearance still yields null unless IsDirty() holds.
        if (IsLocked() || (GetOwner().GetRenderer().rwh() || IsDirty())) {
            PdfPage3 appearance = CreateAppearance();
            // Locked or rwh() paints straight onto the owner, which must be a DocumentCanvas for
            // the cast; otherwise a new appearance is added to Children and referenced from the
            // appearance entry.
            if (IsLocked() || GetOwner().GetRenderer().rwh()) {
                ApplyAppearance((DocumentCanvas)GetOwner(), appearance);
            } else if (appearance != null) {
                Children().alrb(appearance);
                GetProperties().SetEntry(StringResolver.Decode(-75574937), new ValueReference(Children()));
            }
        }
        // DrawContent runs whether or not a new appearance was produced.
        if (IsVisible()) {
            DrawContent();
        }
        // Reset so the next pass copies the dash array again on its first read.
        dashArrayCopied = false;
    }

    /// <summary>
    /// Handles three cases: an existing appearance entry with no new appearance, no entry and no
    /// appearance, or a supplied appearance; each ends in DrawSelf with the flag returned by rre.
    /// </summary>
    private void ApplyAppearance(DocumentCanvas canvas, PdfPage3 appearance) {
        if (GetProperties().ContainsKey2(StringResolver.Decode(-75574937)) && appearance == null) {
            PropertyBag3 appearanceDict = DocumentWriter2.UnwrapIndirect(GetProperties().GetValue(StringResolver.Decode(-75574937))) as PropertyBag3;
            if (appearanceDict == null) {
                return;
            }
            // A nested stream is wrapped and drawn as is; when the nested value is missing or not
            // a dictionary, a fresh appearance is built instead.
            appearanceDict = DocumentWriter2.UnwrapIndirect(appearanceDict.GetValue(StringResolver.Decode(-75685673))) as PropertyBag3;
            if (appearanceDict != null) {
                PdfStream2 stream = appearanceDict as PdfStream2;
                if (stream == null) {
                    return;
                }
                appearance = new PdfPage3(stream);
                bool changed = rre(appearanceDict);
                DrawSelf(appearance, changed);
                return;
            }
            // rre(true) runs before CreateAppearance, which returns null unless IsDirty() holds; a
            // null result draws nothing.
            rre(true);
            appearance = CreateAppearance();
            if (appearance != null) {
                bool changed = rre((PropertyBag3)appearance.aelt);
                DrawSelf(appearance, changed);
            }
        } else if (!GetProperties().ContainsKey2(StringResolver.Decode(-75574937)) && appearance == null) {
            rre(true);
            appearance = CreateAppearance();
            if (appearance != null) {
                bool changed = rre((PropertyBag3)appearance.aelt);
                DrawSelf(appearance, changed);
            }
        } else {
            bool changed = rre((PropertyBag3)appearance.aelt);
            DrawSelf(appearance, changed);
        }
    }

    /// <summary>
    /// Returns null when not dirty. Worked case: width 2 on a 100 by 50 box with no array under the
    /// inset key gives halfWidth 1, and AdjustBounds sets Y to 1 and height to 48. The rectangle is
    /// then drawn at X 1 with width 98.
    /// </summary>
    private PdfPage3 CreateAppearance() {
        if (!IsDirty()) {
            return null;
        }
        RenderState2 state = new RenderState2();
        float halfWidth = GetLineStyle().GetWidth() / 2f;
        Pen2 pen = new Pen2(FillColor(), (float)GetLineStyle().GetWidth());
        CloneableNode brush = null;
        // The box starts at the origin with the annotation's size, so all later coordinates are
        // local to it.
        RectangleF bounds = new RectangleF(0f, 0f, __ncce2382315a208291b92788f().Width, __ncce2382315a208291b92788f().Height);
        PdfPage3 appearance = new PdfPage3(bounds);
        rra((PropertyBag3)appearance.aelt);
        // The same key that selects the ellipse path also turns off autoStart.
        if (GetProperties().ContainsKey2(StringResolver.Decode(-75519971))) {
            appearance.autoStart = false;
        }
        PageCanvas canvas = appearance.GetOrCreateWriter();
        // A brush exists only when aivr() is nonzero; otherwise the current brush stays null.
        if (StrokeColor().aivr() != 0) {
            brush = new ColorStyle(StrokeColor());
        }
        // The pen is set only for a positive width, so a zero-width border gets no stroke layout.
        if (GetLineStyle().GetWidth() > 0f) {
            state.SetLayout(pen);
        }
        state.SetPrevious(new ColorStyle(FillColor()));
        state.SetCurrent(brush);
        state.SetDepth(GetLineStyle().GetWidth());
        RectangleF inner = AdjustBounds(pen, bounds, halfWidth);
        // Opacity below 1 is bracketed by PushState and PopState, so the value written by
        // WriteFontSize does not carry past this drawing.
        if (Opacity() < 1f) {
            canvas.PushState();
            canvas.WriteFontSize(Opacity());
        }
        if (GetProperties().ContainsKey2(StringResolver.Decode(-75519971))) {
            DrawEllipse(inner, halfWidth, canvas, state);
        } else {
            // X shifts by halfWidth and the width shrinks by the full line width, so the centered
            // stroke stays inside the box.
            BorderPainter.DrawPatternRect(canvas, state, inner.X + halfWidth, inner.Y, inner.Width - GetLineStyle().GetWidth(), inner.Height);
        }
        if (Opacity() < 1f) {
            canvas.PopState();
        }
        return appearance;
    }

    /// <summary>
    /// The first number under that key sets intensity; a positive value draws a cloud outline, and
    /// anything else draws a plain pattern rectangle in flipped Y.
    /// </summary>
    private void DrawEllipse(RectangleF bounds, float halfWidth, PageCanvas canvas, RenderState2 state) {
        float intensity = 0f;
        if (GetProperties().ContainsKey2(StringResolver.Decode(-75575528))) {
            ObjectArray2 values = DocumentWriter2.UnwrapIndirect(GetProperties().GetEntries()[new PdfName(StringResolver.Decode(-75575528))]) as ObjectArray2;
            if (values != null) {
                intensity = (values.GetChildren()[0] as NumericValue).FloatValue();
            }
        }
        if (intensity > 0f) {
            // Y is negated so the outline lies in the same flipped space as the fallback call
            // below.
            RectangleF rect = new RectangleF(bounds.X + halfWidth, -bounds.Y - bounds.Height, bounds.Width - GetLineStyle().GetWidth(), bounds.Height);
            List<PointF> starts = new List<PointF>();
            List<PointF> corners = new List<PointF>();
            List<PointF> ends = new List<PointF>();
            List<PointF> outline = new List<PointF>();
            // Each quadratic curve runs from one side midpoint to the next with a corner as
            // control, e.g. right middle through (Right, Bottom) to bottom middle. AddCurve emits
            // five points per curve, twenty in all, and each curve's start repeats the previous
            // end.
            corners.Add(new PointF(rect.Right, rect.Bottom));
            corners.Add(new PointF(rect.Left, rect.Bottom));
            corners.Add(new PointF(rect.Left, rect.Top));
            corners.Add(new PointF(rect.Right, rect.Top));
            starts.Add(new PointF(rect.Right, rect.Top + rect.Height / 2f));
            starts.Add(new PointF(rect.Left + rect.Width / 2f, rect.Bottom));
            starts.Add(new PointF(rect.Left, rect.Top + rect.Height / 2f));
            starts.Add(new PointF(rect.Left + rect.Width / 2f, rect.Top));
            ends.Add(new PointF(rect.Left + rect.Width / 2f, rect.Bottom));
            ends.Add(new PointF(rect.Left, rect.Top + rect.Height / 2f));
            ends.Add(new PointF(rect.Left + rect.Width / 2f, rect.Top));
            ends.Add(new PointF(rect.Right, rect.Top + rect.Height / 2f));
            for (int i = 0; i < corners.Count; i++) {
                AddCurve(starts[i], corners[i], ends[i], outline);
            }
            BuildOutline(canvas, state.GetCurrent(), state.GetLayout(), intensity, 0.833f, outline.ToArray(), false);
            return;
        }
        // Negated Y and negative height draw the rectangle in the same flipped space.
        BorderPainter.DrawPatternRect(canvas, state, bounds.X + halfWidth, -bounds.Y, bounds.Width - GetLineStyle().GetWidth(), -bounds.Height);
    }

    /// <summary>
    /// Applies a dash pattern from originalDashArray, so GetLineStyle must already have run in this
    /// pass; it then insets the box.
    /// </summary>
    private RectangleF AdjustBounds(Pen2 pen, RectangleF bounds, float halfWidth) {
        if (GetProperties().ContainsKey2(StringResolver.Decode(-75575025))) {
            PropertyBag3 borderDict = DocumentWriter2.UnwrapIndirect(GetProperties().GetValue(StringResolver.Decode(-75575025))) as PropertyBag3;
            if (borderDict != null && borderDict.ContainsKey2(StringResolver.Decode(-75684883))) {
                ObjectArray2 dashes = originalDashArray;
                float[] pattern = new float[dashes.GetCount()];
                for (int i = 0; i < dashes.GetCount(); i++) {
                    pattern[i] = (dashes.GetChildren()[i] as NumericValue).FloatValue();
                }
                pen.DashStyle(DashKind.Dash);
                pen.DashPattern(pattern);
            }
        }
        // With numbers l, t, r, b, width 2 and a 100 by 50 box, the result is X=l, Y=1+t,
        // Width=100-l-r, Height=50-2-t-b; all 5 gives 5, 6, 90, 38. The array needs at least four
        // numeric entries.
        if (!alna && GetProperties().GetValue(StringResolver.Decode(-75575528)) != null) {
            ObjectArray2 differences = DocumentWriter2.UnwrapIndirect(GetProperties().GetValue(StringResolver.Decode(-75575528))) as ObjectArray2;
            if (differences != null) {
                NumericValue left = differences.GetChildren()[0] as NumericValue;
                NumericValue top = differences.GetChildren()[1] as NumericValue;
                NumericValue right = differences.GetChildren()[2] as NumericValue;
                NumericValue bottom = differences.GetChildren()[3] as NumericValue;
                bounds.X = bounds.X + left.FloatValue();
                bounds.Y = bounds.Y + halfWidth + top.FloatValue();
                bounds.Width = bounds.Width - (left.FloatValue() + right.FloatValue());
                bounds.Height = bounds.Height - GetLineStyle().GetWidth();
                bounds.Height = bounds.Height - (top.FloatValue() + bottom.FloatValue());
            }
        } else {
            // When alna is set or the key is absent, only the half-width top inset applies, and
            // the height is the annotation height minus the full width.
            bounds.Y = bounds.Y + halfWidth;
            bounds.Height = __ncce2382315a208291b92788f().Height - GetLineStyle().GetWidth();
        }
        return bounds;
    }

    /// <summary>
    /// Emits start, the subdivision points, then end, with no link to neighbouring curves.
    /// </summary>
    private void AddCurve(PointF start, PointF control, PointF end, List<PointF> points) {
        points.Add(start);
        Subdivide(start, control, end, 0, points);
        points.Add(end);
    }

    /// <summary>
    /// Splits at the halfway point, de Casteljau style, so middle lies on the curve; recursing to
    /// depth 2 adds the points at t = 0.25, 0.5 and 0.75, in order.
    /// </summary>
    private void Subdivide(PointF start, PointF control, PointF end, int depth, List<PointF> points) {
        if (depth < 2) {
            PointF first = Midpoint(start, control);
            PointF second = Midpoint(control, end);
            PointF middle = Midpoint(first, second);
            depth++;
            Subdivide(start, first, middle, depth, points);
            points.Add(middle);
            Subdivide(middle, second, end, depth, points);
        }
    }

    private PointF Midpoint(PointF first, PointF second) {
        return new PointF((first.X + second.X) / 2f, (first.Y + second.Y) / 2f);
    }
}
