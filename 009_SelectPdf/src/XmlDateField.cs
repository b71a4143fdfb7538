/*
 * A date, time or date-time form field that reads its kind, picture format and value from a form
 * field node and a separate data document. It draws the formatted value onto a page canvas inside
 * borders and margins, and writes the value back to the field node and to an output writer.
 * LoadFromXml must run first, because it sets Node, FormatSource and the value that formatting,
 * drawing and writing read later. GetCustomFormat turns FormatSource into a pattern the first time
 * it is asked and keeps the result in dateformat. IsDateSet decides whether the parsed value or
 * the unparsed RawText is shown.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Xml;

internal sealed class XmlDateField : AnnotationBase2 {
	// create parsed value
	internal DateTime? DateValue = null;

	/// <summary>
	/// Set to true by every setter and also by ClearDate, so a cleared field draws and writes its
	/// empty formatted value and never falls back to RawText.
	/// </summary>
	internal bool IsDateSet;
	#region constructors
	internal string LabelText = string.Empty;
	/// <summary>
	/// Filled from format/picture, or, when that is absent, from the inner text of
	/// value/dateTime/text.
	/// </summary>
	internal string FormatSource = string.Empty;
	/// <summary>
	/// Keeps data text that Convert.ToDateTime could not turn into a date; it is drawn only while
	/// IsDateSet is false.
	/// </summary>
	internal string RawText = string.Empty;
	/// <summary>
	/// Stays null unless a value/dateTime/speak node exists, in which case ApplyTextMargins leaves
	/// the bounds unchanged.
	/// </summary>
	private Margins textMargins;
	/// <summary>
	/// Only DrawDateField sets this, and nothing resets it, so once it is true every later draw
	/// skips the top and bottom text margins.
	/// </summary>
	private bool heightAdjusted;

	/// <summary>
	/// Initializes a new XmlDateField object.
	/// </summary>
	public XmlDateField()
		: base() {
	}
	#endregion

	#region public interface
	/// <summary>
	/// Gets the field value, or the minimum date when no value is set.
	/// </summary>
	public DateTime GetDateOrMin() {
		return (this.DateValue != null) ? this.DateValue.GetValueOrDefault() : DateTime.MinValue;
	}

	/// <summary>
	/// Sets the field value.
	/// </summary>
	public void SetDateValue(DateTime value) {
		this.DateValue = value;
		this.IsDateSet = true;
	}

	/// <summary>
	/// Unlike SetDateValue this accepts null, which clears the value but still marks it as set, the
	/// same as ClearDate.
	/// </summary>
	internal void SetDateNullable(DateTime? value) {
		this.DateValue = value;
		this.IsDateSet = true;
	}

	private DateFormatKind formatKind;

	/// <summary>
	/// Gets the date field type. Allowed values are Date, DateTime, Time.
	/// </summary>
	public DateFormatKind GetFormatKind() {
		return this.formatKind;
	}

	/// <summary>
	/// Sets the date field type. Allowed values are Date, DateTime, Time.
	/// </summary>
	public void SetFormatKind(DateFormatKind value) {
		this.formatKind = value;
	}

	string dateformat = string.Empty;

	/// <summary>
	/// Gets the format of date. 
	/// </summary>
	public string GetCustomFormat() {
		// A pattern is resolved only when none is stored and FormatSource has text; an empty
		// result is not kept, so the resolution runs again on the next call.
		if (string.IsNullOrEmpty(this.dateformat) && !string.IsNullOrEmpty(this.FormatSource)) {
			SetDateFormat();
		}
		return this.dateformat;
	}

	/// <summary>
	/// Sets the format of date. 
	/// </summary>
	public void SetCustomFormat(string value) {
		// Storing a non-empty pattern here stops GetCustomFormat from deriving one from
		// FormatSource.
		this.dateformat = value;
	}

	/// <summary>
	/// Splits FormatSource with ExtractCategory and ExtractSubtype, resolves each part through
	/// XmlDocumentWriter, and joins both with a space for DateTime.
	/// </summary>
	void SetDateFormat() {
		XmlDocumentWriter afd = new XmlDocumentWriter();
		string date = ExtractCategory(this.FormatSource);
		string time = ExtractSubtype(this.FormatSource);

		// Because the result is stored, the kind must already be set when this first runs; a later
		// kind change does not re-resolve the stored pattern.
		switch (GetFormatKind()) {
			case DateFormatKind.Date:
				this.dateformat = afd.ResolveDateFormatName(date);
				break;

			case DateFormatKind.Time:
				this.dateformat = afd.ResolveTimeFormatName(time);
				break;

			case DateFormatKind.DateTime:
				this.dateformat = afd.ResolveDateFormatName(date) + " " + afd.ResolveTimeFormatName(time);
				break;
		}
	}

	/// <summary>
	/// Clears the field value.
	/// </summary>
	public void ClearDate() {
		this.DateValue = null;
		this.IsDateSet = true;
	}
	#endregion


	#region protected interface
	/// <summary>
	/// Order matters: the ui child sets the kind, then the format and margins are read, then the
	/// value is taken from the data document, and a value found by the indexed path at the end
	/// replaces any found earlier.
	/// </summary>
	internal void LoadFromXml(System.Xml.XmlNode node, System.Xml.XmlDocument docXFA) {
		this.Node = node;

		// Only "field" elements get base loading and kind detection from the ui child; other nodes
		// go straight to format and value handling.
		if (node.Name == "field") {
			LoadFromXml(this.Node);

			if (node["ui"] != null) {
				if (node["ui"]["text"] != null) {
					// The else-if chain gives text priority over dateTimeEdit, and dateTimeEdit
					// priority over timeEdit. FormatSource has not been read yet at this point, so
					// ParseDate uses whatever custom pattern is already stored.
					this.SetFormatKind(DateFormatKind.Date);
					string strVal = node["ui"]["text"].InnerText;
					if (!string.IsNullOrEmpty(strVal)) {
						DateTime? val = ParseDate(strVal);
						if (val != null) {
							SetDateValue(val.Value);
						}
					}
				}
				else if (node["ui"]["dateTimeEdit"] != null) {
					this.SetFormatKind(DateFormatKind.DateTime);
					string strVal = node["ui"]["dateTimeEdit"].InnerText;
					if (!string.IsNullOrEmpty(strVal)) {
						DateTime? val = ParseDate(strVal);
						if (val != null) {
							SetDateValue(val.Value);
						}
					}
				}
				else if (node["ui"]["timeEdit"] != null) {
					this.SetFormatKind(DateFormatKind.Time);
					string strVal = node["ui"]["timeEdit"].InnerText;
					if (!string.IsNullOrEmpty(strVal)) {
						DateTime? val = ParseDate(strVal);
						if (val != null) {
							SetDateValue(val.Value);
						}
					}
				}
			}
		}

		if (node["format"] != null && node["format"]["picture"] != null) {
			this.FormatSource = node["format"]["picture"].InnerText;
		}

		if (node["value"]?["dateTime"]?["text"] != null) {
			LoadAction((XmlNode)node["value"]["dateTime"]["text"], false);
		}

		if (node["value"]?["dateTime"]?["speak"] != null) {
			// A fresh Margins is filled from the speak node's attributes and is later applied
			// around the drawn text.
			this.textMargins = new Margins();
			ApplyLayoutAttributes((XmlNode)node["value"]["dateTime"]["speak"], this.textMargins);
		}

		// The value text is used as the format source only when no picture was found.
		if (this.FormatSource == string.Empty && node["value"]?["dateTime"]?["text"] != null) {
			this.FormatSource = node["value"]["dateTime"]["text"].InnerText;
		}

		// if value is specified without date type, try to get the value infering the date time format
		try {
			// Used to keep the part of Parent.FullName before its first dot.
			char[] sep = new char[] {
				'.'
			};
			string valueName = string.Empty;
			bool choicesSpecified = false;
			if (node["items"] != null) {
				XmlNode choicesNode = node["items"];
				// Any save value other than "1" counts as choices being given, which blocks the
				// description-based path below.
				if (choicesNode.Attributes["save"] != null && choicesNode.Attributes["save"].Value != "1") {
					choicesSpecified = true;
				}
				if (choicesNode.Attributes["presence"] != null) {
					string choicesPresence = choicesNode.Attributes["presence"].Value;
					bool isRelative = false;
					// Relative references are not prefixed with the parent's description.
					if (choicesPresence.Contains("..") || choicesPresence.Contains("$.")) {
						isRelative = true;
					}

					// Example: presence "xfa.group.when" with save "1" and Description "sub"
					// becomes "group.when", then "sub.group.when", and at the path step
					// "sub/group/when".
					valueName = choicesPresence.Replace("$.", string.Empty);
					valueName = valueName.Replace("$", string.Empty);
					valueName = valueName.Replace("xfa.", string.Empty);

					if (!isRelative && choicesNode.Attributes["save"] != null && choicesNode.Attributes["save"].Value == "1" && this.Parent.Description != string.Empty) {
						valueName = this.Parent.Description + "." + valueName;
					}
				}
				else if (choicesNode.Attributes["save"] != null && choicesNode.Attributes["save"].Value == "2") {
					// save "2" looks up the data by the field's own name.
					valueName = this.GetText();
				}
				else if (this.Parent.Description != null && !choicesSpecified) {
					// add fromat name for save=0 choicesNode
					valueName = this.Parent.Description + "." + this.GetText();
					valueName = valueName.Replace("xfa.", string.Empty);
					valueName = valueName.Replace('.', '/');
				}
			}

			// Example: Parent.FullName "data.x" and valueName "sub/group/when" give "data", then
			// "data/sub/group/when", then the XPath "/data/sub/group/when".
			if (valueName != string.Empty) {
				valueName = valueName.Replace("xfa.", string.Empty);
				valueName = valueName.Replace('.', '/');

				string probableParent = this.Parent.FullName.Split(sep)[0];
				probableParent = probableParent.Replace("/form1", string.Empty);
				probableParent = probableParent + "/" + valueName;
				probableParent = "/" + probableParent;

				if (docXFA != null) {
					XmlNode valueNode = docXFA.SelectSingleNode(probableParent);
					if (valueNode != null) {

						// this node contains the date time value
						if (valueNode.FirstChild != null) {
							// The pattern goes in as ShortDatePattern; on a failed conversion the
							// raw text is kept in RawText and the value stays unset.
							try {
								DateTimeFormatInfo memberFormatInfo = new DateTimeFormatInfo();
								memberFormatInfo.ShortDatePattern = NormalizeLabel(this.GetCustomFormat());
								this.SetDateValue(System.Convert.ToDateTime(valueNode.FirstChild.InnerText, memberFormatInfo));
							}
							catch (Exception) {
								this.RawText = valueNode.FirstChild.InnerText;
							}
						}
					}
					else if (this.Parent.Description != null && !choicesSpecified) {
						// choices may contian always the format name for unhidden fields ..
						probableParent = this.Parent.FullName.Split(sep)[0];
						// When the first path finds nothing, the lookup is retried with the parent
						// description plus the field name, even if an items presence was given.
						probableParent = probableParent.Replace("/form1", string.Empty);
						valueName = this.Parent.Description + "." + this.GetText();
						valueName = valueName.Replace("xfa.", string.Empty);
						valueName = valueName.Replace('.', '/');
						probableParent = probableParent + "/" + valueName;
						probableParent = "/" + probableParent;

						valueNode = docXFA.SelectSingleNode(probableParent);
						if (valueNode != null && valueNode.FirstChild != null) {
							try {
								DateTimeFormatInfo memberFormatInfo = new DateTimeFormatInfo();
								memberFormatInfo.ShortDatePattern = NormalizeLabel(this.GetCustomFormat());
								this.SetDateValue(System.Convert.ToDateTime(valueNode.FirstChild.InnerText, memberFormatInfo));
							}
							catch (Exception) {
								this.RawText = valueNode.FirstChild.InnerText;
							}
						}
					}
				}
			}
		}
		catch {
			// cannot get a date value from form
			// this date will have null value
		}

		// The field's own path is the parent's full name plus its name, e.g. "form[0].sub[0]" and
		// "date" give "form[0].sub[0].date".
		this.FullName = this.Parent.FullName;
		string rawName = string.Empty;
		if (this.FullName != string.Empty) {
			rawName = this.FullName + "." + this.GetText();
		}
		else {
			rawName = this.GetText();
		}

		if (docXFA != null) {
			// Index brackets are removed: each piece containing "]" drops that bracket and the
			// next character. "form", "0].sub", "0].date" become "form/sub/date", then
			// "/form/sub/date".
			string[] splitName = rawName.Split('[');
			string parentNodePath = string.Empty;
			foreach (string name in splitName) {
				if (name.Contains("]")) { //also get the value after ]
					int nodeNameEnd = name.IndexOf(']') + 2;
					if (name.Length > nodeNameEnd) {
						parentNodePath = parentNodePath + "/" + name.Substring(nodeNameEnd);
					}
				}
				else {
					parentNodePath += name;
				}
			}
			parentNodePath = "/" + parentNodePath;

			// trim: '/' character at the and and twice '/' in the middle
			while (parentNodePath.Contains("//")) {
				int ind = parentNodePath.IndexOf("//");
				if (ind != -1) {
					string cutedParentNodePath = parentNodePath.Substring(0, ind - 1);
					string restOfParentNodePath = parentNodePath.Substring(ind);
					int secondInd = restOfParentNodePath.IndexOf("/");
					string restOfParentNodePathRemovedInd = string.Empty;
					if (secondInd != -1) {
						restOfParentNodePathRemovedInd = restOfParentNodePath.Substring(secondInd);
					}

					parentNodePath = cutedParentNodePath + restOfParentNodePathRemovedInd;
					parentNodePath = parentNodePath.TrimEnd('/');
				}
			}

			// CountNamed on the parent picks which occurrence of a repeated name this field is;
			// the value is replaced only when the node exists and its text parses.
			XmlNodeList nodeList = docXFA.SelectNodes(parentNodePath);
			int currentNodeIndex = this.Parent.CountNamed(this.GetText());
			if (nodeList != null && nodeList.Count > currentNodeIndex) {
				XmlNode currentNode = nodeList[currentNodeIndex];
				if (currentNode != null && currentNode.FirstChild != null) {
					DateTime? val = ParseDate(currentNode.FirstChild.InnerText);
					if (val != null) {
						SetDateValue(val.Value);
					}
				}
			}
		}
	}

	/// <summary>
	/// Empty text gives null. Otherwise the custom pattern is tried through Convert.ToDateTime,
	/// then an invariant-culture TryParse, and null is returned only when both fail.
	/// </summary>
	private DateTime? ParseDate(string value) {
		if (value != string.Empty) {
			try {
				DateTimeFormatInfo memberFormatInfo = new DateTimeFormatInfo();
				memberFormatInfo.ShortDatePattern = NormalizeLabel(this.GetCustomFormat());
				DateTime parsedDate = System.Convert.ToDateTime(value, memberFormatInfo);
				return parsedDate;
			}
			catch {
				DateTime result = new DateTime();
				if (System.DateTime.TryParse(value, System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, out result)) {
					return result;
				}
			}
		}
		return null;
	}
	
	internal void UpdateXmlNode() {
		
		SaveToXml();

		// Date yields "text", Time yields "timeEdit" and DateTime yields "dateTimeEdit", and these
		// names are what the existing ui children are compared against.
		string fieldType = this.GetFormatKind().ToString().ToLower();
		if (this.GetFormatKind() == DateFormatKind.DateTime) {
			fieldType = "dateTimeEdit";
		}
		else if (this.GetFormatKind() == DateFormatKind.Date) {
			fieldType = "text";
		}
		else if (this.GetFormatKind() == DateFormatKind.Time) {
			fieldType = "timeEdit";
		}

		if (this.Node["ui"] != null) {
			// Each existing ui child whose name differs from fieldType is removed and replaced by
			// a fieldType element holding the value text.
			if (this.Node["ui"]["text"] != null && fieldType != "text") { // date
				XmlNode nodeText = this.Node["ui"]["text"];
				this.Node["ui"].RemoveChild(nodeText);
				AppendUiNode(fieldType);
			}
			if (this.Node["ui"]["dateTimeEdit"] != null && fieldType != "dateTimeEdit") { // dateTime
				XmlNode nodeDateTimeEdit = this.Node["ui"]["dateTimeEdit"];
				this.Node["ui"].RemoveChild(nodeDateTimeEdit);
				AppendUiNode(fieldType);
			}
			if (this.Node["ui"]["timeEdit"] != null && fieldType != "timeEdit") { // time
				XmlNode nodeTimeEdit = this.Node["ui"]["timeEdit"];
				this.Node["ui"].RemoveChild(nodeTimeEdit);
				AppendUiNode(fieldType);
			}
		}
		else {
			// A newly created ui node gets an empty fieldType child, unlike AppendUiNode, which
			// also writes the value.
			XmlNode uiNode = this.Node.OwnerDocument.CreateNode(XmlNodeType.Element, "ui", string.Empty);
			XmlNode fieldTypeNode = uiNode.OwnerDocument.CreateNode(XmlNodeType.Element, fieldType, string.Empty);
			uiNode.AppendChild(fieldTypeNode);
			this.Node.AppendChild(uiNode);
		}

		// make value node
		if (GetAction() != null) {
			if (this.Node["value"]?["dateTime"]?["text"] != null) {
				GetAction().SaveToNode((XmlNode)this.Node["value"]["dateTime"]["text"]);
			}
			else if (this.Node["format"] != null) {
				GetAction().SaveToNode((XmlNode)this.Node["format"]);
			}
			else {
				XmlNode node;
				node = this.Node.OwnerDocument.CreateNode(XmlNodeType.Element, "format", string.Empty);
				GetAction().SaveToNode(node);
				if (this.Node["value"] == null) {
					this.Node.AppendChild(this.Node.OwnerDocument.CreateNode(XmlNodeType.Element, "value", string.Empty));
				}
				if (this.Node["value"]["dateTime"] == null) {
					this.Node["value"].AppendChild(this.Node.OwnerDocument.CreateNode(XmlNodeType.Element, "dateTime", string.Empty));
				}
				this.Node["value"]["dateTime"].AppendChild(node);
			}
		}
	}

	private void AppendUiNode(string nodeName) {
		XmlNode newNode = this.Node.OwnerDocument.CreateNode(XmlNodeType.Element, nodeName, string.Empty);
		// A nullable with no value turns into an empty string; otherwise the text uses the
		// invariant culture's default format.
		newNode.InnerText = this.DateValue.HasValue ? this.DateValue.Value.ToString(CultureInfo.InvariantCulture) : string.Empty;
		this.Node["ui"].AppendChild(newNode);
	}

	/// <summary>
	/// Uses the same formatting rules as WriteXml: the stored custom pattern, normalized, overrides
	/// the name-resolved pattern. Unlike WriteXml, DateTime without a pattern shows only the date
	/// part, in the current culture.
	/// </summary>
	private string FormatDateValue() {
		string result = string.Empty;
		if (!this.DateValue.HasValue) {
			return result;
		}
		XmlDocumentWriter afd = new XmlDocumentWriter();
		switch (GetFormatKind()) {
			case DateFormatKind.Date:
				string dateformat1 = afd.ResolveDateFormatName(this.FormatSource);
				if (!string.IsNullOrEmpty(GetCustomFormat())) {
					dateformat1 = NormalizeLabel(GetCustomFormat());
				}

				result = this.DateValue.Value.ToString(dateformat1, System.Globalization.CultureInfo.InvariantCulture);
				break;

			case DateFormatKind.DateTime:
				DateTime dateTimeVal = this.DateValue.Value;
				dateTimeVal = dateTimeVal.Date;
				result = dateTimeVal.ToString();
				if (!string.IsNullOrEmpty(GetCustomFormat())) {
					result = this.DateValue.Value.ToString(NormalizeLabel(GetCustomFormat()), System.Globalization.CultureInfo.InvariantCulture);
				}
				break;

			case DateFormatKind.Time:
				string timeformat = afd.ResolveTimeFormatName(this.FormatSource);
				if (!string.IsNullOrEmpty(GetCustomFormat())) {
					timeformat = NormalizeLabel(GetCustomFormat());
				}
				result = this.DateValue.Value.ToString(timeformat, System.Globalization.CultureInfo.InvariantCulture);
				break;
		}

		return result;
	}

	/// <summary>
	/// Example: field size 100x20 with format margins left 2, right 3, top 1, bottom 1 gives an
	/// inner box offset by (2, 1) with size 95x18.
	/// </summary>
	internal void DrawDateField(PageCanvas owner, RectangleF boundsFrom) {
		// A missing font, or one measuring under one unit high, falls back to Helvetica 10.
		if (GetFont() == null) {
			SetFont(new StandardFontMetrics(Standard14Font.Helvetica, 10, FontStyle2.Regular));
		}
		else if (GetFont().MeasureHeight() < 1) {
			SetFont(new StandardFontMetrics(Standard14Font.Helvetica, 10, FontStyle2.Regular));
		}

		string valueString;
		SizeF fieldSize = this.MeasureSize();
		Paragraph2 def = new Paragraph2();
		def.SetVerticalAlignment((VerticalAlignment)GetVerticalAlign());
		def.SetHorizontalAlignment(MapAlignment(GetHorizontalAlign()));

		RectangleF boundsTo = new RectangleF();
		PointF loc = new PointF(boundsFrom.Location.X + this.GetFormat().GetLeft(), boundsFrom.Location.Y + this.GetFormat().GetTop());
		boundsTo.Location = loc;
		boundsTo.Size = new SizeF(
			fieldSize.Width - (this.GetFormat().GetRight() + this.GetFormat().GetLeft()),
			fieldSize.Height - (this.GetFormat().GetTop() + this.GetFormat().GetBottom()));

		// Nothing at all is drawn when the margins use up the whole height.
		if (boundsTo.Height > 0) {
			bool hasSubForm = false;
			if (this.GetAction() == null) {
				// Without an action, a parent ReportItem that flows in rows suppresses drawing of
				// the additional action.
				hasSubForm = this.Parent is ReportItem && ((ReportItem)this.Parent).FlowDirection() == BlockDirection.Row? true: false;
			}
			if (this.GetAdditionalAction() != null && this.GetAdditionalAction().GetVisibility() != Visibility.Hidden && this.GetAdditionalAction().GetVisibility() != Visibility.Invisible && !hasSubForm) {
				this.GetAdditionalAction().Draw(owner, boundsFrom);
			}

			// borders
			if (this.GetOwner() != Visibility.Invisible && this.GetContent() != null) {
				if (this.GetContent().GetFont() == null) {
					this.GetContent().SetFont(this.GetFont()); 
				}
				// A box too short for the font is raised to the font height when adding back the
				// top and bottom margins would fit it. Example: font 12, height 10, margins 1 and
				// 1 give 12, so the height becomes 12.
				if ((boundsTo.Height < this.GetContent().GetFont().MeasureHeight()) && (boundsTo.Height + (this.GetFormat().GetTop() + this.GetFormat().GetBottom()) >= this.GetContent().GetFont().MeasureHeight())) {
					boundsTo.Height = this.GetContent().GetFont().MeasureHeight();
				}
				this.GetContent().Draw(owner, boundsTo, this.GetRotationDegrees());
			}

			// actual textbox -> text
			RectangleF boundsIner = this.ArrangeBounds(boundsTo, this.GetRotation(), this.GetContent()); // adjust inner bounds
			// An empty color falls back to black, and that color is stored on the field.
			if (this.GetColor().IsEmpty()) {
				this.SetColor((DeviceColor)Color.Black);
			}

			if (this.GetOwner() != Visibility.Invisible && this.GetOwner() != Visibility.Hidden) {
				if (GetAction() != null && GetAction().GetVisibility() != Visibility.Hidden) {
					GetAction().Draw(owner, boundsIner);
				}

				// A set value is formatted, even when that gives empty text after ClearDate;
				// RawText is used only when nothing was ever set.
				valueString = string.Empty;
				if (this.IsDateSet) {
					valueString = this.FormatDateValue();
				}
				else if (this.RawText != string.Empty) {
					valueString = this.RawText;
				}

				if (valueString != string.Empty) {
					// The same growth rule applies to the text box; heightAdjusted then makes the
					// text margins skip top and bottom.
					if (boundsIner.Height < this.GetFont().MeasureHeight() && (boundsIner.Height + (this.GetFormat().GetTop() + this.GetFormat().GetBottom()) >= this.GetFont().MeasureHeight())) {
						boundsIner.Height = this.GetFont().MeasureHeight();
						this.heightAdjusted = true;
					}

					if (this.GetRotation() == 0) {
						owner.DrawString(valueString, this.GetFont(), new ColorStyle(this.GetColor()), ApplyTextMargins(boundsIner), def);
					}
					else {
						// The move and SetLeading calls, and drawing into the RotateRectangle box,
						// are bracketed by PushState and PopState.
						owner.PushState();
						boundsIner = ApplyTextMargins(boundsIner);
						owner.MoveTo(boundsIner.X, boundsIner.Y);
						owner.SetLeading((float) (-this.GetRotationDegrees()));
						RectangleF boundsField = RotateRectangle(boundsIner);
						owner.DrawString(valueString, this.GetFont(), new ColorStyle(this.GetColor()), boundsField, def);
						owner.PopState();
					}
				}
			}
		}
	}

	/// <summary>
	/// Example: x 10, width 50, left 2, right 3 gives x 12, width 45; top and bottom apply only
	/// when the height was not grown.
	/// </summary>
	private RectangleF ApplyTextMargins(RectangleF bounds) {
		if (this.textMargins != null) {
			bounds.X += this.textMargins.GetLeft();
			bounds.Width -= this.textMargins.GetLeft() + this.textMargins.GetRight();
			if (!this.heightAdjusted) {
				bounds.Y += this.textMargins.GetTop();
				bounds.Height -= this.textMargins.GetTop() + this.textMargins.GetBottom();
			}
		}
		return bounds;
	}

	// Get field size	
	internal SizeF MeasureSize() {
		float h = 0;
		
		// When both are given, minW is read after w and overwrites it only when larger.
		if (this.GetWidth() <= 0) {
			if (this.Node.Attributes["w"] != null) {
				this.SetWidth(ParseMeasurement(this.Node.Attributes["w"].Value));
			}
			if (this.Node.Attributes["minW"] != null && ParseMeasurement(this.Node.Attributes["minW"].Value) > this.GetWidth()) {
				this.SetWidth(ParseMeasurement(this.Node.Attributes["minW"].Value));
			}
		}

		if (this.GetHeight() <= 0) {
			#region try from attribute
			float vw = 0;
			float vh = 0;
			// vw holds the h attribute and vh the minH attribute.
			if (this.Node.Attributes["h"] != null) {
				vw = ParseMeasurement(this.Node.Attributes["h"].Value);
			}
			if (this.Node.Attributes["minH"] != null) {
				vh = ParseMeasurement(this.Node.Attributes["minH"].Value);
			}
			if (vw > 0) {
				h = vw;
				// With both given, the larger wins: h 20 and minH 15 set 15, then the final check
				// raises it to 20; minH 25 stays at 25.
				if (vh > 0) {
					this.SetHeight(vh);
				}
				else {
					if (h < vw) {
						h = vw;
					}

					// With only h given and it shorter than the font, the height becomes font
					// height plus top and bottom format margins.
					if (this.GetFont() != null && h < this.GetFont().MeasureHeight()) {
						h = this.GetFont().MeasureHeight() + this.GetFormat().GetTop() + this.GetFormat().GetBottom();
					}
				}
			}
			else if (vh > 0) {
				h = vh;
			}
			#endregion
		}
		else {
			h = this.GetHeight();
		}

		if (this.GetHeight() < h) {
			this.SetHeight(h);
		}

		// rotate
		if (this.GetRotation() == Rotation.RotateAngle270 || this.GetRotation() == Rotation.RotateAngle90) {
			return new SizeF(this.GetHeight(), this.GetWidth());
		}
		else {
			return new SizeF(this.GetWidth(), this.GetHeight());
		}
	}

	internal void WriteXml(XmlWriter writer, ReportItem rowFrom) {
		// The widget matched by FullName in the row's scope gets the written text so form filling
		// matches the XML.
		TextFieldWidget widget = rowFrom.Scope.Find(this.FullName) as TextFieldWidget;
		string dateStringValue = string.Empty;
		// The value is wrapped in an element named after the field only when the field has a name.
		if (!string.IsNullOrEmpty(GetText())) {
			writer.WriteStartElement(GetText());
		}

		// When no value was ever set, only the empty element is written, and neither the field
		// node nor the widget is touched.
		if (this.IsDateSet) {
			if (this.DateValue != null) {
				XmlDocumentWriter afd = new XmlDocumentWriter();
				switch (GetFormatKind()) {
					case DateFormatKind.Date:
						string dateformat1 = afd.ResolveDateFormatName(this.FormatSource);
						if (!string.IsNullOrEmpty(GetCustomFormat())) {
							dateformat1 = NormalizeLabel(GetCustomFormat());
						}

						dateStringValue = this.DateValue.Value.ToString(dateformat1, System.Globalization.CultureInfo.InvariantCulture);
						writer.WriteString(dateStringValue);
						break;

					case DateFormatKind.DateTime:
						dateStringValue = this.DateValue.Value.ToString();
						if (!string.IsNullOrEmpty(GetCustomFormat())) {
							dateStringValue = this.DateValue.Value.ToString(NormalizeLabel(GetCustomFormat()), System.Globalization.CultureInfo.InvariantCulture);
						}

						writer.WriteString(dateStringValue);
						break;

					case DateFormatKind.Time:
						string timeformat = afd.ResolveTimeFormatName(this.FormatSource);
						if (!string.IsNullOrEmpty(GetCustomFormat())) {
							timeformat = NormalizeLabel(GetCustomFormat());
						}

						dateStringValue = this.DateValue.Value.ToString(timeformat, System.Globalization.CultureInfo.InvariantCulture);
						writer.WriteString(dateStringValue);
						break;
				}
			}

			// Runs even when the value was cleared, so the ui children are rewritten and the
			// widget receives empty text.
			UpdateXmlNode();
			// set for form filling
			if (widget != null) {
				widget.Text(dateStringValue);
			}
		}

		if (!string.IsNullOrEmpty(GetText())) {
			writer.WriteEndElement();
		}
	}
	#endregion
}
