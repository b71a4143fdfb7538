/*
 * A named series of marker items that writes itself as an XML group element. It picks its clip
 * attributes from its layout kind and numbers each marker from 1 as it writes it. Writing also
 * records which marker was enabled.
 */
using System.Drawing;
using System.Globalization;
using System.Xml;

internal sealed class DataSeries : TextElement3
{
	public DataSeries(string name)
	{
		this.SetText(name);
	}

	public bool Visible()
	{
		return this.visible;
	}

	public void Visible(bool value)
	{
		this.visible = value;
	}

	public PointList Points()
	{
		return this.points;
	}

	public void Points(PointList value)
	{
		if (value != null)
		{
			this.points = value;
		}
	}

	public LayoutDirection Kind()
	{
		return this.kind;
	}

	public void Kind(LayoutDirection value)
	{
		this.kind = value;
	}

	internal void WriteXml(XmlDocumentWriter renderer)
	{
		renderer.CurrentWriter().WriteStartElement("g");
		// A null or empty name falls back to the fixed id "xObject".
		string text = "xObject";
		if (this.GetText() != null)
		{
			if (this.GetText() != string.Empty)
			{
				text = this.GetText();
			}
		}
		renderer.CurrentWriter().WriteAttributeString("id", text);
		if (this.Kind() == LayoutDirection.Default)
		{
			renderer.CurrentWriter().WriteAttributeString("clip-rule", "evenodd");
			XmlWriter xmlWriter = renderer.CurrentWriter();
			string localName = "clip-path";
			// The default kind needs axis to be set, or this line throws.
			float widthLimit = this.axis.GetWidthLimit();
			xmlWriter.WriteAttributeString(localName, widthLimit.ToString(CultureInfo.InvariantCulture) + StringResolver.Decode(-75575426));
		}
		else
		{
			renderer.CurrentWriter().WriteAttributeString("clip-rule", "nonzero");
		}
		int index = 1;
		foreach (MarkerItem item in this.points)
		{
			if (item.Enabled())
			{
				// If several markers are enabled, the last one wins; if none is enabled,
				// selectedIndex keeps its previous value.
				this.selectedIndex = index;
			}
			item.WriteXml(renderer, index++);
		}
		renderer.WriteMargins(this.GetFormat());
		renderer.CurrentWriter().WriteEndElement();
	}

	public object Clone()
	{
		// MemberwiseClone is shallow, so the copy shares its point list and axis with the
		// original.
		return (DataSeries)this.MemberwiseClone();
	}

	internal int selectedIndex;

	internal PointList points = new PointList();

	private LayoutDirection kind;

	internal SizeF size = SizeF.Empty;

	internal LayoutContainer axis;

	private bool visible;
}
