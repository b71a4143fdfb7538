/*
 * Implements a check-box field that loads its state from an XML node, draws itself onto a page
 * canvas and writes its settings back into the same node. ReadXml must run first because it stores
 * the node that WriteXml later edits in place, and it builds FullName from Parent. SetChecked
 * works with a LayoutGroup parent so that checking this box first clears the group's selections.
 * Draw falls back to a 10-unit marker when no size is set, then places a square of that size
 * inside the field by its alignments.
 */
using System;
using System.Drawing;
using System.Xml;
internal sealed class CheckMarker : AnnotationBase2
{
	/// <summary>
	/// Assigning this field directly skips the group clearing that SetChecked performs.
	/// </summary>
	internal bool Checked = false;

	internal string Label;

	internal string Caption;

	private MarkerShape marker;

	private float markerSize = 0f;

	private AnchorPosition rounding = AnchorPosition.Round;

	public CheckMarker()
	{
	}

	public bool GetChecked()
	{
		return Checked;
	}

	public void SetChecked(bool value)
	{
		// Only checking reaches the group; unchecking never touches the parent. The group is
		// cleared before the assignment, so this box is set checked after the clearing runs.
		if (value && Parent is LayoutGroup)
		{
			(Parent as LayoutGroup).ClearSelections();
		}
		Checked = value;
	}

	public float GetMarkerSize()
	{
		return markerSize;
	}

	/// <summary>
	/// Zero or negative sizes are accepted here, but Draw then uses 10 and WriteXml does not write
	/// the size.
	/// </summary>
	public void SetMarkerSize(float newSize)
	{
		markerSize = newSize;
	}

	public void SetMarker(MarkerShape value)
	{
		marker = value;
	}

	public MarkerShape GetMarker()
	{
		return marker;
	}

	public void SetRounding(AnchorPosition value)
	{
		rounding = value;
	}

	public AnchorPosition GetRounding()
	{
		return rounding;
	}

	internal void ReadXml(System.Xml.XmlNode nodeInput)
	{
		// Node is replaced even when the name check below fails, and in that case nothing else is
		// loaded.
		Node = nodeInput;
		if (Node.Name == StringResolver.Decode(-75570566))
		{
			LoadFromXml((XmlNode)Node);
			if (Node[StringResolver.Decode(-75950881)][StringResolver.Decode(-75950892)] != null)
			{
				XmlAttributeCollection xmlAttributeCollection = Node[StringResolver.Decode(-75950881)][StringResolver.Decode(-75950892)].Attributes;
				if (xmlAttributeCollection[StringResolver.Decode(-75618064)] != null)
				{
					// Any value other than the one resolved string gives Round. The same resolved
					// string also selects MarkerShape.Square below.
					SetRounding((xmlAttributeCollection[StringResolver.Decode(-75618064)].Value == StringResolver.Decode(-75567730)) ? AnchorPosition.Square : AnchorPosition.Round);
				}
				if (xmlAttributeCollection[StringResolver.Decode(-75598924)] != null)
				{
					string value = xmlAttributeCollection[StringResolver.Decode(-75598924)].Value;
					// A value that matches none of these strings leaves the marker unchanged.
					if (value == StringResolver.Decode(-75529851))
					{
						SetMarker(MarkerShape.Check);
					}
					else if (value == StringResolver.Decode(-75950854))
					{
						SetMarker(MarkerShape.Cross);
					}
					else if (value == StringResolver.Decode(-75700961))
					{
						SetMarker(MarkerShape.Circle);
					}
					else if (value == StringResolver.Decode(-75720946))
					{
						SetMarker(MarkerShape.Diamond);
					}
					else if (value == StringResolver.Decode(-75567730))
					{
						SetMarker(MarkerShape.Square);
					}
					else if (value == StringResolver.Decode(-75950976))
					{
						SetMarker(MarkerShape.Star);
					}
					else if (value == StringResolver.Decode(-75950858))
					{
						SetMarker(MarkerShape.Default);
					}
				}
				if (xmlAttributeCollection[StringResolver.Decode(-75626709)] != null)
				{
					SetMarkerSize(anzy(xmlAttributeCollection[StringResolver.Decode(-75626709)].Value));
				}
				if (Node[StringResolver.Decode(-75950881)][StringResolver.Decode(-75950892)][StringResolver.Decode(-75591752)] != null)
				{
					LoadAction((XmlNode)Node[StringResolver.Decode(-75950881)][StringResolver.Decode(-75950892)][StringResolver.Decode(-75591752)], false);
				}
			}
			// Parent must be set before this call, since its FullName is read here.
			FullName = Parent.FullName + StringResolver.Decode(-75678977) + GetText();
			// Caption can come from two places. The top-level element is read after the nested
			// one, so it wins when both are present. In each place the first child name is
			// preferred over the second.
			if (Node[StringResolver.Decode(-75634055)] != null)
			{
				if (Node[StringResolver.Decode(-75634055)][StringResolver.Decode(-75665529)] != null)
				{
					Label = Node[StringResolver.Decode(-75634055)][StringResolver.Decode(-75665529)].InnerText;
				}
				if (Node[StringResolver.Decode(-75634055)][StringResolver.Decode(-75950945)] != null)
				{
					if (Node[StringResolver.Decode(-75634055)][StringResolver.Decode(-75950945)][StringResolver.Decode(-75665529)] != null)
					{
						Caption = Node[StringResolver.Decode(-75634055)][StringResolver.Decode(-75950945)][StringResolver.Decode(-75665529)].InnerText;
					}
					else if (Node[StringResolver.Decode(-75634055)][StringResolver.Decode(-75950945)][StringResolver.Decode(-75950933)] != null)
					{
						Caption = Node[StringResolver.Decode(-75634055)][StringResolver.Decode(-75950945)][StringResolver.Decode(-75950933)].InnerText;
					}
				}
			}
			if (Node[StringResolver.Decode(-75950945)] != null)
			{
				if (Node[StringResolver.Decode(-75950945)][StringResolver.Decode(-75665529)] != null)
				{
					Caption = Node[StringResolver.Decode(-75950945)][StringResolver.Decode(-75665529)].InnerText;
				}
				else if (Node[StringResolver.Decode(-75950945)][StringResolver.Decode(-75950933)] != null)
				{
					Caption = Node[StringResolver.Decode(-75950945)][StringResolver.Decode(-75950933)].InnerText;
				}
			}
		}
	}

	internal void Draw(PageCanvas graphics, RectangleF rec)
	{
		// A missing font, or one whose measured height is under 1, is replaced by 10-point regular
		// Helvetica so that later text measurement has a usable height.
		if (GetFont() == null)
		{
			SetFont((MeasuredText)new StandardFontMetrics(Standard14Font.Helvetica, 10f, FontStyle2.Regular));
		}
		else if (GetFont().MeasureHeight() < 1f)
		{
			SetFont((MeasuredText)new StandardFontMetrics(Standard14Font.Helvetica, 10f, FontStyle2.Regular));
		}
		SizeF size = ComputeSize();
		Paragraph2 paragraph = new Paragraph2();
		paragraph.icv((VerticalAlignment)GetVerticalAlign());
		paragraph.icv(MapAlignment(GetHorizontalAlign()));
		RectangleF empty = Rectangle.Empty;
		// The inner box is offset by the format's acfc and acfd values and shrunk by both pairs.
		// It is sized from ComputeSize, not from rec. Example: rec at (0,0), size 100x20, acfc=2,
		// acfd=1, acfe=2, acff=1 gives (2,1) and 96x18.
		empty.Location = new PointF(rec.Location.X + GetFormat().acfc(), rec.Location.Y + GetFormat().acfd());
		empty.Size = new SizeF(size.Width - (GetFormat().acfe() + GetFormat().acfc()), size.Height - (GetFormat().acfd() + GetFormat().acff()));
		bool flag = false;
		// With no action, and a ReportItem parent flowing as Row, the additional action below is
		// skipped.
		if (GetAction() == null && Parent is ReportItem && (Parent as ReportItem).FlowDirection() == BlockDirection.Row)
		{
			flag = true;
		}
		if (GetAdditionalAction() != null && !flag)
		{
			GetAdditionalAction().pss(graphics, empty);
		}
		if (GetOwner() != Visibility.Invisible && GetContent() != null)
		{
			if (GetContent().ashq() == null)
			{
				GetContent().ashp(GetFont());
			}
			// Text whose height exceeds the inner box gets the box grown to that height, but only
			// if it would fit with acff and acfd added back. Example: height 8, font 10,
			// acff+acfd=4 gives 12 > 10, so the height becomes 10.
			if (GetContent().ashq() != null && empty.Height < GetContent().ashq().MeasureHeight() && empty.Height + GetFormat().acff() + GetFormat().acfd() > GetContent().ashq().MeasureHeight())
			{
				empty.Height = GetContent().ashq().MeasureHeight();
			}
			// When ashv is zero and there is text, the content gets the width (Left/Right
			// alignment) or height (other alignments) that the marker leaves free. Example: width
			// 96 with the default marker gives 86.
			if (GetContent().ashv() == 0f && GetContent().ashp() != null && GetContent().ashp() != string.Empty)
			{
				float num = 10f;
				if (GetMarkerSize() > 0f)
				{
					num = GetMarkerSize();
				}
				if (GetContent().asht() == Alignment3.Left || GetContent().asht() == Alignment3.Right)
				{
					GetContent().ashp(empty.Width - num);
				}
				else
				{
					GetContent().ashp(empty.Height - num);
				}
			}
			GetContent().ashp(graphics, empty, GetRotationDegrees());
		}
		RectangleF rect = ArrangeBounds(empty, GetRotation(), GetContent());
		// The frame is drawn in black unless the field has a non-empty color.
		CloneableNode pen = ColorBrushCache.GetBlack();
		if (!GetColor().IsEmpty())
		{
			pen = new ColorStyle(GetColor());
		}
		CloneableNode brush = null;
		Pen2 pattern = null;
		BorderStyle2 style = BorderStyle2.Solid;
		int num2 = 0;
		// Brush, pattern, style and width come from the action only when it is neither Hidden nor
		// Invisible; otherwise no brush, no pattern, Solid and width 0 are used.
		if (GetAction() != null && GetAction().psu() != Visibility.Hidden && GetAction().psu() != Visibility.Invisible)
		{
			brush = GetAction().pss(rec);
			pattern = GetAction().ptd();
			style = GetAction().ptc();
			num2 = (int)GetAction().pta();
			// A dashed pattern with zero width is given width 1.
			if (num2 == 0 && pattern.DashScale() > 0f)
			{
				num2 = 1;
			}
		}
		ButtonState aligncheckboxinrect = ButtonState.Unchecked;
		if (GetChecked())
		{
			aligncheckboxinrect = ButtonState.Checked;
		}
		float num3 = 10f;
		if (GetMarkerSize() > 0f)
		{
			num3 = GetMarkerSize();
		}
		float height = rect.Height - num3;
		float width = rect.Width - num3;
		// The marker square is placed in the arranged rectangle by the spare space. Example:
		// height 30 with a marker of 10 leaves 20, so Middle moves Y by 10 and Bottom by 20. Top
		// and Left add nothing.
		if (GetVerticalAlign() == VerticalAlign.Middle)
		{
			rect.Y += height / 2f;
		}
		else if (GetVerticalAlign() == VerticalAlign.Bottom)
		{
			rect.Y += height;
		}
		if (GetHorizontalAlign() == HorizontalAlign3.Center)
		{
			rect.X += width / 2f;
		}
		else if (GetHorizontalAlign() == HorizontalAlign3.Right)
		{
			rect.X += width;
		}
		rect.Width = num3;
		rect.Height = num3;
		// The marker shape is mapped to a shape kind, and then to the check name that the painter
		// takes.
		ShapeKind brush2 = ToCheckMark(marker);
		CloneableNode pen2 = new ColorStyle(Color.Empty);
		// The canvas state is pushed and popped around the painter call, so changes made during
		// drawing are undone afterwards.
		graphics.PushState();
		RenderState2 renderState = new RenderState2(rect, brush, pen, pattern, style, num2, pen2, GetRotationDegrees());
		BorderPainter.DrawCheckableButton(graphics, renderState, ToCheckName(brush2), aligncheckboxinrect);
		graphics.PopState();
	}

	internal void WriteXml()
	{
		// SaveToXml runs first. Everything below edits only the nested element, and does nothing
		// when that element is absent.
		SaveToXml();
		if (Node[StringResolver.Decode(-75950881)][StringResolver.Decode(-75950892)] != null)
		{
			XmlAttributeCollection xmlAttributeCollection = Node[StringResolver.Decode(-75950881)][StringResolver.Decode(-75950892)].Attributes;
			if (xmlAttributeCollection[StringResolver.Decode(-75618064)] != null)
			{
				// Rounding is written as its enum name in lower case. An existing attribute is
				// changed only when it differs, and a missing one is created.
				if (xmlAttributeCollection[StringResolver.Decode(-75618064)].Value != GetRounding().ToString().ToLower())
				{
					xmlAttributeCollection[StringResolver.Decode(-75618064)].Value = GetRounding().ToString().ToLower();
				}
			}
			else
			{
				XmlAttribute node = Node.OwnerDocument.CreateAttribute(StringResolver.Decode(-75618064));
				node.Value = GetRounding().ToString().ToLower();
				xmlAttributeCollection.Append(node);
			}
			if (xmlAttributeCollection[StringResolver.Decode(-75598924)] != null)
			{
				if (xmlAttributeCollection[StringResolver.Decode(-75598924)].Value != GetMarker().ToString().ToLower())
				{
					xmlAttributeCollection[StringResolver.Decode(-75598924)].Value = GetMarker().ToString().ToLower();
				}
			}
			else
			{
				XmlAttribute node2 = Node.OwnerDocument.CreateAttribute(StringResolver.Decode(-75598924));
				node2.Value = GetMarker().ToString().ToLower();
				xmlAttributeCollection.Append(node2);
			}
			// A size of zero or less leaves any existing size attribute as it is. Otherwise the
			// size is written with a resolved suffix.
			if (GetMarkerSize() > 0f)
			{
				if (xmlAttributeCollection[StringResolver.Decode(-75626709)] != null)
				{
					xmlAttributeCollection[StringResolver.Decode(-75626709)].Value = GetMarkerSize().ToString(System.Globalization.CultureInfo.InvariantCulture) + StringResolver.Decode(-75575426);
				}
				else
				{
					XmlAttribute xmlAttribute = Node.OwnerDocument.CreateAttribute(StringResolver.Decode(-75626709));
					xmlAttribute.Value = GetMarkerSize().ToString(System.Globalization.CultureInfo.InvariantCulture) + StringResolver.Decode(-75575426);
					xmlAttributeCollection.Append(xmlAttribute);
				}
			}
			// The action is written to the first node found: the nested child, then a top-level
			// child. If neither exists, a new element is filled and appended under the nested
			// element.
			if (GetAction() != null)
			{
				if (Node[StringResolver.Decode(-75950881)][StringResolver.Decode(-75950892)][StringResolver.Decode(-75591752)] != null)
				{
					GetAction().psu((XmlNode)Node[StringResolver.Decode(-75950881)][StringResolver.Decode(-75950892)][StringResolver.Decode(-75591752)]);
					return;
				}
				if (Node[StringResolver.Decode(-75591752)] != null)
				{
					GetAction().psu((XmlNode)Node[StringResolver.Decode(-75591752)]);
					return;
				}
				XmlNode xmlNode = Node.OwnerDocument.CreateNode(XmlNodeType.Element, StringResolver.Decode(-75591752), string.Empty);
				GetAction().psu(xmlNode);
				Node[StringResolver.Decode(-75950881)][StringResolver.Decode(-75950892)].AppendChild(xmlNode);
			}
		}
	}
}
