/*
 * Holds text layout settings: bounds, alignment, render mode and edge style. Every constructor
 * chains to the parameterless one, which sets defaults and creates the shared StructureTreeBuilder
 * on AnnotationObject the first time any instance is made.
 */
using System.Drawing;

internal sealed class TextFormat : ValueHolder3 {
    private RectangleF bounds;

    private TextAlignment alignment;

    private RenderMode mode;

    private EdgeFlags style;

    public TextFormat() {
        // By default the bounds are an empty rectangle at the origin, and style keeps the default
        // EdgeFlags value unless a constructor sets it.
        bounds = default(RectangleF);
        alignment = TextAlignment.None;
        mode = RenderMode.None;
        // The shared cache is created only when none exists, so later instances reuse the same
        // builder.
        if (AnnotationObject.GetSharedCache() == null) {
            AnnotationObject.sharedCache = new StructureTreeBuilder();
        }
    }

    public TextFormat(TextAlignment alignment) : this() {
        this.alignment = alignment;
    }

    public TextFormat(TextAlignment alignment, EdgeFlags style) : this() {
        this.alignment = alignment;
        this.style = style;
    }

    /// <summary>
    /// The overloads differ only in which settings they override after the defaults are applied.
    /// </summary>
    public TextFormat(TextAlignment alignment, EdgeFlags style, RenderMode mode) : this() {
        this.alignment = alignment;
        this.style = style;
        this.mode = mode;
    }

    public TextFormat(TextAlignment alignment, RectangleF bounds, EdgeFlags style, RenderMode mode) : this() {
        this.alignment = alignment;
        this.bounds = bounds;
        this.style = style;
        this.mode = mode;
    }

    public RectangleF GetBounds() {
        return bounds;
    }

    public void SetBounds(RectangleF value) {
        bounds = value;
    }

    public TextAlignment GetAlignment() {
        return alignment;
    }

    public void SetAlignment(TextAlignment value) {
        alignment = value;
    }

    public RenderMode GetMode() {
        return mode;
    }

    public void SetMode(RenderMode value) {
        mode = value;
    }

    public EdgeFlags GetStyle() {
        return style;
    }

    public void SetStyle(EdgeFlags value) {
        style = value;
    }
}
