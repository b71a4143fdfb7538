/*
 * Keeps a choice field's option list, single selection, multiple selections and cardinality. It
 * loads these from its XML element and from a data document, writes them back, and paints the
 * options. LoadXml must run first: it stores Node, fills items and the selected value, then looks
 * up the data document through a path built from the parent's FullName and the element text, and
 * finally derives selectedIndex. WriteXml emits the chosen value or values under an element named
 * by the text, hands them to the matching ContainerItem, and ends by calling UpdateXmlNode to copy
 * the in-memory state back into Node. Paint renders the options into a separate PdfPage3,
 * highlights rows that match the selection, and places the page on the canvas with the element's
 * rotation.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Xml;

///-------------------------------------------------------------------------------------------------
/// <summary>   Contains the data for a single property that is displayed in a select control of a form
///             builder. </summary>
///-------------------------------------------------------------------------------------------------

internal sealed class ChoiceField2 : AnnotationBase2
{
    ///-------------------------------------------------------------------------------------------------
    /// <summary>   Cardinality of the property. </summary>
    ///-------------------------------------------------------------------------------------------------

    private Cardinality cardinality;

    ///-------------------------------------------------------------------------------------------------
    /// <summary>   Selected values. </summary>
    ///-------------------------------------------------------------------------------------------------

    private string[] selectedValues;

    ///-------------------------------------------------------------------------------------------------
    /// <summary>   Margins applied inside the element. </summary>
    ///-------------------------------------------------------------------------------------------------

    private Margins innerMargins;

    ///-------------------------------------------------------------------------------------------------
    /// <summary>   Collection of available values that can be set for the property. </summary>
    ///-------------------------------------------------------------------------------------------------

    private List<string> items = new List<string>();

    ///-------------------------------------------------------------------------------------------------
    /// <summary>   Zero-based index of the selected value. </summary>
    ///-------------------------------------------------------------------------------------------------

    private int selectedIndex = -1;

    ///-------------------------------------------------------------------------------------------------
    /// <summary>   Selected value. </summary>
    ///-------------------------------------------------------------------------------------------------

    private string selectedValue = string.Empty;

    ///-------------------------------------------------------------------------------------------------
    /// <summary>   Gets the selected values. </summary>
    ///
    /// <returns> An array that contains the selected values. </returns>
    ///-------------------------------------------------------------------------------------------------

    public string[] GetSelectedValues() { return selectedValues; }

    ///-------------------------------------------------------------------------------------------------
    /// <summary>   Sets the selected values. </summary>
    ///
    /// <param name="value">   An array that contains values to be selected. </param>
    ///-------------------------------------------------------------------------------------------------

    public void SetSelectedValues(string[] value)
    {
        // A null or empty array is ignored and the previous selection stays. Otherwise the array
        // itself is kept, so later changes by the caller show through, and selectedIndex is not
        // touched.
        if (value != null &&
            value.Length > 0)
        {
            selectedValues = value;
            // The first entry also becomes the single selected value. Paint checks that value
            // before the multiple list, so this row is highlighted through the single-value
            // branch.
            selectedValue = selectedValues[0];
        }
    }

    ///-------------------------------------------------------------------------------------------------
    /// <summary>   Gets collection of possible values. </summary>
    ///
    /// <returns> Collection of possible values. </returns>
    ///-------------------------------------------------------------------------------------------------

    public List<string> GetItems() { return items; }

    ///-------------------------------------------------------------------------------------------------
    /// <summary>   Sets collection of possible values. </summary>
    ///
    /// <param name="value">   Collection of possible values. </param>
    ///-------------------------------------------------------------------------------------------------

    public void SetItems(List<string> value)
    {
        // Null is ignored. The list reference is stored, not copied, so the caller and this field
        // share one list; selectedIndex and selectedValue are not rechecked against the new items.
        if (value != null)
        {
            items = value;
        }
    }

    ///-------------------------------------------------------------------------------------------------
    /// <summary>   Gets zero-based index of the selected value. </summary>
    ///
    /// <returns> Zero-based index of the selected value. </returns>
    ///-------------------------------------------------------------------------------------------------

    public int GetSelectedIndex() { return selectedIndex; }

    ///-------------------------------------------------------------------------------------------------
    /// <summary>   Sets zero-based index of the selected value. </summary>
    ///
    /// <param name="value">   Zero-based index of the selected value. </param>
    ///-------------------------------------------------------------------------------------------------

    public void SetSelectedIndex(int value)
    {
        // Out-of-range values, including -1, are ignored silently, so the index cannot be cleared
        // through this method. Example: with 3 items, 2 is accepted and selects items[2], while 3
        // leaves both fields unchanged.
        if (value >= 0 &&
            value < items.Count)
        {
            selectedIndex = value;
            selectedValue = items[value];
        }
    }

    ///-------------------------------------------------------------------------------------------------
    /// <summary>   Gets the selected value. </summary>
    ///
    /// <returns> The selected value. </returns>
    ///-------------------------------------------------------------------------------------------------

    public string GetSelectedValue() { return selectedValue; }

    ///-------------------------------------------------------------------------------------------------
    /// <summary>   Sets the selected value. </summary>
    ///
    /// <param name="value">   New selection. </param>
    ///
    /// <exception cref="FontException">   It is thrown when value is not contained in
    ///                                     possibilities of the selection. </exception>
    ///-------------------------------------------------------------------------------------------------

    public void SetSelectedValue(string value)
    {
        // Only values already present in items are accepted; null or an unknown value throws
        // FontException. selectedIndex is left as it was, so after this call it can point at a
        // different option than selectedValue.
        if (value != null &&
            items.Contains(value))
        {
            selectedValue = value;
        }
        else
        {
            throw new FontException(StringResolver.Decode(-75951096));
        }
    }

    ///-------------------------------------------------------------------------------------------------
    /// <summary>   Gets the cardinality. </summary>
    ///
    /// <returns> The cardinality. </returns>
    ///-------------------------------------------------------------------------------------------------

    public Cardinality GetCardinality() { return cardinality; }

    ///-------------------------------------------------------------------------------------------------
    /// <summary>   Reads the element's value from an XML definition. </summary>
    ///
    /// <param name="xmlElement">   The element. </param>
    /// <param name="xmlDocument">  The xml document. </param>
    ///-------------------------------------------------------------------------------------------------

    internal void LoadXml(XmlNode xmlElement, XmlDocument xmlDocument)
    {
        // Node is stored even when the element name does not match, so UpdateXmlNode later works
        // on this element either way.
        Node = xmlElement;

        // Everything below runs only for the expected element name. For any other element the
        // field keeps its defaults: no items, index -1 and an empty value.
        if (xmlElement.Name == StringResolver.Decode(-75570566))
        {
            LoadFromXml(xmlElement);

            // The stored current value is read from a nested child pair. Each level is checked
            // because the XmlNode indexer returns null for a missing child.
            if (xmlElement[StringResolver.Decode(-75634055)] != null)
            {
                if (xmlElement[StringResolver.Decode(-75634055)][StringResolver.Decode(-75665529)] != null)
                {
                    selectedValue = xmlElement[StringResolver.Decode(-75634055)][StringResolver.Decode(-75665529)].InnerText;
                }
            }

            if (xmlElement[StringResolver.Decode(-75950945)] != null)
            {
                // Only children with the value element name become options, in document order, and
                // other children are skipped. Options are appended to the existing list, so
                // loading twice yields duplicates.
                foreach (XmlNode node in xmlElement[StringResolver.Decode(-75950945)])
                {
                    if (node.Name == StringResolver.Decode(-75665529))
                    {
                        items.Add(node.InnerText);
                    }
                }
            }

            // These nested child elements are not checked for null, so an element without them
            // throws NullReferenceException at this point.
            XmlAttributeCollection sourceAttributes = xmlElement[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951061)].Attributes;
            if (sourceAttributes[StringResolver.Decode(-75592184)] != null)
            {
                // The attribute is compared after lower-casing, so its case does not matter; any
                // other value leaves cardinality at its default.
                if (sourceAttributes[StringResolver.Decode(-75592184)].Value.ToLower() == StringResolver.Decode(-75951447))
                {
                    cardinality = Cardinality.Multiple;
                }
            }

            if (xmlElement[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951061)][StringResolver.Decode(-75591752)] != null)
            {
                // The action child is optional; when it is missing, LoadAction is not called.
                LoadAction((XmlNode)xmlElement[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951061)][StringResolver.Decode(-75591752)], false);
            }

            if (xmlElement[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951061)][StringResolver.Decode(-75951048)] != null)
            {
                // innerMargins stays null unless this child exists, and then ApplyInnerMargins
                // leaves the rectangle unchanged during Paint.
                innerMargins = new Margins();
                ApplyLayoutAttributes((XmlNode)xmlElement[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951061)][StringResolver.Decode(-75951048)], innerMargins);
            }

            // FullName is taken from the parent, so the parent must already be set. The data path
            // is that name joined with this element's text, or the text alone when the parent's
            // name is empty.
            FullName = Parent.FullName;

            string relativePath = string.Empty;
            if (FullName != string.Empty)
            {
                relativePath = FullName + StringResolver.Decode(-75678977) + GetText();
            }
            else
            {
                relativePath = GetText();
            }

            if (xmlDocument != null)
            {
                // Each '[' piece is rebuilt. Matching pieces keep only what follows two characters
                // after ']' and are joined with a separator; other pieces are kept as they are.
                // Example: for a matching piece "2]/Item", ']' is at 1, so tempIndex is 3 and
                // "Item" follows the separator.
                string[] words = relativePath.Split(new char[] { '[' });
                string xPath1 = string.Empty;
                foreach (string w in words)
                {
                    if (w.Contains(StringResolver.Decode(-75684651)))
                    {
                        int tempIndex = w.IndexOf(']') + 2;
                        // When nothing follows the two skipped characters, the piece contributes
                        // nothing, not even the separator.
                        if (w.Length > tempIndex)
                        {
                            xPath1 = xPath1 + StringResolver.Decode(-75671065) + w.Substring(tempIndex);
                        }
                    }
                    else
                    {
                        xPath1 = xPath1 + w;
                    }
                }

                // The prefix is added only after all pieces are joined, so it appears once, at the
                // start of the XPath.
                xPath1 = StringResolver.Decode(-75679002) + xPath1;

                // Each pass removes one marker occurrence, together with the character before it
                // and everything up to the next separator; when no separator follows, the rest of
                // the path is dropped. Trailing '/' characters are then trimmed, and the loop
                // repeats until no marker remains.
                while (xPath1.Contains(StringResolver.Decode(-75684154)))
                {
                    int position = xPath1.IndexOf(StringResolver.Decode(-75684154));
                    if (position != -1)
                    {
                        // Using position - 1 also drops the character just before the marker.
                        string s1 = xPath1.Substring(0, position - 1);
                        string s2 = xPath1.Substring(position);
                        int squareBracketPosition = s2.IndexOf(StringResolver.Decode(-75671065));
                        string s3 = string.Empty;
                        if (squareBracketPosition != -1)
                        {
                            s3 = s2.Substring(squareBracketPosition);
                        }
                        xPath1 = s1 + s3;
                        xPath1 = xPath1.TrimEnd(new char[] { '/' });
                    }
                }

                // SelectNodes can return several matches for repeated elements, and the parent's
                // CountNamed result for this text picks the one that belongs here. An index beyond
                // the matches leaves the value read from the definition in place.
                XmlNodeList xmlNodeList = xmlDocument.SelectNodes(xPath1);
                int index = Parent.CountNamed(GetText());
                if (xmlNodeList != null && xmlNodeList.Count > index)
                {
                    XmlNode node = xmlNodeList[index];
                    // A matched node with no children also keeps the value read from the
                    // definition.
                    if (node != null && node.FirstChild != null)
                    {
                        // Multiple cardinality gathers the text of every child named like the
                        // current-value element into selectedValues. Single cardinality takes the
                        // text of the first child only, whatever its name.
                        if (GetCardinality() == Cardinality.Multiple)
                        {
                            List<string> l = new List<string>();
                            foreach (XmlNode childNode in node)
                            {
                                if (childNode.Name == StringResolver.Decode(-75634055))
                                {
                                    l.Add(childNode.InnerText);
                                }
                            }
                            selectedValues = l.ToArray();
                        }
                        else
                        {
                            selectedValue = node.FirstChild.InnerText;
                        }
                    }
                }
            }
            // selectedIndex is derived last, so a value from the data document overrides the one
            // from the definition. A value not among the options leaves the index unchanged, which
            // is -1 on a fresh field.
            if (!string.IsNullOrEmpty(selectedValue) && items.Contains(selectedValue))
            {
                selectedIndex = items.IndexOf(selectedValue);
            }
        }
    }

    ///-------------------------------------------------------------------------------------------------
    /// <summary>   Exports the element's value to an XML definition. </summary>
    ///-------------------------------------------------------------------------------------------------

    internal void UpdateXmlNode()
    {
        SaveToXml();

        // Options are synchronized by position only when the option container already exists; it
        // is never created here.
        XmlElement possibilitiesNode = Node[StringResolver.Decode(-75950945)];
        if (possibilitiesNode != null)
        {
            // Existing children are overwritten only when their text differs, and missing ones are
            // appended as new value elements. Afterwards the first items.Count children match
            // items in order.
            for (int i = 0; i < GetItems().Count; i++)
            {
                if (possibilitiesNode.ChildNodes.Count > i)
                {
                    XmlNode possibilityNode = possibilitiesNode.ChildNodes[i];
                    if (possibilityNode.InnerText != GetItems()[i])
                    {
                        possibilityNode.InnerText = GetItems()[i];
                    }
                }
                else
                {
                    XmlNode valueNode = Node.OwnerDocument.CreateNode(XmlNodeType.Element, StringResolver.Decode(-75665529), string.Empty);
                    valueNode.InnerText = GetItems()[i];
                    possibilitiesNode.AppendChild(valueNode);
                }
            }
            // count is captured before removing, and each removal takes the child at position
            // items.Count, so exactly count minus items.Count surplus children are dropped.
            // Example: 5 children and 3 items remove child 3 twice, leaving 3.
            if (possibilitiesNode.ChildNodes.Count > GetItems().Count)
            {
                int count = possibilitiesNode.ChildNodes.Count;
                for (int i = 0; i < count; i++)
                {
                    if (i >= GetItems().Count)
                    {
                        possibilitiesNode.RemoveChild(possibilitiesNode.ChildNodes[GetItems().Count]);
                    }
                }
            }
        }

        XmlAttributeCollection sourceAttributes = Node[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951061)].Attributes;
        // The current value goes into the nested value element, creating the container or the
        // inner element when needed. An empty string is still written, because only null skips
        // this step.
        if (GetSelectedValue() != null)
        {
            if (Node[StringResolver.Decode(-75634055)] != null)
            {
                if (Node[StringResolver.Decode(-75634055)][StringResolver.Decode(-75665529)] != null)
                {
                    Node[StringResolver.Decode(-75634055)][StringResolver.Decode(-75665529)].InnerText = GetSelectedValue();
                }
                else
                {
                    XmlNode valueNode = Node.OwnerDocument.CreateNode(XmlNodeType.Element, StringResolver.Decode(-75665529), string.Empty);
                    valueNode.InnerText = GetSelectedValue();
                    Node[StringResolver.Decode(-75634055)].AppendChild(valueNode);
                }
            }
            else
            {
                XmlNode currentValueNode = Node.OwnerDocument.CreateNode(XmlNodeType.Element, StringResolver.Decode(-75634055), string.Empty);
                XmlNode valueNode = Node.OwnerDocument.CreateNode(XmlNodeType.Element, StringResolver.Decode(-75665529), string.Empty);
                valueNode.InnerText = GetSelectedValue();
                currentValueNode.AppendChild(valueNode);
                Node.AppendChild(currentValueNode);
            }
        }
        // The action is saved into the first existing action element: the nested one, else a
        // direct child of Node. If neither exists, a new element is filled by psu and appended
        // under the nested element.
        if (GetAction() != null)
        {
            if (Node[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951061)][StringResolver.Decode(-75591752)] != null)
            {
                GetAction().psu((XmlNode)Node[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951061)][StringResolver.Decode(-75591752)]);
            }
            else
            {
                if (Node[StringResolver.Decode(-75591752)] != null)
                {
                    GetAction().psu((XmlNode)Node[StringResolver.Decode(-75591752)]);
                }
                else
                {
                    XmlNode actionNode = Node.OwnerDocument.CreateNode(XmlNodeType.Element, StringResolver.Decode(-75591752), string.Empty);
                    GetAction().psu(actionNode);
                    Node[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951061)].AppendChild(actionNode);
                }
            }
        }
    }

    ///-------------------------------------------------------------------------------------------------
    /// <summary>   Paints the element. </summary>
    ///
    /// <param name="canvas">           The page canvas. </param>
    /// <param name="elementRectangle"> The area of the page where to paint the element. </param>
    ///-------------------------------------------------------------------------------------------------

    internal void Paint(PageCanvas canvas, RectangleF elementRectangle)
    {
        // A missing font, or one whose measured height is below 1, is replaced with Helvetica 10
        // regular, because the row heights below are computed from the font's text height.
        if (GetFont() == null)
        {
            SetFont(new StandardFontMetrics(Standard14Font.Helvetica, 10f, FontStyle2.Regular));
        }
        else if (GetFont().MeasureHeight() < 1f)
        {
            SetFont(new StandardFontMetrics(Standard14Font.Helvetica, 10f, FontStyle2.Regular));
        }

        // realSize, not elementRectangle.Size, sets the layout size. The Format margins are
        // subtracted from it, and the origin is shifted by the left and top margins.
        SizeF realSize = ComputeSize();
        Paragraph2 po = new Paragraph2();
        po.icv((VerticalAlignment)GetVerticalAlign());
        po.icv(MapAlignment(GetHorizontalAlign()));

        RectangleF layoutRectangle = new RectangleF();
        layoutRectangle.Location = new PointF(elementRectangle.Location.X + GetFormat().GetLeft(), elementRectangle.Location.Y + GetFormat().GetTop());
        layoutRectangle.Size = new SizeF(realSize.Width - (GetFormat().GetRight() + GetFormat().GetLeft()), realSize.Height - (GetFormat().GetTop() + GetFormat().GetBottom()));
        bool ignoreBorders = false;
        // Borders from the additional action are suppressed when there is no action and the parent
        // ReportItem flows in a row.
        if (GetAction() == null && (Parent is ReportItem && ((ReportItem)Parent).FlowDirection() == BlockDirection.Row))
        {
            ignoreBorders = true;
        }

        // The additional action draws directly on the canvas over the whole elementRectangle, and
        // only when its psu result is neither Hidden nor Invisible.
        if (GetAdditionalAction() != null && GetAdditionalAction().psu() != Visibility.Hidden && GetAdditionalAction().psu() != Visibility.Invisible && !ignoreBorders)
        {
            GetAdditionalAction().pss(canvas, elementRectangle);
        }

        if (GetOwner() != Visibility.Invisible && GetContent() != null)
        {
            // The content gets the element font when it has none yet, before its height is
            // measured below.
            if (GetContent().ashq() == null)
            {
                GetContent().ashp(GetFont());
            }
            // The layout height grows to the content's height only when it is too short but would
            // fit once the top and bottom format margins are added back. Example: height 8,
            // margins 2 and 2, content 10 give 8 < 10 and 12 > 10, so the height becomes 10.
            if (GetContent().ashq() != null && layoutRectangle.Height < GetContent().ashq().MeasureHeight() && layoutRectangle.Height + GetFormat().GetBottom() + GetFormat().GetTop() > GetContent().ashq().MeasureHeight())
            {
                layoutRectangle.Height = GetContent().ashq().MeasureHeight();
            }
            GetContent().ashp(canvas, layoutRectangle, GetRotationDegrees());
        }

        // The list is drawn into its own picture sized from the arranged rectangle. For rotations
        // other than 0 and 180 degrees, width and height are swapped, so the picture is built
        // unrotated and turned when placed.
        RectangleF arrangedRectangle = ArrangeBounds(layoutRectangle, GetRotation(), GetContent());
        RectangleF pictureRectangle = RectangleF.Empty;
        if (GetRotation() == Rotation.RotateAngle0 || GetRotation() == Rotation.RotateAngle180)
        {
            pictureRectangle = new RectangleF(0f, 0f, arrangedRectangle.Width, arrangedRectangle.Height);
        }
        else
        {
            pictureRectangle = new RectangleF(0f, 0f, arrangedRectangle.Height, arrangedRectangle.Width);
        }

        PdfPage3 picture = new PdfPage3(pictureRectangle.Size);

        // Invisible and Hidden both skip the picture and its placement; the content above is still
        // drawn unless the state is Invisible.
        if (GetOwner() != Visibility.Invisible && GetOwner() != Visibility.Hidden)
        {
            if (GetAction() != null)
            {
                // The action draws into the picture before the options, so highlights and text lie
                // on top of it.
                GetAction().pss(picture.GetOrCreateWriter(), pictureRectangle);
            }
            if (GetItems() != null && GetItems().Count > 0)
            {
                // Inner margins shrink the option area only after the action has drawn on the full
                // picture.
                pictureRectangle = ApplyInnerMargins(pictureRectangle);

                // possibilities height in PDF units
                float possibilityHeight = GetFont().MeasureText(GetItems()[0]).Height;
                // availableHeight is the number of rows that fit, plus 0.5, shared out over the
                // items. It is added as extra spacing to each row and once before the first row.
                // Example: height 60, text height 10 and 3 items give (6 + 0.5) / 3 ≈ 2.17, so
                // rows are 12.67 high and start at Y + 2.17.
                float availableHeight = (float)(pictureRectangle.Height / possibilityHeight + 0.5f);
                availableHeight = GetItems().Count > 0 ? availableHeight / GetItems().Count : 0f;
                float currentSelectSize = pictureRectangle.Y + availableHeight;

                float totalSelectSize = 0f;

                // The highlight colour is fixed. An empty text colour is replaced by black on the
                // field itself, so the change persists after painting.
                CloneableNode greyBrush = new ColorStyle(new DeviceColor((byte)153, (byte)193, (byte)219));
                if (GetColor().IsEmpty())
                {
                    SetColor((DeviceColor)Color.Black);
                }

                foreach (string possibilitieS in GetItems())
                {
                    // draw rectangle if there is enough space to draw the possibility string
                    if (totalSelectSize + (possibilityHeight + 0.5f + availableHeight) <= pictureRectangle.Height)
                    {
                        // Every row has the same height, based on the first option's text, so once
                        // one row would push the running total past the picture height, that row
                        // and all later ones are not drawn.
                        RectangleF temp = new RectangleF(pictureRectangle.X, currentSelectSize, pictureRectangle.Width, possibilityHeight + 0.5f + availableHeight);
                        currentSelectSize = currentSelectSize + possibilityHeight + 0.5f + availableHeight;
                        totalSelectSize = totalSelectSize + possibilityHeight + 0.5f + availableHeight;

                        // current rectangle belongs to current selection ==> highlight it
                        if (selectedValue != string.Empty && possibilitieS == selectedValue)
                        {
                            // The fill is wrapped in PushState and PopState, so its state changes
                            // are undone before the text is drawn.
                            picture.GetOrCreateWriter().PushState();
                            picture.GetOrCreateWriter().FillRectangle(greyBrush, temp);
                            picture.GetOrCreateWriter().PopState();
                        }
                        // current rectangle belongs to a multiple selection ==> highlight it
                        else if (GetCardinality() == Cardinality.Multiple && selectedValues != null)
                        {
                            // This list is consulted only when the single selected value did not
                            // match this option. A value listed more than once fills the same row
                            // again.
                            for (int m = 0; m < selectedValues.Length; m++)
                            {
                                if (selectedValues[m] == possibilitieS)
                                {
                                    picture.GetOrCreateWriter().PushState();
                                    picture.GetOrCreateWriter().FillRectangle(greyBrush, temp);
                                    picture.GetOrCreateWriter().PopState();
                                }
                            }
                        }
                        // The text is drawn after any highlight, in the field colour, with the
                        // alignment set on po.
                        picture.GetOrCreateWriter().aonl(possibilitieS, GetFont(), (CloneableNode)new ColorStyle(GetColor()), temp, po);
                    }
                }
            }

            // The picture is placed by moving to the arranged origin and passing the negated
            // rotation degrees to SetLeading; PopState restores the canvas after DrawForm.
            canvas.PushState();
            canvas.MoveTo(arrangedRectangle.X, arrangedRectangle.Y);
            canvas.SetLeading((float)(-GetRotationDegrees()));

            // The rectangle is rotated before its location is used as the drawing position.
            RectangleF rectangleToDraw = RotateRectangle(arrangedRectangle);
            {
                canvas.DrawForm(picture, rectangleToDraw.Location);
                canvas.PopState();
            }
        }
    }

    ///-------------------------------------------------------------------------------------------------
    /// <summary>   Applies the inner margins to a rectangle. </summary>
    ///
    /// <param name="r">    The Rectangle. </param>
    ///
    /// <returns>   The rectangle reduced by the inner margins. </returns>
    ///-------------------------------------------------------------------------------------------------

    private RectangleF ApplyInnerMargins(RectangleF r)
    {
        // RectangleF is a value type, so r is a copy and the caller sees the change only through
        // the return value. Example: width 100 with left 5 and right 5 becomes 90, and X moves by
        // 5; margins wider than the area give a negative size.
        if (innerMargins != null)
        {
            r.X = r.X + innerMargins.GetLeft();
            r.Y = r.Y + innerMargins.GetTop();
            r.Width = r.Width - (innerMargins.GetLeft() + innerMargins.GetRight());
            r.Height = r.Height - (innerMargins.GetTop() + innerMargins.GetBottom());
        }
        return r;
    }

    ///-------------------------------------------------------------------------------------------------
    /// <summary>   Writes the selected value(s) of the element. </summary>
    ///
    /// <param name="writer">   The writer. </param>
    /// <param name="report">   The report item that holds the element. </param>
    ///-------------------------------------------------------------------------------------------------

    internal void WriteXml(XmlWriter writer, ReportItem report)
    {
        // The data field is looked up by FullName through mgv. Anything that is not a
        // ContainerItem becomes null, and then only the XML is written.
        ContainerItem dataField = report.Scope.mgv(FullName) as ContainerItem;

        // An empty text writes no wrapping element and skips every value branch below, so only
        // UpdateXmlNode runs.
        if (GetText() != string.Empty)
        {
            writer.WriteStartElement(GetText());
        }

        // Branches are tried in order: all multiple values, each in its own element; else the
        // single value as text; else the option at selectedIndex. Only the first branch that
        // applies runs.
        if (GetCardinality() == Cardinality.Multiple && GetSelectedValues() != null && GetSelectedValues().Length > 0 && GetText() != string.Empty)
        {
            // single write of every value
            for (int i = 0; i < GetSelectedValues().Length; i++)
            {
                writer.WriteStartElement(StringResolver.Decode(-75634055));
                writer.WriteString(GetSelectedValues()[i]);
                writer.WriteEndElement();
            }

            // The selection is copied to the data field only when the adqr result on its Children
            // is positive.
            if (dataField != null && dataField.Children().adqr() > 0)
            {
                dataField.SetSelectedValues(GetSelectedValues());
            }
        }
        else if (!string.IsNullOrEmpty(GetSelectedValue()) && GetText() != string.Empty)
        {
            writer.WriteString(GetSelectedValue());

            if (dataField != null && dataField.Children().adqr() > 0)
            {
                dataField.SetSelectedValues(new string[] { GetSelectedValue() });
            }
        }
        else if (GetSelectedIndex() != -1 && GetText() != string.Empty)
        {
            // The index is valid here because only valid positions are ever stored, unless items
            // was later replaced through SetItems with a shorter list.
            writer.WriteString(GetItems()[GetSelectedIndex()]);

            if (dataField != null && dataField.Children().adqr() > 0)
            {
                // In this branch the data field receives the index rather than the text.
                dataField.SetSelectedIndices(new int[] { GetSelectedIndex() });
            }
        }

        if (GetText() != string.Empty)
        {
            writer.WriteEndElement();
        }

        // Node is brought up to date after writing, so every write also stores options, the
        // current value and the action in the definition.
        UpdateXmlNode();
    }
}
