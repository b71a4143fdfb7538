/*
 * Wraps a drawing frame created from a document and a rectangle. It passes position, size, bounds
 * and renderer requests through to that frame, while keeping the spacing mode itself. All frame
 * access goes through Target(), which is null when CreateFrameFromRect does not return a
 * DrawingElement.
 */
using System;
using System.Drawing;
using System.Runtime.CompilerServices;

internal sealed class LayoutAdapter : LayoutElementBase, IGradientBrush2
{
    private DrawingElement element;

    private Document2 document;

    /// <summary>
    /// Kept on the adapter rather than on the frame; defaults to ConstantSpacing.
    /// </summary>
    private SpacingMode spacing = SpacingMode.ConstantSpacing;

    /// <summary>
    /// A null document throws before anything is stored; the frame is created once here and never
    /// replaced.
    /// </summary>
    public LayoutAdapter(Document2 document, RectangleF bounds)
    {
        bool flag = document == null;
        if (flag)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        this.document = document;
        DrawingElement drawingElement = this.document.CreateFrameFromRect(bounds) as DrawingElement;
        bool flag2 = drawingElement != null;
        if (flag2)
        {
            this.element = drawingElement;
        }
    }

    [SpecialName]
    public IGraphicsContext Anchor()
    {
        return this.Target().GetRenderer();
    }

    [SpecialName]
    public PointF Position()
    {
        return this.Target().__n23382ed8e68c3547805f77ad();
    }

    [SpecialName]
    public void Position(PointF position)
    {
        // The setters compare first and write only on a change, so setting the current value
        // leaves the frame untouched.
        bool flag = this.Target().__n23382ed8e68c3547805f77ad() != position;
        if (flag)
        {
            this.Target().__n4cec917d49e61c81cde69de9(position);
        }
    }

    [SpecialName]
    public SizeF Dimensions()
    {
        return this.Target().GetSize();
    }

    [SpecialName]
    public void Dimensions(SizeF size)
    {
        bool flag = this.Target().GetSize() != size;
        if (flag)
        {
            this.Target().SetSize(size);
        }
    }

    [SpecialName]
    public RectangleF Bounds()
    {
        return this.Target().__n94ef8cfb8a410d5fb37d2d45();
    }

    [SpecialName]
    public void Bounds(RectangleF bounds)
    {
        bool flag = this.Target().__n94ef8cfb8a410d5fb37d2d45() != bounds;
        if (flag)
        {
            // Bounds and Position go through the same overloaded frame method, with a rectangle
            // here and a point in Position.
            this.Target().__n4cec917d49e61c81cde69de9(bounds);
        }
    }

    [SpecialName]
    public SpacingMode Spacing()
    {
        return this.spacing;
    }

    [SpecialName]
    public void Spacing(SpacingMode value)
    {
        bool flag = this.spacing != value;
        if (flag)
        {
            this.spacing = value;
        }
    }

    internal DrawingElement Target()
    {
        return this.element;
    }

    private Document2 Document()
    {
        return this.document;
    }
}
