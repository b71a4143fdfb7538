/*
 * Collects the values used to draw one element: colors, font, text, size, offsets, transforms,
 * brushes, color parsers, opacity, zoom, layer, brightness and contrast. Some are internal fields
 * and others are private fields behind getter and setter pairs. The setters store the given
 * references as they are, and the class never disposes the Font or the brushes it holds, so the
 * code that creates them keeps that duty.
 */
using System.Drawing;
using System.Drawing.Drawing2D;

/// <summary>
/// Colors, brushes, font, text and geometry used when drawing an element.
/// </summary>
internal sealed class DrawingStyle
{
	internal float Opacity;

	private Color primaryColor;

	private Color secondaryColor;

	private System.Drawing.Font font;

	private string text;

	private float width;

	private float height;

	private float offsetX;

	private float offsetY;

	internal AffineTransform Anchor;

	internal AffineTransform Pivot;

	internal AffineTransform Origin;

	internal AffineTransform Handle;

	internal AffineTransform Guide;

	internal Matrix Transform;

	/// <summary>
	/// Zoom starts at 100, and Brightness and Contrast start at 1. All other values start at their
	/// type defaults, so transforms, brushes and the font are null until set.
	/// </summary>
	internal float Zoom = 100f;

	internal int Layer;

	internal AffineTransform Marker;

	private Brush highlightBrush;

	private Brush shadowBrush;

	private ColorParser outlineStyle;

	private ColorParser fillStyle;

	internal float Brightness = 1f;

	internal float Contrast = 1f;

	internal DrawingStyle()
	{
	}

	internal ColorParser OutlineStyle()
	{
		return outlineStyle;
	}

	internal void SetOutlineStyle(ColorParser value)
	{
		outlineStyle = value;
	}

	internal ColorParser FillStyle()
	{
		return fillStyle;
	}

	internal void SetFillStyle(ColorParser value)
	{
		fillStyle = value;
	}

	internal Brush HighlightBrush()
	{
		return highlightBrush;
	}

	internal void SetHighlightBrush(Brush value)
	{
		highlightBrush = value;
	}

	internal Brush ShadowBrush()
	{
		return shadowBrush;
	}

	internal void SetShadowBrush(Brush value)
	{
		shadowBrush = value;
	}

	internal Color PrimaryColor()
	{
		return primaryColor;
	}

	internal void SetPrimaryColor(Color value)
	{
		primaryColor = value;
	}

	internal Color SecondaryColor()
	{
		return secondaryColor;
	}

	internal void SetSecondaryColor(Color value)
	{
		secondaryColor = value;
	}

	internal System.Drawing.Font Font()
	{
		return font;
	}

	internal void SetFont(System.Drawing.Font value)
	{
		font = value;
	}

	internal string Text()
	{
		return text;
	}

	internal void SetText(string value)
	{
		text = value;
	}

	internal float Width()
	{
		return width;
	}

	internal void SetWidth(float value)
	{
		width = value;
	}

	internal float Height()
	{
		return height;
	}

	internal void SetHeight(float value)
	{
		height = value;
	}

	internal float OffsetX()
	{
		return offsetX;
	}

	internal void SetOffsetX(float value)
	{
		offsetX = value;
	}

	internal float OffsetY()
	{
		return offsetY;
	}

	internal void SetOffsetY(float value)
	{
		offsetY = value;
	}
}
