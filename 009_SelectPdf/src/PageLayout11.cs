/*
 * Holds a page area's name, style, margins and border. It loads the style from a nested XML
 * element and draws the area as a rotated, stroked and filled rectangle. DrawPage insets the
 * bounds by the format's four offsets, then rotates the canvas about the inset corner. It picks a
 * rectangle whose negative origin and swapped sides bring the shape back into the area for 90, 180
 * or 270 degrees. The canvas state is pushed before drawing and popped afterwards, so the rotation
 * does not carry over into later drawing.
 */
using System.Drawing;

internal sealed class PageLayout11 : AnnotationBase2
{
	private float reserved;

	private Rotation border;

	private string name;

	private TextLayoutSettings margins = new TextLayoutSettings();

	private ActionSet style = new ActionSet();

	public PageLayout11()
	{
	}

	public ActionSet GetStyle()
	{
		return this.style;
	}

	public void SetStyle(ActionSet value)
	{
		// A null argument is ignored and the previous style is kept. SetName behaves the same way.
		if (value != null)
		{
			this.style = value;
		}
	}

	public string GetName()
	{
		return this.name;
	}

	public void SetName(string value)
	{
		if (value != null)
		{
			this.name = value;
		}
	}

	public TextLayoutSettings GetMargins()
	{
		return this.margins;
	}

	public void SetMargins(TextLayoutSettings value)
	{
		this.margins = value;
	}

	public Rotation GetBorder()
	{
		return this.border;
	}

	public void SetBorder(Rotation value)
	{
		this.border = value;
	}

	internal void LoadFromXml3(System.Xml.XmlNode node)
	{
		this.Node = node;
		base.LoadFromXml(node);
		// The style is read only when both nested elements and the inner child element exist.
		// Otherwise the style is left as it was.
		if (node[StringResolver.Decode(-75634055)] != null && node[StringResolver.Decode(-75634055)][StringResolver.Decode(-75563581)] != null)
		{
			System.Xml.XmlNode xmlNode = node[StringResolver.Decode(-75634055)][StringResolver.Decode(-75563581)];
			if (xmlNode[StringResolver.Decode(-75950979)] != null)
			{
				if (GetStyle() == null)
				{
					SetStyle(new ActionSet());
				}
				GetStyle().pst(xmlNode);
			}
		}
	}

	internal void DrawPage(PageCanvas canvas, RectangleF bounds)
	{
		SizeF size = ComputeSize();
		PointF location = new PointF(bounds.Location.X + GetFormat().acfc(), bounds.Location.Y + GetFormat().acfd());
		// Each side shrinks by its pair of offsets; for example, width 100 with acfe 5 and acfc 10
		// gives 85.
		RectangleF area = new RectangleF(location, new SizeF(size.Width - (GetFormat().acfe() + GetFormat().acfc()), size.Height - (GetFormat().acfd() + GetFormat().acff())));
		Pen2 pen = ColorBrushCache2.BlackBrush();
		if (GetStyle() != null)
		{
			DeviceColor color = GetStyle().psz();
			DeviceColor strokeColor = (color.IsEmpty() ? new DeviceColor(Color.Black) : GetStyle().psz());
			pen = new Pen2(strokeColor, GetStyle().pta());
		}
		canvas.PushState();
		canvas.MoveTo(area.X, area.Y);
		canvas.SetLeading(-GetRotationDegrees());
		RectangleF drawRect = RectangleF.Empty;
		// Angles other than 0, 90, 180 and 270 leave drawRect empty.
		switch (GetRotationDegrees())
		{
		case 90:
			// For example, an area 200 wide and 100 high gives a rectangle at (-100, 0) that is
			// 100 wide and 200 high.
			drawRect = new RectangleF(0f - area.Height, 0f, area.Height, area.Width);
			break;
		case 180:
			drawRect = new RectangleF(0f - area.Width, 0f - area.Height, area.Width, area.Height);
			break;
		case 270:
			drawRect = new RectangleF(0f, 0f - area.Width, area.Height, area.Width);
			break;
		case 0:
			drawRect = new RectangleF(0f, 0f, area.Width, area.Height);
			break;
		}
		CloneableNode brush = GetStyle().pss(drawRect);
		// When an owner is set, both pen and brush are passed as null.
		if (GetOwner() != default(bof))
		{
			pen = null;
			brush = null;
		}
		canvas.PaintRectangle(pen, brush, drawRect);
		canvas.PopState();
	}
}
