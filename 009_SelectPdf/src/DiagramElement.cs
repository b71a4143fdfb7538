/*
 * Base for text-drawing page elements that stores a text measurer (stroke), a brush (format),
 * bounds, a transform and a layout paragraph. When either bounds dimension is zero, the element is
 * auto-sized: MeasureText measures its text into measuredSize, and GetEffectiveSize then returns
 * that size instead of the bounds. MeasureText must therefore run before GetEffectiveSize for such
 * elements. DrawAt also records where the element was drawn.
 */
using System;
using System.Drawing;

internal abstract class DiagramElement : ShapePainter
{
	private MeasuredText stroke;

	private CloneableNode format;

	private Pen2 transform;

	/// <summary>
	/// Bounds start empty, with zero size, so a new element stays auto-sized until bounds with both
	/// dimensions set are assigned.
	/// </summary>
	private RectangleF bounds = RectangleF.Empty;

	private SizeF measuredSize = SizeF.Empty;

	private Paragraph2 layout;

	protected internal abstract string GetText(PageCanvas p0);

	protected DiagramElement()
	{
	}

	protected DiagramElement(MeasuredText a)
	{
		SetStroke(a);
	}

	protected DiagramElement(MeasuredText a, CloneableNode c)
	{
		SetStroke(a);
		SetFormat(c);
	}

	protected DiagramElement(MeasuredText a, RectangleF c)
	{
		SetStroke(a);
		SetBounds(c);
	}

	public RectangleF GetBounds()
	{
		return bounds;
	}

	public void SetBounds(RectangleF a)
	{
		bounds = a;
	}

	public SizeF GetSize()
	{
		return bounds.Size;
	}

	public void SetSize(SizeF a)
	{
		// Changes only the size part of the bounds struct field and keeps the location.
		bounds.Size = a;
	}

	public PointF GetLocation()
	{
		return bounds.Location;
	}

	public void SetLocation(PointF a)
	{
		bounds.Location = a;
	}

	public MeasuredText GetStroke()
	{
		return stroke;
	}

	/// <summary>
	/// Null is rejected here, but the parameterless constructor leaves stroke and format null,
	/// which is why the OrDefault getters exist.
	/// </summary>
	public void SetStroke(MeasuredText a)
	{
		if (a == null)
		{
			throw new global::System.ArgumentNullException(StringResolver.Decode(-75596960));
		}
		stroke = a;
	}

	public CloneableNode GetFormat()
	{
		return format;
	}

	public void SetFormat(CloneableNode a)
	{
		if (a == null)
		{
			throw new global::System.ArgumentNullException(StringResolver.Decode(-75624580));
		}
		format = a;
	}

	public Pen2 GetTransform()
	{
		return transform;
	}

	public void SetTransform(Pen2 a)
	{
		transform = a;
	}

	public Paragraph2 GetLayout()
	{
		return layout;
	}

	public void SetLayout(Paragraph2 a)
	{
		layout = a;
	}

	public override void DrawAt(PageCanvas a, float c, float e)
	{
		base.DrawAt(a, c, e);
		// After the base drawing, this element and the drawing point are added to the canvas's
		// pending list.
		a.GetPendingLinks().Add(new ElementTransform(this, new global::System.Drawing.PointF(c, e)));
	}

	protected internal virtual void MeasureText(PageCanvas a, global::System.Drawing.PointF c, float e, float i)
	{
		// Measuring happens only when a dimension is zero: with bounds of 100 by 0, the text is
		// measured against a size of (100, 0) using the layout paragraph.
		if (GetBounds().Height == 0f || GetBounds().Width == 0f)
		{
			string text = GetText(a);
			measuredSize = GetStrokeOrDefault().MeasureTextInSizeWithFormat(text, GetSize(), GetLayout());
		}
	}

	protected global::System.Drawing.SizeF GetEffectiveSize()
	{
		// Uses the same zero test as MeasureText, so both agree; if MeasureText never ran, the
		// empty size is returned.
		if (GetBounds().Height == 0f || GetBounds().Width == 0f)
		{
			return measuredSize;
		}
		return GetSize();
	}

	protected override void Paint(PageCanvas a)
	{
	}

	protected CloneableNode GetFormatOrDefault()
	{
		if (format != null)
		{
			return format;
		}
		// A missing format falls back to the shared black brush.
		return ColorBrushCache.GetBlack();
	}

	protected MeasuredText GetStrokeOrDefault()
	{
		if (stroke != null)
		{
			return stroke;
		}
		// A missing stroke falls back to the document's default font.
		return PdfDocument2.GetDefaultFont();
	}
}
