/*
 * Reads a numeric form cell from a template node, looks its number up in a data document, draws it
 * and writes it back. LoadFromXml fills in the type, format code, comb cell count, action and
 * padding. It then tries a bound-path query and a name-path query, and a match on the latter
 * overwrites the former. Draw renders the number either as one string, optionally rotated, or as
 * one character per box in a separate form. UpdateXmlNode and WriteXml push the type, count and
 * action back into the template node, and the value into an output writer.
 */
using System;
using System.Drawing;
using System.Text.RegularExpressions;
using System.Xml;

internal sealed class ReportValueCell : AnnotationBase2 {
	private DataType2 dataType;
	/// <summary>
	/// Zero draws the number as one string; a positive count splits it into that many boxes.
	/// </summary>
	private int cellCount;
	/// <summary>
	/// Null unless the layout holds the matching element; while null, ApplyPadding returns its
	/// input unchanged.
	/// </summary>
	private Margins padding;
	/// <summary>
	/// Set by Draw when the text bounds grow to the font height; vertical padding is then skipped.
	/// </summary>
	private bool heightAdjusted;
	/// <summary>
	/// NaN means no value: Draw shows empty text and WriteXml writes an empty element.
	/// </summary>
	private double numericValue = double.NaN;
	internal string sourceText = string.Empty;
	private string formatCode = string.Empty;
	public ReportValueCell() {
	}
	public double GetNumericValue() {
		return numericValue;
	}
	public void SetNumericValue(double value) {
		numericValue = value;
	}
	public int GetCellCount() {
		return cellCount;
	}
	public void SetCellCount(int count) {
		if (count >= 0) {
			cellCount = count;
		}
	}
	public DataType2 GetDataType() {
		return dataType;
	}
	internal void SetDataType(DataType2 type) {
		dataType = type;
	}
	public string GetFormatCode() {
		return formatCode;
	}
	internal void LoadFromXml(XmlNode xmlNode, XmlDocument document) {
		// Node is stored even when the name check fails and nothing else loads.
		Node = xmlNode;
		if (xmlNode.Name == StringResolver.Decode(-75570566)) {
			LoadFromXml(Node);
			XmlElement valueNode = xmlNode[StringResolver.Decode(-75634055)];
			if (valueNode != null) {
				XmlElement typeNode = null;
				// Starts at the current type, so a value element with none of the three children
				// leaves it unchanged. The first match wins, in the order Float, Decimal, Integer.
				DataType2 type = dataType;
				if (valueNode[StringResolver.Decode(-75951947)] != null) {
					typeNode = valueNode[StringResolver.Decode(-75951947)];
					type = DataType2.Float;
				} else if (valueNode[StringResolver.Decode(-75952063)] != null) {
					typeNode = valueNode[StringResolver.Decode(-75952063)];
					type = DataType2.Decimal;
				} else if (valueNode[StringResolver.Decode(-75950933)] != null) {
					typeNode = valueNode[StringResolver.Decode(-75950933)];
					type = DataType2.Integer;
				}
				if (typeNode != null) {
					if (typeNode.Value != null) {
						SetNumericValue(double.Parse(typeNode.Value));
					} else if (!string.IsNullOrEmpty(typeNode.InnerText)) {
						SetNumericValue(double.Parse(typeNode.InnerText));
					}
					// The type is taken even when empty content left the number unchanged.
					dataType = type;
				}
			}
			XmlElement formatNode = xmlNode[StringResolver.Decode(-75950637)];
			if (formatNode != null && formatNode[StringResolver.Decode(-75950612)] != null) {
				formatCode = formatNode[StringResolver.Decode(-75950612)].InnerText;
				// Priority is Currency, Percent, Integer, Decimal; any match replaces the type
				// read from the value element.
				if (formatCode.Contains(StringResolver.Decode(-75669096)) || formatCode.Contains(StringResolver.Decode(-75952045))) {
					dataType = DataType2.Currency;
				} else if (formatCode.Contains(StringResolver.Decode(-75684130)) || formatCode.Contains(StringResolver.Decode(-75952026))) {
					dataType = DataType2.Percent;
				} else if (formatCode.Contains(StringResolver.Decode(-75952012))) {
					dataType = DataType2.Integer;
				} else if (formatCode.Contains(StringResolver.Decode(-75952102))) {
					dataType = DataType2.Decimal;
				}
			}
			// The outer element must exist; only the inner one may be absent.
			XmlElement layoutNode = xmlNode[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951474)];
			if (layoutNode != null) {
				XmlElement combNode = layoutNode[StringResolver.Decode(-75952088)];
				if (combNode != null && combNode.Attributes[StringResolver.Decode(-75952089)] != null) {
					string count = combNode.Attributes[StringResolver.Decode(-75952089)].Value;
					if (!string.IsNullOrEmpty(count)) {
						// Assigned directly, so SetCellCount's non-negative check does not apply;
						// non-numeric text throws.
						cellCount = int.Parse(count);
					}
				}
				if (layoutNode[StringResolver.Decode(-75591752)] != null) {
					LoadAction(layoutNode[StringResolver.Decode(-75591752)], false);
				}
				if (layoutNode[StringResolver.Decode(-75951048)] != null) {
					padding = new Margins();
					ApplyLayoutAttributes(layoutNode[StringResolver.Decode(-75951048)], padding);
				}
			}
			// Any exception while building or evaluating the bound path is discarded, leaving the
			// number as set so far.
			try {
				char[] separators = new char[] { '.' };
				string path = string.Empty;
				// True when a match attribute has any value other than the first one checked; it
				// blocks both fallbacks built from the parent's description.
				bool bindingDisabled = false;
				XmlElement bindNode = xmlNode[StringResolver.Decode(-75950939)];
				if (bindNode != null) {
					XmlAttribute matchAttribute = bindNode.Attributes[StringResolver.Decode(-75950928)];
					if (matchAttribute != null && matchAttribute.Value != StringResolver.Decode(-75606765)) {
						bindingDisabled = true;
					}
					if (bindNode.Attributes[StringResolver.Decode(-75950707)] != null) {
						string reference = bindNode.Attributes[StringResolver.Decode(-75950707)].Value;
						// A reference containing either marker counts as absolute. A relative one
						// gains the parent description only for one match value and a non-empty
						// description.
						bool isAbsolute = false;
						if (reference.Contains(StringResolver.Decode(-75950693)) || reference.Contains(StringResolver.Decode(-75669096))) {
							isAbsolute = true;
						}
						path = reference.Replace(StringResolver.Decode(-75950699), string.Empty);
						path = path.Replace(StringResolver.Decode(-75950684), string.Empty);
						path = path.Replace(StringResolver.Decode(-75950659), string.Empty);
						if (!isAbsolute && matchAttribute != null && matchAttribute.Value == StringResolver.Decode(-75950773) && Parent.Description != string.Empty) {
							path = Parent.Description + StringResolver.Decode(-75678977) + path;
						}
					} else if (matchAttribute != null && matchAttribute.Value == StringResolver.Decode(-75517454)) {
						path = GetText();
					} else if (Parent.Description != null && !bindingDisabled) {
						path = Parent.Description + StringResolver.Decode(-75678977) + GetText();
						path = path.Replace(StringResolver.Decode(-75950684), string.Empty);
						path = path.Replace('.', '/');
					}
				}
				// Dots become slashes for the XPath query, so a.b.c becomes a/b/c.
				if (path != string.Empty) {
					path = path.Replace(StringResolver.Decode(-75950684), string.Empty);
					path = path.Replace('.', '/');
					// The query root is the parent's full name up to its first dot, cleaned,
					// joined to the path and prefixed.
					string query = Parent.FullName.Split(separators)[0];
					query = query.Replace(StringResolver.Decode(-75950779), string.Empty);
					query = query + StringResolver.Decode(-75671065) + path;
					query = StringResolver.Decode(-75679002) + query;
					if (document != null) {
						XmlNode dataNode = document.SelectSingleNode(query);
						if (dataNode != null) {
							if (dataNode.FirstChild != null) {
								// Pattern matches are stripped before parsing; a node without
								// children leaves the number unchanged.
								string digits = Regex.Replace(dataNode.FirstChild.InnerText, StringResolver.Decode(-75951669), string.Empty);
								SetNumericValue(double.Parse(digits));
							}
						} else if (Parent.Description != null && !bindingDisabled) {
							query = Parent.FullName.Split(separators)[0];
							query = query.Replace(StringResolver.Decode(-75950779), string.Empty);
							path = Parent.Description + StringResolver.Decode(-75678977) + GetText();
							path = path.Replace(StringResolver.Decode(-75950684), string.Empty);
							path = path.Replace('.', '/');
							query = query + StringResolver.Decode(-75671065) + path;
							query = StringResolver.Decode(-75679002) + query;
							dataNode = document.SelectSingleNode(query);
							if (dataNode != null && dataNode.FirstChild != null) {
								string digits = Regex.Replace(dataNode.FirstChild.InnerText, StringResolver.Decode(-75951669), string.Empty);
								SetNumericValue(double.Parse(digits));
							}
						}
					}
				}
			} catch {
			}
			// This lookup always runs, so a match here replaces any value found through the
			// binding.
			FullName = Parent.FullName;
			string fullPath;
			if (FullName != string.Empty) {
				fullPath = FullName + StringResolver.Decode(-75678977) + GetText();
			} else {
				fullPath = GetText();
			}
			if (document != null) {
				// A part holding the marker keeps the text two characters past its ']'. For
				// example, a matching "0].Total" has ']' at 1, so start is 3 and "Total" is added.
				// Shorter parts add nothing.
				string[] parts = fullPath.Split(new char[] { '[' });
				string query = string.Empty;
				foreach (string part in parts) {
					if (part.Contains(StringResolver.Decode(-75684651))) {
						int start = part.IndexOf(']') + 2;
						if (part.Length > start) {
							query = query + StringResolver.Decode(-75671065) + part.Substring(start);
						}
					} else {
						query += part;
					}
				}
				query = StringResolver.Decode(-75679002) + query;
				// Each pass cuts from the character before the token up to the next separator,
				// then trims trailing slashes.
				while (query.Contains(StringResolver.Decode(-75684154))) {
					int position = query.IndexOf(StringResolver.Decode(-75684154));
					if (position != -1) {
						string head = query.Substring(0, position - 1);
						string tail = query.Substring(position);
						int slash = tail.IndexOf(StringResolver.Decode(-75671065));
						string rest = string.Empty;
						if (slash != -1) {
							rest = tail.Substring(slash);
						}
						query = head + rest;
						query = query.TrimEnd(new char[] { '/' });
					}
				}
				XmlNodeList nodes = document.SelectNodes(query);
				// Parent.CountNamed picks which match to use: a result of 2 uses the third node,
				// and fewer nodes leave the number unchanged.
				int index = Parent.CountNamed(GetText());
				if (nodes != null && nodes.Count > index) {
					XmlNode match = nodes[index];
					if (match != null && match.FirstChild != null && match.FirstChild.InnerText != string.Empty) {
						// This text is parsed unstripped and outside the try block, so non-numeric
						// text throws to the caller.
						SetNumericValue(double.Parse(match.FirstChild.InnerText));
					}
				}
			}
		}
	}
	internal void Draw(PageCanvas canvas, RectangleF bounds) {
		// A missing font, or one under 1 unit high, becomes 10-point Helvetica before any
		// measuring.
		if (GetFont() == null) {
			SetFont(new StandardFontMetrics(Standard14Font.Helvetica, 10f, FontStyle2.Regular));
		} else if (GetFont().MeasureHeight() < 1f) {
			SetFont(new StandardFontMetrics(Standard14Font.Helvetica, 10f, FontStyle2.Regular));
		}
		SizeF size = ComputeSize();
		Paragraph2 paragraph = new Paragraph2();
		paragraph.SetVerticalAlignment((VerticalAlignment)GetVerticalAlign());
		paragraph.SetAlignment(MapAlignment(GetHorizontalAlign()));
		RectangleF contentBounds = default(RectangleF);
		// The origin is the bounds inset by the format's left and top margins. The size is the
		// computed size less both margins, so a width of 100 with left 2 and right 3 gives 95.
		contentBounds.Location = new PointF(bounds.X + GetFormat().GetLeft(), bounds.Y + GetFormat().GetTop());
		contentBounds.Size = new SizeF(size.Width - (GetFormat().GetRight() + GetFormat().GetLeft()), size.Height - (GetFormat().GetTop() + GetFormat().GetBottom()));
		if (contentBounds.Height > 0f) {
			bool skipBackground = false;
			// With no action, a parent flowing as a row suppresses the additional action's
			// drawing.
			if (GetAction() == null && Parent is ReportItem && ((ReportItem)Parent).FlowDirection() == BlockDirection.Row) {
				skipBackground = true;
			}
			if (GetAdditionalAction() != null && GetAdditionalAction().GetVisibility() != Visibility.Hidden && GetAdditionalAction().GetVisibility() != Visibility.Invisible && !skipBackground) {
				GetAdditionalAction().Draw(canvas, bounds);
			}
			if (GetOwner() != Visibility.Hidden && GetContent() != null) {
				if (GetContent().GetFont() == null) {
					GetContent().SetFont(GetFont());
				}
				// Grows the content to one font height when the margins can absorb it. Content 8,
				// font 10 and margins totalling 4 give 12 ≥ 10, so the height becomes 10.
				if (contentBounds.Height < GetContent().GetFont().MeasureHeight() && contentBounds.Height + (GetFormat().GetTop() + GetFormat().GetBottom()) >= GetContent().GetFont().MeasureHeight()) {
					contentBounds.Height = GetContent().GetFont().MeasureHeight();
				}
				GetContent().Draw(canvas, contentBounds, GetRotationDegrees());
			}
			RectangleF textBounds = ArrangeBounds(contentBounds, GetRotation(), GetContent());
			if (GetOwner() != Visibility.Hidden) {
				if (GetColor().IsEmpty()) {
					SetColor((DeviceColor)Color.Black);
				}
				string format = string.Empty;
				if (!double.IsNaN(GetNumericValue())) {
					if (textBounds.Height < GetFont().MeasureHeight() && textBounds.Height + (GetFormat().GetTop() + GetFormat().GetBottom()) >= GetFont().MeasureHeight()) {
						textBounds.Height = GetFont().MeasureHeight();
						heightAdjusted = true;
					}
					// A format is built only when the code contains a '.': the decoded base plus
					// one decoded piece per character after the first dot, so ".00" adds two.
					if (GetFormatCode() != string.Empty) {
						string[] formatParts = GetFormatCode().Split(new char[] { '.' });
						if (formatParts.Length > 1) {
							format = StringResolver.Decode(-75951675);
							string decimals = formatParts[1];
							for (int i = 0; i < decimals.Length; i++) {
								format += StringResolver.Decode(-75684773);
							}
						}
					}
				}
				string text = string.Empty;
				// A NaN value leaves the text empty, yet boxes and backgrounds are still drawn.
				if (!double.IsNaN(GetNumericValue())) {
					if (format != string.Empty) {
						text = GetNumericValue().ToString(format);
					} else {
						text = GetNumericValue().ToString();
					}
				}
				if (GetCellCount() > 0) {
					// Boxes are drawn into a form at its own origin, while cellArea keeps the page
					// position used to place it.
					RectangleF cellArea = textBounds;
					textBounds.Location = PointF.Empty;
					PdfPage3 form = new PdfPage3(textBounds.Size);
					// Boxes share the width equally, so 120 over 6 cells gives 20 each.
					float cellWidth = textBounds.Width / GetCellCount();
					Pen2 pen = null;
					CloneableNode brush = null;
					if (GetAction() != null && GetAction().GetVisibility() != Visibility.Hidden) {
						pen = GetAction().GetPen();
						brush = GetAction().CreateBrush(bounds);
					}
					char[] characters = null;
					if (!string.IsNullOrEmpty(text)) {
						characters = text.ToCharArray();
					}
					RectangleF cell = new RectangleF(textBounds.X, textBounds.Y, cellWidth, textBounds.Height);
					for (int i = 0; i < GetCellCount(); i++) {
						if (GetAction() != null && GetAction().GetVisibility() != Visibility.Hidden) {
							form.GetOrCreateWriter().PaintRectangle(pen, brush, cell);
						}
						// Characters fill the boxes in order; those past the count are dropped,
						// and a shorter text leaves boxes empty.
						if (characters != null && characters.Length > i) {
							paragraph.SetAlignment(TextAlignment.Center);
							form.GetOrCreateWriter().DrawString(characters[i].ToString(), GetFont(), new ColorStyle(GetColor()), cell, paragraph);
						}
						cell.X += cellWidth;
					}
					// PushState and PopState bracket the move, the negated-rotation SetLeading
					// call and the placement, and must stay paired.
					canvas.PushState();
					canvas.MoveTo(cellArea.X, cellArea.Y);
					canvas.SetLeading((float)(-GetRotationDegrees()));
					RectangleF rotatedArea = RotateRectangle(cellArea);
					canvas.DrawForm(form, rotatedArea.Location);
					canvas.PopState();
					return;
				}
				if (GetAction() != null && GetAction().GetVisibility() != Visibility.Hidden) {
					GetAction().Draw(canvas, textBounds);
				}
				// Unrotated text is drawn directly, padded unless the height was already adjusted.
				if (GetRotation() == Rotation.RotateAngle0) {
					canvas.DrawString(text, GetFont(), new ColorStyle(GetColor()), heightAdjusted ? textBounds : ApplyPadding(textBounds), paragraph);
					return;
				}
				// Rotated text uses the same bracketed move and negated rotation, and is drawn
				// into RotateRectangle's bounds.
				canvas.PushState();
				if (!heightAdjusted) {
					textBounds = ApplyPadding(textBounds);
				}
				canvas.MoveTo(textBounds.X, textBounds.Y);
				canvas.SetLeading((float)(-GetRotationDegrees()));
				RectangleF rotatedBounds = RotateRectangle(textBounds);
				canvas.DrawString(text, GetFont(), new ColorStyle(GetColor()), rotatedBounds, paragraph);
				canvas.PopState();
			}
		}
	}
	/// <summary>
	/// Horizontal padding always applies; vertical padding only without height adjustment. For
	/// example, x 10, width 100, left 2 and right 3 give x 12 and width 95.
	/// </summary>
	private RectangleF ApplyPadding(RectangleF rect) {
		if (padding != null) {
			rect.X = rect.X + padding.GetLeft();
			rect.Width = rect.Width - (padding.GetLeft() + padding.GetRight());
			if (!heightAdjusted) {
				rect.Y = rect.Y + padding.GetTop();
				rect.Height = rect.Height - (padding.GetTop() + padding.GetBottom());
			}
		}
		return rect;
	}
	internal SizeF GetPreferredSize() {
		// Only non-positive sides are read from the node; if both attributes exist, the later one
		// wins.
		if (GetHeight() <= 0f) {
			if (Node.Attributes[StringResolver.Decode(-75950736)] != null) {
				SetHeight(ParseLength(Node.Attributes[StringResolver.Decode(-75950736)].Value));
			}
			if (Node.Attributes[StringResolver.Decode(-75950747)] != null) {
				SetHeight(ParseLength(Node.Attributes[StringResolver.Decode(-75950747)].Value));
			}
		}
		if (GetWidth() <= 0f) {
			if (Node.Attributes[StringResolver.Decode(-75950765)] != null) {
				SetWidth(ParseLength(Node.Attributes[StringResolver.Decode(-75950765)].Value));
			}
			if (Node.Attributes[StringResolver.Decode(-75950738)] != null) {
				SetWidth(ParseLength(Node.Attributes[StringResolver.Decode(-75950738)].Value));
			}
		}
		// Quarter-turn rotations swap the sides, so 50 wide by 20 high reports 20 by 50.
		if (GetRotation() == Rotation.RotateAngle270 || GetRotation() == Rotation.RotateAngle90) {
			return new SizeF(GetHeight(), GetWidth());
		}
		return new SizeF(GetWidth(), GetHeight());
	}
	internal void UpdateXmlNode() {
		SaveToXml();
		// The element name is the lowercased enum name, so Float gives "float"; children for other
		// types are left in place.
		string typeName = GetDataType().ToString().ToLower();
		if (Node[StringResolver.Decode(-75634055)] != null) {
			if (Node[StringResolver.Decode(-75634055)][typeName] == null) {
				XmlNode typeNode = Node.OwnerDocument.CreateNode(XmlNodeType.Element, typeName, string.Empty);
				Node[StringResolver.Decode(-75634055)].AppendChild(typeNode);
			}
		} else {
			XmlNode valueNode = Node.OwnerDocument.CreateNode(XmlNodeType.Element, StringResolver.Decode(-75634055), string.Empty);
			XmlNode typeNode = valueNode.OwnerDocument.CreateNode(XmlNodeType.Element, typeName, string.Empty);
			valueNode.AppendChild(typeNode);
			Node.AppendChild(valueNode);
		}
		XmlElement layoutNode = Node[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951474)];
		if (layoutNode != null) {
			if (layoutNode[StringResolver.Decode(-75952088)] != null) {
				XmlNode combNode = layoutNode[StringResolver.Decode(-75952088)];
				// A non-positive count removes the comb element; otherwise its count attribute is
				// updated or added, creating the element when absent.
				if (GetCellCount() <= 0) {
					layoutNode.RemoveChild(combNode);
				} else if (combNode.Attributes[StringResolver.Decode(-75952089)] != null) {
					combNode.Attributes[StringResolver.Decode(-75952089)].Value = GetCellCount().ToString();
				} else {
					SetAttribute(combNode, StringResolver.Decode(-75952089), GetCellCount().ToString());
				}
			} else if (GetCellCount() > 0) {
				XmlNode combNode = Node.OwnerDocument.CreateNode(XmlNodeType.Element, StringResolver.Decode(-75952088), string.Empty);
				SetAttribute(combNode, StringResolver.Decode(-75952089), GetCellCount().ToString());
				layoutNode.AppendChild(combNode);
			}
		}
		// The action is saved into the nested layout element first, then into a direct child, and
		// otherwise into a new element under the nested layout.
		if (GetAction() != null) {
			if (Node[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951474)][StringResolver.Decode(-75591752)] != null) {
				GetAction().SaveToXml(Node[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951474)][StringResolver.Decode(-75591752)]);
				return;
			}
			if (Node[StringResolver.Decode(-75591752)] != null) {
				GetAction().SaveToXml(Node[StringResolver.Decode(-75591752)]);
				return;
			}
			XmlNode actionNode = Node.OwnerDocument.CreateNode(XmlNodeType.Element, StringResolver.Decode(-75591752), string.Empty);
			GetAction().SaveToXml(actionNode);
			Node[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951474)].AppendChild(actionNode);
		}
	}
	internal void WriteXml(XmlWriter writer, ReportItem root) {
		TextFieldWidget field = root.Scope.FindField(FullName) as TextFieldWidget;
		if (field != null && !double.IsNaN(GetNumericValue())) {
			field.Text(GetNumericValue().ToString());
		}
		// Empty text writes nothing and skips UpdateXmlNode, which changes the template node, not
		// the writer.
		if (!string.IsNullOrEmpty(GetText())) {
			writer.WriteStartElement(GetText());
			if (!double.IsNaN(GetNumericValue())) {
				writer.WriteString(GetNumericValue().ToString());
			}
			UpdateXmlNode();
			writer.WriteEndElement();
		}
	}
}
