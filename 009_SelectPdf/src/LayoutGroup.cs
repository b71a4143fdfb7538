/*
 * Builds a group of option markers from an XML template node, binds it to a value from a data
 * document, then measures, draws and writes back the chosen value. LoadFromXml must run first: it
 * reads geometry and direction, resolves boundValue and creates the CheckMarker children,
 * pre-checking matches. ComputeSize stores the measured size, which ArrangeChildren uses for row
 * wrapping. SaveToXml settles SelectedIndex and emits the value.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Xml;

internal sealed class LayoutGroup : ItemNode2 {
	/// <summary>
	/// Stays null without a data document or matching node; SaveToXml writes it only when no child
	/// is selected.
	/// </summary>
	internal string boundValue;

	private float width;

	private float height;

	private PointF position;

	private Visibility visibility;

	private bool marked;

	private List<CheckMarker> children = new List<CheckMarker>();

	/// <summary>
	/// -1 means unresolved; FindActiveIndex fills it only while it is still -1.
	/// </summary>
	internal int SelectedIndex = -1;

	internal BlockDirection direction;

	internal SizeF PreferredSize = SizeF.Empty;

	public bool GetMarked()
	{
		return marked;
	}

	public void SetMarked(bool A_1)
	{
		marked = A_1;
	}

	public Visibility GetVisibility()
	{
		return visibility;
	}

	public void SetVisibility(Visibility A_1)
	{
		visibility = A_1;
	}

	public float GetWidth()
	{
		return width;
	}

	public void SetWidth(float A_1)
	{
		width = A_1;
	}

	public float GetHeight()
	{
		return height;
	}

	public void SetHeight(float A_1)
	{
		height = A_1;
	}

	public PointF GetPosition()
	{
		return position;
	}

	public void SetPosition(PointF A_1)
	{
		position = A_1;
	}

	public CheckMarker[] GetChildren()
	{
		return children.ToArray();
	}

	internal void AddChild(CheckMarker A_1)
	{
		children.Add(A_1);
	}

	internal void LoadFromXml(XmlNode A_1, XmlDocument A_2)
	{
		// The node is kept even when the name check fails and nothing else is read.
		Node = A_1;
		if (A_1.Name == StringResolver.Decode(-75950297L))
		{
			if (A_1.Attributes[StringResolver.Decode(-75667581L)] != null)
			{
				SetText(A_1.Attributes[StringResolver.Decode(-75667581L)].Value);
			}
			if (A_1.Attributes[StringResolver.Decode(-75685438L)] != null)
			{
				SetWidth(ParseFloat(A_1.Attributes[StringResolver.Decode(-75685438L)].Value));
			}
			if (A_1.Attributes[StringResolver.Decode(-75685055L)] != null)
			{
				SetHeight(ParseFloat(A_1.Attributes[StringResolver.Decode(-75685055L)].Value));
			}
			if (A_1.Attributes[StringResolver.Decode(-75685399L)] != null)
			{
				float num = ParseFloat(A_1.Attributes[StringResolver.Decode(-75685399L)].Value);
				// Each coordinate attribute replaces one axis and keeps the other, so X or Y may
				// appear alone.
				PointF pointF2 = GetPosition();
				PointF pointF3 = new PointF(num, pointF2.Y);
				SetPosition(pointF3);
			}
			if (A_1.Attributes[StringResolver.Decode(-75685388L)] != null)
			{
				PointF pointF4 = GetPosition();
				PointF pointF5 = new PointF(pointF4.X, ParseFloat(A_1.Attributes[StringResolver.Decode(-75685388L)].Value));
				SetPosition(pointF5);
			}
			FullName = Parent.FullName;
			string text;
			if (FullName != string.Empty)
			{
				text = FullName + StringResolver.Decode(-75678977L) + GetText();
			}
			else
			{
				text = GetText();
			}
			if (A_2 != null)
			{
				// Rebuilds the path from its '[' pieces: a piece containing the marker loses
				// everything up to one character past its ']' and is rejoined with the separator,
				// or dropped when nothing follows.
				string[] array = text.Split(new char[1] { '[' });
				text = string.Empty;
				string[] array2 = array;
				foreach (string text2 in array2)
				{
					if (text2.Contains(StringResolver.Decode(-75684651L)))
					{
						int num2 = text2.IndexOf(']') + 2;
						if (text2.Length > num2)
						{
							text = text + StringResolver.Decode(-75671065L) + text2.Substring(num2);
						}
					}
					else
					{
						text += text2;
					}
				}
				text = StringResolver.Decode(-75679002L) + text;
				// Each pass cuts one marker occurrence, with the character before it, up to the
				// next separator, then trims trailing slashes.
				while (text.Contains(StringResolver.Decode(-75684154L)))
				{
					int num3 = text.IndexOf(StringResolver.Decode(-75684154L));
					if (num3 != -1)
					{
						string text3 = text.Substring(0, num3 - 1);
						string text4 = text.Substring(num3);
						int num4 = text4.IndexOf(StringResolver.Decode(-75671065L));
						string text5 = string.Empty;
						if (num4 != -1)
						{
							text5 = text4.Substring(num4);
						}
						text = text3 + text5;
						text = text.TrimEnd('/');
					}
				}
				// The path runs as an XPath query; Parent.CountNamed picks this group's match, so
				// with three matches a count of 1 uses the second node and a count of 3 leaves
				// boundValue null.
				XmlNodeList xmlNodeList = A_2.SelectNodes(text);
				int num5 = Parent.CountNamed(GetText());
				if (xmlNodeList != null && xmlNodeList.Count > num5)
				{
					XmlNode xmlNode2 = xmlNodeList[num5];
					if (xmlNode2 != null && xmlNode2.FirstChild != null)
					{
						boundValue = xmlNode2.FirstChild.InnerText;
					}
				}
			}
			// A child is checked when its Label or Caption equals boundValue; with no bound value,
			// when its Label equals its own Caption.
			foreach (XmlNode xmlNode in A_1)
			{
				if (xmlNode.Name == StringResolver.Decode(-75570566L))
				{
					CheckMarker vo2 = new CheckMarker();
					vo2.Parent = this;
					vo2.ReadXml(xmlNode);
					children.Add(vo2);
					if (boundValue != null && vo2.Label == boundValue)
					{
						vo2.SetChecked(true);
					}
					else if (boundValue != null && boundValue == vo2.Caption)
					{
						vo2.SetChecked(true);
					}
					else if (boundValue == null && vo2.Label == vo2.Caption)
					{
						vo2.SetChecked(true);
					}
				}
			}
			// An unrecognised value falls back to None; a missing attribute leaves direction
			// unchanged.
			if (A_1.Attributes[StringResolver.Decode(-75951255L)] != null)
			{
				string value = A_1.Attributes[StringResolver.Decode(-75951255L)].Value;
				if (value == StringResolver.Decode(-75951238L))
				{
					direction = BlockDirection.TopToBottom;
				}
				else if (value == StringResolver.Decode(-75951245L))
				{
					direction = BlockDirection.LeftToRight;
				}
				else if (value == StringResolver.Decode(-75951345L))
				{
					direction = BlockDirection.RightToLeft;
				}
				else if (value == StringResolver.Decode(-75951333L))
				{
					direction = BlockDirection.Row;
				}
				else if (value == StringResolver.Decode(-75948076L))
				{
					direction = BlockDirection.Table;
				}
				else
				{
					direction = BlockDirection.None;
				}
			}
		}
	}

	/// <summary>
	/// Stores the result via SetWidth and SetHeight; for Row, Table or any other unhandled
	/// direction both become 0.
	/// </summary>
	internal SizeF ComputeSize()
	{
		SizeF empty = SizeF.Empty;
		if (direction == BlockDirection.None)
		{
			// Explicit width and height win; otherwise the furthest child edges plus right and
			// bottom padding, e.g. children at (0,0) 20x10 and (30,5) 20x10 with padding 2 give
			// 52x17.
			if (GetWidth() > 0f && GetHeight() > 0f)
			{
				empty = new SizeF(GetWidth(), GetHeight());
			}
			else
			{
				float num = 0f;
				float num2 = 0f;
				CheckMarker[] array = GetChildren();
				foreach (CheckMarker vo2 in array)
				{
					PointF pointF = vo2.GetPosition();
					if (num < pointF.X + vo2.GetWidth())
					{
						pointF = vo2.GetPosition();
						num = pointF.X + vo2.GetWidth();
					}
					pointF = vo2.GetPosition();
					if (num2 < pointF.Y + vo2.GetHeight())
					{
						pointF = vo2.GetPosition();
						num2 = pointF.Y + vo2.GetHeight();
					}
				}
				empty = new SizeF(num + GetFormat().GetPaddingRight(), num2 + GetFormat().GetPaddingBottom());
			}
		}
		else if (direction == BlockDirection.TopToBottom)
		{
			// Height sums child heights without padding; a zero width becomes the widest child.
			float num5 = 0f;
			empty.Width = GetWidth();
			CheckMarker[] array2 = GetChildren();
			foreach (CheckMarker vo3 in array2)
			{
				empty.Height += vo3.GetHeight();
				if (num5 < vo3.GetWidth())
				{
					num5 = vo3.GetWidth();
				}
			}
			if (GetWidth() == 0f)
			{
				empty.Width = num5;
			}
		}
		else if (direction == BlockDirection.LeftToRight || direction == BlockDirection.RightToLeft)
		{
			// With width 0 all children share one row. Otherwise a child passing width minus right
			// padding wraps, adding the finished row's tallest height: width 100, padding 5,
			// widths 40, 40, 40, heights 10, 12, 8 wrap the third (125 > 95), giving height 20.
			float num6 = 0f;
			empty.Width = GetWidth();
			PointF pointF2 = new PointF(GetFormat().GetPaddingLeft(), GetFormat().GetPaddingTop());
			CheckMarker[] array3 = GetChildren();
			foreach (CheckMarker vo4 in array3)
			{
				if (GetWidth() == 0f)
				{
					empty.Width += vo4.GetWidth();
				}
				else if (pointF2.X + vo4.GetWidth() > GetWidth() - GetFormat().GetPaddingRight())
				{
					pointF2.X = GetFormat().GetPaddingLeft();
					empty.Height += num6;
					num6 = 0f;
				}
				pointF2.X += vo4.GetWidth();
				if (num6 < vo4.GetHeight())
				{
					num6 = vo4.GetHeight();
				}
			}
			empty.Height += num6;
		}
		SetWidth(empty.Width);
		SetHeight(empty.Height);
		return empty;
	}

	/// <summary>
	/// Once a processed child is checked, every later one is unchecked before drawing, so only the
	/// first checked child keeps its check.
	/// </summary>
	internal void ArrangeChildren(PageCanvas A_1, RectangleF A_2)
	{
		PointF pointF = default(PointF);
		bool flag = false;
		if (direction == BlockDirection.None)
		{
			CheckMarker[] array = GetChildren();
			foreach (CheckMarker vo2 in array)
			{
				// Hidden and Invisible children are skipped entirely here; positions are offsets
				// from A_2's location.
				if (vo2.GetOwner() != Visibility.Hidden)
				{
					if (vo2.GetOwner() != Visibility.Invisible)
					{
						if (flag)
						{
							vo2.SetChecked(false);
						}
						pointF = vo2.GetPosition();
						float x = pointF.X;
						pointF = A_2.Location;
						float num2 = x + pointF.X;
						pointF = vo2.GetPosition();
						float y = pointF.Y;
						pointF = A_2.Location;
						float num4 = y + pointF.Y;
						RectangleF rectangleF = new RectangleF(new PointF(num2, num4), new SizeF(vo2.GetWidth(), vo2.GetHeight()));
						vo2.Draw(A_1, rectangleF);
						if (vo2.GetChecked())
						{
							flag = true;
						}
					}
				}
			}
			return;
		}
		if (direction == BlockDirection.TopToBottom)
		{
			pointF = A_2.Location;
			float x2 = pointF.X;
			pointF = A_2.Location;
			PointF pointF3 = new PointF(x2, pointF.Y);
			CheckMarker[] array2 = GetChildren();
			foreach (CheckMarker vo3 in array2)
			{
				// Invisible children are not drawn but still advance the cursor and count for the
				// single-check rule.
				if (vo3.GetOwner() != Visibility.Hidden)
				{
					if (flag)
					{
						vo3.SetChecked(false);
					}
					RectangleF rectangleF2 = new RectangleF(pointF3, new SizeF(vo3.GetWidth(), vo3.GetHeight()));
					if (vo3.GetOwner() != Visibility.Invisible)
					{
						vo3.Draw(A_1, rectangleF2);
					}
					pointF3.Y += vo3.GetHeight();
					if (vo3.GetChecked())
					{
						flag = true;
					}
				}
			}
			return;
		}
		if (direction != BlockDirection.LeftToRight && direction != BlockDirection.RightToLeft)
		{
			return;
		}
		// empty tracks the row offset for wrap tests, starting at 0 and resetting to the left
		// padding after each wrap.
		pointF = A_2.Location;
		float num6 = pointF.X + GetFormat().GetPaddingLeft();
		pointF = A_2.Location;
		PointF pointF4 = new PointF(num6, pointF.Y + GetFormat().GetPaddingTop());
		PointF empty = PointF.Empty;
		float num7 = 0f;
		CheckMarker[] array3 = GetChildren();
		foreach (CheckMarker vo4 in array3)
		{
			if (vo4.GetOwner() != Visibility.Hidden)
			{
				if (empty.X + vo4.GetWidth() > GetWidth() - GetFormat().GetPaddingRight())
				{
					pointF = A_2.Location;
					pointF4.X = pointF.X + GetFormat().GetPaddingLeft();
					empty.X = GetFormat().GetPaddingLeft();
					empty.Y += num7;
					pointF4.Y += num7;
					num7 = 0f;
				}
				if (flag)
				{
					vo4.SetChecked(false);
				}
				RectangleF rectangleF3 = new RectangleF(pointF4, new SizeF(vo4.GetWidth(), vo4.GetHeight()));
				if (vo4.GetOwner() != Visibility.Invisible)
				{
					vo4.Draw(A_1, rectangleF3);
				}
				pointF4.X += vo4.GetWidth();
				empty.X += vo4.GetWidth();
				if (num7 < vo4.GetHeight())
				{
					num7 = vo4.GetHeight();
				}
				if (vo4.GetChecked())
				{
					flag = true;
				}
			}
		}
	}

	/// <summary>
	/// With several checked children the last wins; with none it stays -1.
	/// </summary>
	internal void FindActiveIndex()
	{
		if (SelectedIndex != -1)
		{
			return;
		}
		for (int num = 0; num < children.Count; num++)
		{
			if (children[num].GetChecked())
			{
				SelectedIndex = num;
			}
		}
	}

	internal void ClearSelections()
	{
		for (int i = 0; i < children.Count; i++)
		{
			children[i].Checked = false;
		}
	}

	internal void ResetChildren()
	{
		int num = 0;
		while (num < GetChildren().Length)
		{
			GetChildren()[num].WriteXml();
			num++;
		}
	}

	/// <summary>
	/// Children are written back before FindActiveIndex reads their checked states; the ChoiceField
	/// under FullName gets the index only when one is found.
	/// </summary>
	internal void SaveToXml(XmlWriter A_1, ReportItem A_2)
	{
		ChoiceField val = A_2.Scope.FindField(FullName) as ChoiceField;
		ResetChildren();
		FindActiveIndex();
		if (val != null && SelectedIndex != -1)
		{
			val.SetSelectedIndex(SelectedIndex);
		}
		// An empty text writes neither element nor value, since each WriteString also needs a
		// non-empty text.
		if (GetText() != string.Empty)
		{
			A_1.WriteStartElement(GetText());
		}
		// Caption is preferred over Label for the selected child.
		if (SelectedIndex >= 0)
		{
			if (!string.IsNullOrEmpty(GetChildren()[SelectedIndex].Caption) && GetText() != string.Empty)
			{
				A_1.WriteString(GetChildren()[SelectedIndex].Caption);
			}
			else if (!string.IsNullOrEmpty(GetChildren()[SelectedIndex].Label) && GetText() != string.Empty)
			{
				A_1.WriteString(GetChildren()[SelectedIndex].Label);
			}
		}
		else if (!string.IsNullOrEmpty(boundValue) && GetText() != string.Empty)
		{
			A_1.WriteString(boundValue);
		}
		if (GetText() != string.Empty)
		{
			A_1.WriteEndElement();
		}
	}
}
