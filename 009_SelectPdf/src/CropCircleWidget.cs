/*
 * Draws a round form widget whose bounds are squared on construction, with a beveled or flat
 * background and a filled dot, and records an appearance entry each time it is written. DrawFrame
 * computes the radius and picks the border look from the container's palette. DrawContent draws
 * the background on the owner's renderer, then draws the dot either there or on a body entry found
 * by resourceKey, depending on the container's override flag. WriteTo always refreshes the entry
 * before the base class writes, so the entry follows the alternate flag as it stands at write
 * time.
 */
using System;
using System.Drawing;

internal sealed class CropCircleWidget : FormWidget2, IWidget {
    private string resourceKey;
    private TabContainer container;
    private bool alternate;

    public CropCircleWidget(PdfPage2 page, TabContainer e, RectangleF htmlrect, string attribute)
            : base(page, (PdfObject)e, ToSquare(htmlrect)) {
        resourceKey = attribute;
        container = e;
    }
    
    /// <summary>
    /// Keeps the top-left corner and uses the shorter side for both sides; a 20 by 12 rectangle at
    /// (5, 7) becomes 12 by 12 at (5, 7).
    /// </summary>
    private static RectangleF ToSquare(RectangleF htmlrect) {
        float size = Math.Min(htmlrect.Width, htmlrect.Height);
        return new RectangleF(htmlrect.X, htmlrect.Y, size, size);
    }

    [System.Runtime.CompilerServices.SpecialName]
    public bool IsAlternate() {
        return alternate;
    }

    public void SetAlternate(bool value) {
        alternate = value;
    }

    [System.Runtime.CompilerServices.SpecialName]
    public string ResourceKey() {
        return resourceKey;
    }

    [System.Runtime.CompilerServices.SpecialName]
    public RectangleF GetBounds() {
        return (RectangleF)Bounds();
    }

    [System.Runtime.CompilerServices.SpecialName]
    public void SetBounds(RectangleF region) {
        Bounds(region);
    }

    private TabContainer GetContainer() {
        return container;
    }

    private ColorPalette2 GetPalette() {
        return container.PaintStyle();
    }

    public override void WriteTo(CompressingWriter g) {
        UpdateAppearanceState();
        base.WriteTo(g);
    }

    [System.Runtime.CompilerServices.SpecialName]
    public override AnnotationType Style() {
        return AnnotationType.Widget;
    }

    internal void DrawFrame() {
        float margin = 0.5f;
        // The radius is half the shorter side less half a point, so a 12 by 12 widget gives 6 -
        // 0.5 = 5.5.
        float rw = Math.Min(Bounds().Width,
            Bounds().Height) / 2;
        rw -= margin;
        DrawContent(rw, GetPalette().GetBorderStyle() == BorderStyle4.Fixed3D);
    }
    private void DrawContent(float rw, bool zPosition) {
        RectangleF r = (RectangleF)Bounds();

        IGraphicsContext g = GetOwner().GetRenderer();
        if (zPosition) {
            DrawBeveled(g, r);
        } else {
            DrawFlat(g, rw, r);
        }

        // With the override flag the dot goes to the owner's renderer; otherwise it goes to the
        // renderer of the body entry named by resourceKey.
        g = GetContainer().HasOverride() ?
            GetOwner().GetRenderer() :
            ((PdfContentSection)Layout()).BodyHandle().FindEntry(ToKey(resourceKey))
                .GetRenderer();

        RenderContext2 p = g.GetTransform();
        p.SetRenderMode(RenderMode.Cropping);
        // An empty palette fore colour falls back to black for both fill and stroke.
        ColorValue color = GetPalette().GetForeColor().IsEmpty() ? (ColorValue)Color.Black : GetPalette().GetForeColor();
        p.SetFillColor(color);
        p.SetStrokeColor(color);
        p.SetLineWidth(0.5f);

        bool drawEn = GetContainer().HasOverride();
        // Without the override the dot is always drawn; with it, the dot is drawn only while
        // alternate is set. Its radius is half the frame radius.
        if (!drawEn || alternate) {
            g.DrawCircleAtPointStyled(GetCenter(r, drawEn), rw / 2f, p);
        }
    }

    private void DrawBeveled(IGraphicsContext g, RectangleF r) {
        RenderContext2 p = g.GetTransform();
        p.SetFillColor(GetPalette().GetBackColor());
        p.SetStrokeColor(ColorValue.GetEmpty());
        p.SetRenderMode(RenderMode.Cropping);

        // Each inset removes half a point per side, so the body box is one point narrower than r.
        // Its circle uses Width for both centre axes, which relies on the squared bounds.
        RectangleF borderBox = Deflate(r, 0.5f);
        DrawBevelArcs(g, borderBox, Color.Gray, Color.LightGray);

        RectangleF bodyBox = Deflate(borderBox, 0.5f);
        g.DrawCircleStyledClipped(
            bodyBox.X + bodyBox.Width / 2, bodyBox.Y + bodyBox.Width / 2,
            bodyBox.Width / 2, p, bodyBox);
        DrawBevelArcs(g, bodyBox, Color.DimGray, Color.DarkGray);
    }

    private void DrawBevelArcs(IGraphicsContext g, RectangleF r, Color color1, Color color2) {
        RenderContext2 p = g.GetTransform();
        p.SetFillColor(ColorValue.GetEmpty());
        p.SetLineWidth(0.5f);

        p.SetStrokeColor((ColorValue)color1);
        // The same rectangle is stroked once in each colour, with the 180 argument negated on the
        // second call.
        g.DrawRoundRectStyled(r, 45, 180, p);
        p.SetStrokeColor((ColorValue)color2);
        g.DrawRoundRectStyled(r, 45, -180, p);
    }
    
    /// <summary>
    /// Rectangle, after distance was reduced from it.
    /// </summary>
    /// <param name="box">The input rectangle.</param>
    /// <param name="distance">Distance to subtract.</param>
    /// <returns>The resulted rectangle.</returns>
    private RectangleF Deflate(RectangleF box, float distance) {
        RectangleF result = box;
        result.X += distance;
        result.Y += distance;
        result.Width -= distance + distance;
        result.Height -= distance + distance;
        return result;
    }

    private void DrawFlat(IGraphicsContext g, float rw, RectangleF control) {
        RenderContext2 p = g.GetTransform();
        p.SetRenderMode(RenderMode.Cropping);
        p.SetFillColor(GetPalette().GetBackColor());
        p.SetLineWidth(0.5f);
        // Any empty stroke colour, whether it comes from BorderStyle4.None or from an unset border
        // colour, is replaced by black below.
        p.SetStrokeColor(GetPalette().GetBorderStyle() ==
            BorderStyle4.None ? ColorValue.GetEmpty() : GetPalette().GetBorderColor());
        if (p.GetStrokeColor().IsEmpty()) {
            p.SetStrokeColor((ColorValue)Color.Black);
        }

        ((ITextRenderer2)g).DrawArcAt(GetCenter(control, true), rw, p, control);
    }

    private void UpdateAppearanceState() {
        // Sets the entry named by the first decoded key to resourceKey when alternate is set, and
        // to a second decoded name otherwise.
        ObjectUri q = ToKey(StringResolver.Decode(-75564402));
        ObjectUri val = alternate ?
            ToKey(resourceKey) : ToKey(StringResolver.Decode(-75576586));
        AddItem(q, (PdfObject)val);
    }

    private PointF GetCenter(RectangleF sizeBox, bool zPosition) {
        // The centre is half the shorter side of Bounds, shifted by the box's squared origin only
        // when zPosition is true. Bounds of 12 by 12 with a box at (5, 7) give (11, 13), or (6, 6)
        // without the shift.
        float center = Math.Min(Bounds().Height,
            Bounds().Width) / 2;

        float sizeX = zPosition ? ToSquare(sizeBox).X : 0;
        float sizeY = zPosition ? ToSquare(sizeBox).Y : 0;

        return new PointF(center + sizeX, center + sizeY);
    }
}
