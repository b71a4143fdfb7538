/*
 * Backs a form check box or option button that is bound to an input XML element. LoadXml must run
 * first: it keeps the node and reads the anchor, symbol, size and default action from
 * input_attrs/choiceField. It takes the checked state from the bound data document when one is
 * given, and otherwise from input_attrs/value. Render draws an optional caption and then the mark,
 * a square of the mark size, aligned inside the arranged bounds. WriteXml emits the item's value
 * element and calls SyncAttributes, which writes the current anchor, symbol, size and action back
 * into the stored node.
 */
using System.Linq;
using System.Xml;

internal sealed class ButtonItem : AnnotationBase2
{
    private bool isChecked;
    /// <summary>
    /// Zero means no size was set; rendering and caption layout then use 10.
    /// </summary>
    private float markSize;
    private MarkerShape shape;
    private AnchorPosition anchor;

    /// <summary>
    /// For a checked item, a non-empty techName is written as its value in place of true.
    /// hasTechName is set whenever a techName element exists, even an empty one.
    /// </summary>
    internal bool hasTechName;
    internal string techName = string.Empty;

    public ButtonItem()
    {
    }

    public bool IsChecked()
    {
        return isChecked;
    }

    public void SetChecked(bool value)
    {
        isChecked = value;
    }

    public float GetSize()
    {
        return markSize;
    }

    public void SetSize(float value)
    {
        // Zero or negative sizes are ignored, so the previous size stays.
        if (value > 0)
            markSize = value;
    }

    public MarkerShape GetShape()
    {
        return shape;
    }

    public void SetShape(MarkerShape value)
    {
        shape = value;
    }

    public AnchorPosition GetAnchor()
    {
        return anchor;
    }

    public void SetAnchor(AnchorPosition value)
    {
        anchor = value;
    }

    internal void LoadXml(System.Xml.XmlNode node, System.Xml.XmlDocument data)
    {
        this.Node = node;

        // A node with any other name is stored, but nothing else is read from it.
        if (node.Name == "input")
        {
            this.LoadFromXml(this.Node);

            if (node["input_attrs"] != null && node["input_attrs"]["choiceField"] != null)
            {
                System.Xml.XmlAttributeCollection attributes = node["input_attrs"]["choiceField"].Attributes;

                if (attributes["type"] != null)
                { 
                    string value = attributes["type"].Value;
                    // Only the exact value square gives anchor 0; any other value gives 1.
                    this.SetAnchor((AnchorPosition)((value == "square") ? 0 : 1));
                }

                if (attributes["symbol"] != null)
                {
                    string type = attributes["symbol"].Value;

                    if (type != null)
                    {
                        // An unknown symbol leaves the shape unchanged.
                        switch (type)
                        {
                            case "check":
                                this.SetShape(MarkerShape.Check);
                                break;
                            case "cross":
                                this.SetShape(MarkerShape.Cross);
                                break;
                            case "circle":
                                this.SetShape(MarkerShape.Circle);
                                break;
                            case "diamond":
                                this.SetShape(MarkerShape.Diamond);
                                break;
                            case "square":
                                this.SetShape(MarkerShape.Square);
                                break;
                            case "star":
                                this.SetShape(MarkerShape.Star);
                                break;
                            case "default":
                                this.SetShape(MarkerShape.Default);
                                break;
                        }
                    }
                }

                if (attributes["size"] != null)
                {
                    // SyncAttributes writes this attribute back as the size followed by px.
                    this.SetSize(this.anzy(attributes["size"].Value));
                }

                if (node["input_attrs"]["choiceField"]["default"] != null)
                {
                    this.LoadAction((System.Xml.XmlNode)node["input_attrs"]["choiceField"]["default"], false);
                }
            }

            if (node["marked_by"] != null && node["marked_by"]["techName"] != null)
            {
                System.Xml.XmlNode xmlNode = node["marked_by"]["techName"];
                if (xmlNode.InnerText != string.Empty)
                {
                    this.techName = xmlNode.InnerText;
                }
                this.hasTechName = true;
            }

            // The lookup path starts as the parent's full name joined to this item's text by a dot,
            // or as the text alone when that name is empty.
            this.FullName = this.Parent.FullName;
            string text2 = string.Empty;
            if (this.FullName != string.Empty)
            {
                text2 = this.FullName + "." + this.GetText();
            }
            else
            {
                text2 = this.GetText();
            }
            if (data != null)
            {
                // The path is split on [ and rebuilt. A part without ] is kept whole. A part with
                // ] keeps only the text starting two characters after the ], placed behind a [*
                // marker, or adds nothing when no such text remains.
                string[] array = text2.Split(new char[]
                {
                    '['
                });
                string text3 = string.Empty;
                foreach (string text4 in array)
                {
                    if (text4.Contains("]"))
                    {
                        int num2 = text4.IndexOf(']') + 2;
                        if (text4.Length > num2)
                        {
                            text3 = text3 + "[*" + text4.Substring(num2);
                        }
                    }
                    else
                    {
                        text3 += text4;
                    }
                }
                // Because of this prefix, any ]. found lies past the start, so num3 - 1 is never
                // negative.
                text3 = "$Root$." + text3;
                // Each pass drops the character before a ]. and everything up to the next [*, or
                // the whole rest when no [* follows, then trims trailing slashes. Every pass
                // removes that ]., so the loop ends.
                while (text3.Contains("]."))
                {
                    int num3 = text3.IndexOf("].");
                    if (num3 != -1)
                    {
                        string text5 = text3.Substring(0, num3 - 1);
                        string text6 = text3.Substring(num3);
                        int num4 = text6.IndexOf("[*");
                        string text7 = string.Empty;
                        if (num4 != -1)
                        {
                            text7 = text6.Substring(num4);
                        }
                        text3 = text5 + text7;
                        text3 = text3.TrimEnd(new char[]
                        {
                            '/'
                        });
                    }
                }
                    System.Xml.XmlNodeList xmlNodeList = data.SelectNodes(text3);
                    // The count that CountNamed returns for this item's text selects which match
                    // is read; with too few matches the state is left unchanged.
                    int num = this.Parent.CountNamed(this.GetText());
                    if (xmlNodeList != null && xmlNodeList.Count > num)
                    {
                        System.Xml.XmlNode xmlNode2 = xmlNodeList[num];
                        if (xmlNode2 != null && xmlNode2.FirstChild != null && xmlNode2.FirstChild.InnerText != string.Empty)
                        {

                            // The first child's text must be an integer, or int.Parse throws
                            // FormatException. Any nonzero value checks the item, and 0 unchecks
                            // it.
                            int num5 = int.Parse(xmlNode2.FirstChild.InnerText);
                            this.SetChecked((num5 != 0));
                            return;
                        }
                    }
            }
            else if (node["input_attrs"] != null && node["input_attrs"]["value"] != null)
            {
                // Used only when no data document is passed; an empty value leaves the state
                // unchanged.
                System.Xml.XmlNode xmlNode3 = node["input_attrs"]["value"];
                if (xmlNode3.InnerText != string.Empty)
                {
                    int num6 = int.Parse(xmlNode3.InnerText);
                    this.SetChecked((num6 != 0));
                }
            }
        }
    }

    /// <summary>
    /// Runs the base SaveToXml first. Then, only when choiceField exists, it overwrites or creates
    /// type and symbol as the lowercased enum names of the anchor and shape.
    /// </summary>
    internal void SyncAttributes()
    {
        this.SaveToXml();
        if (this.Node["input_attrs"] != null && this.Node["input_attrs"]["choiceField"] != null)
        {
            System.Xml.XmlAttributeCollection attributes = this.Node["input_attrs"]["choiceField"].Attributes;
            if (attributes["type"] != null)
            {
                string value = attributes["type"].Value;
                if (value != this.GetAnchor().ToString().ToLower())
                {
                    attributes["type"].Value = this.GetAnchor().ToString().ToLower();
                }
            }
            else
            {
                System.Xml.XmlAttribute xmlAttribute = this.Node.OwnerDocument.CreateAttribute("type");
                xmlAttribute.Value = this.GetAnchor().ToString().ToLower();
                attributes.Append(xmlAttribute);
            }
            if (attributes["symbol"] != null)
            {
                string value2 = attributes["symbol"].Value;
                if (value2 != this.GetShape().ToString().ToLower())
                {
                    attributes["symbol"].Value = this.GetShape().ToString().ToLower();
                }
            }
            else
            {
                System.Xml.XmlAttribute xmlAttribute2 = this.Node.OwnerDocument.CreateAttribute("symbol");
                xmlAttribute2.Value = this.GetShape().ToString().ToLower();
                attributes.Append(xmlAttribute2);
            }
            // A size of 0 writes nothing, so an unset size never overwrites a stored one; a size
            // of 12 is written as 12px.
            if (this.GetSize() > 0f)
            {
                if (attributes["size"] != null)
                {
                    attributes["size"].Value = this.GetSize().ToString() + "px";
                }
                else
                {
                    System.Xml.XmlAttribute xmlAttribute3 = this.Node.OwnerDocument.CreateAttribute("size");
                    xmlAttribute3.Value = this.GetSize().ToString() + "px";
                    attributes.Append(xmlAttribute3);
                }
            }
            // The action goes into the first target that exists: choiceField/default, then a
            // default child of the node itself. Otherwise it goes into a new default element
            // appended to choiceField.
            if (this.GetAction() != null)
            {
                if (this.Node["input_attrs"]["choiceField"]["default"] != null)
                {
                    this.GetAction().psu(this.Node["input_attrs"]["choiceField"]["default"]);
                    return;
                }
                if (this.Node["default"] != null)
                {
                    this.GetAction().psu(this.Node["default"]);
                    return;
                }
                System.Xml.XmlNode xmlNode = this.Node.OwnerDocument.CreateNode(System.Xml.XmlNodeType.Element, "default", string.Empty);
                this.GetAction().psu(xmlNode);
                this.Node["input_attrs"]["choiceField"].AppendChild(xmlNode);
            }
        }
    }

    /// <summary>
    /// Draws the caption, if any, inside the computed size reduced by the four format insets, and
    /// then draws the mark square. A missing font, or one shorter than 1 unit, is first replaced by
    /// Helvetica 10.
    /// </summary>
    internal void Render(PageCanvas canvas, System.Drawing.RectangleF bounds)
    {
        if (this.GetFont() == null)
        {
            this.SetFont(new StandardFontMetrics(Standard14Font.Helvetica, 10f, FontStyle2.Regular));
        }
        else if (this.GetFont().MeasureHeight() < 1f)
        {
            this.SetFont(new StandardFontMetrics(Standard14Font.Helvetica, 10f, FontStyle2.Regular));
        }
        System.Drawing.SizeF size = this.ComputeSize();
        System.Drawing.RectangleF rect = default(System.Drawing.RectangleF);
        System.Drawing.PointF location = bounds.Location;
        float left = location.X + this.GetFormat().acfc();
        System.Drawing.PointF location2 = bounds.Location;
        rect.Location = new System.Drawing.PointF(left, location2.Y + this.GetFormat().acfd());
        // The size comes from ComputeSize, not from bounds; only the location is taken from
        // bounds.
        rect.Size = new System.Drawing.SizeF(size.Width - (this.GetFormat().acfe() + this.GetFormat().acfc()), size.Height - (this.GetFormat().acfd() + this.GetFormat().acff()));
        bool flag = false;
        // With no action, inside a parent that lays out in a row, the additional action is not
        // drawn.
        if (this.GetAction() == null && this.Parent is ReportItem && (this.Parent as ReportItem).FlowDirection() == BlockDirection.Row)
        {
            flag = true;
        }
        if (this.GetAdditionalAction() != null && !flag)
        {
            this.GetAdditionalAction().pss(canvas, bounds);
        }
        if (this.GetOwner() != Visibility.Invisible && this.GetContent() != null)
        {
            if (this.GetContent().ashq() == null)
            {
                if (this.GetContent().ashp() != null && this.GetContent().ashp() != string.Empty && TextValue.acky(this.GetContent().ashp()) && this.FontFallback)
                {
                    this.UseSystemFont(this.GetContent().ashp());
                }
                this.GetContent().ashp(this.GetFont());
            }
            // The caption rectangle grows to the caption height only when the text is taller than
            // the rectangle but would fit once the insets acff and acfd are added back.
            if (this.GetContent().ashq() != null && rect.Height < this.GetContent().ashq().MeasureHeight() && rect.Height + this.GetFormat().acff() + this.GetFormat().acfd() > this.GetContent().ashq().MeasureHeight())
            {
                rect.Height = this.GetContent().ashq().MeasureHeight();
            }
            // When ashv is 0 and there is caption text, the caption gets the space left beside the
            // mark. That is the width minus the mark size for left or right alignment, and the
            // height minus it otherwise; a 40-unit width with the default 10 leaves 30.
            if (this.GetContent().ashv() == 0f && this.GetContent().ashp() != null && this.GetContent().ashp() != string.Empty)
            {
                float num = 10f;
                if (this.GetSize() > 0f)
                {
                    num = this.GetSize();
                }

                if (this.GetContent().asht() == Alignment3.Left || this.GetContent().asht() == Alignment3.Right)
                {
                    this.GetContent().ashp(rect.Width - num);
                }
                else
                {
                    this.GetContent().ashp(rect.Height - num);
                }
            }
            this.GetContent().ashp(canvas, rect, this.GetRotationDegrees());
        }
        System.Drawing.RectangleF rect2 = this.ArrangeBounds(rect, this.GetRotation(), this.GetContent());
        CloneableNode style = ColorBrushCache.GetBlack();
        // Black is kept when aivf on the item's colour returns true; otherwise a style of that
        // colour is used.
        if (!this.GetColor().aivf())
        {
            style = new ColorStyle(this.GetColor());
        }
        CloneableNode graphicsPath = null;
        Pen2 color = null;
        BorderStyle2 dashStyle = BorderStyle2.Solid;
        int dashWidth = 0;
        // The border path, pen and dash come from the action only when the action exists and is
        // neither hidden nor invisible.
        if (this.GetAction() != null && this.GetAction().psu() != Visibility.Hidden && this.GetAction().psu() != Visibility.Invisible)
        {
            graphicsPath = this.GetAction().pss(bounds);
            color = this.GetAction().ptd();
            dashStyle = this.GetAction().ptc();
            dashWidth = (int)color.DashScale();
            // The dash width truncates the pen's scale, but any positive scale below 1 is raised
            // to 1, so 0.5 gives 1 rather than 0.
            if (dashWidth == 0 && color.DashScale() > 0f)
            {
                dashWidth = 1;
            }
        }
        ButtonState choiceStyle = ButtonState.Unchecked;
        if (this.IsChecked())
        {
            choiceStyle = ButtonState.Checked;
        }
        float num2 = 10f;
        if (this.GetSize() > 0f)
        {
            num2 = this.GetSize();
        }
        // Free space is measured before the rectangle is shrunk to the mark. With height 30 and
        // mark 10, Middle moves the mark down 10 and Bottom moves it down 20; Center and Right
        // work the same way on the width.
        float num3 = rect2.Height - num2;
        float num4 = rect2.Width - num2;
        if (this.GetVerticalAlign() == VerticalAlign.Middle)
        {
            rect2.Y += (float)(num3 / 2f);
        }
        else if (this.GetVerticalAlign() == VerticalAlign.Bottom)
        {
            rect2.Y += num3;
        }
        if (this.GetHorizontalAlign() == HorizontalAlign3.Center)
        {
            rect2.X += (float)(num4 / 2f);
        }
        else if (this.GetHorizontalAlign() == HorizontalAlign3.Right)
        {
            rect2.X += num4;
        }

        // With FontFallback, a font larger than the mark is swapped for Times Roman at the mark
        // size.
        if (this.FontFallback && this.GetFont().GetBaseSize() > num2)
        {
            this.SetFont(new StandardFontMetrics(Standard14Font.TimesRoman, num2, FontStyle2.Regular));
        }
        rect2.Width = num2;
        rect2.Height = num2;

        ShapeKind markKind = this.ToCheckMark(this.shape);

        canvas.PushState();
        var data = new RenderState2(rect2, graphicsPath, style, color, dashStyle, dashWidth, null, this.GetRotationDegrees());
        BorderPainter.DrawButton(canvas, data, this.ToCheckName(markKind), choiceStyle);
        canvas.PopState();
    }

    /// <summary>
    /// Writes one element, named by the item's text. When checked, its content is techName or true;
    /// when unchecked, it is a value taken from a checked sibling, or false. With empty text no
    /// element is written, but the bound list entry and the node attributes are still updated.
    /// </summary>
    internal void WriteXml(System.Xml.XmlWriter writer, ReportItem parent)
    {
        string text = string.Empty;
        if (this.hasTechName)
        {
            if (parent.CountNamed(this.GetText()) > 0 && !this.IsChecked())
            {
                string[] array = this.FullName.Split(new char[]
                {
                    '.'
                });
                // The last dot-separated part of FullName must read text[n]: for text opt and part
                // opt[0], removing opt[ and ] leaves 0. Any other form makes int.Parse throw
                // FormatException.
                int num = int.Parse(array[array.Length - 1].Replace(this.GetText() + "[", string.Empty).Replace("]", string.Empty));

                // Only the item with index 0 looks among the siblings found by FindByName. Of the
                // checked ones whose paint_form type is generated, the last supplies its techName,
                // or true when that name or its text is empty.
                if (num == 0)
                {
                    foreach (ButtonItem selectedRadio in parent.FindByName(GetText(), parent))
                    {
                        if (!selectedRadio.IsChecked())
                        {
                            continue;
                        }

                        if (selectedRadio.Node["paint_form"] != null && selectedRadio.Node["paint_form"].Attributes["type"] != null && selectedRadio.Node["paint_form"].Attributes["type"].Value == "generated")
                        {
                            var techName = (selectedRadio.techName != string.Empty && selectedRadio.GetText() != string.Empty) ? selectedRadio.techName : "true";
                            text = techName;
                        }
                    }
                }
            }
        }
        // The list binding found under FullName, if any, is set to the same checked state.
        ListBinding lr = parent.Scope.mgv(this.FullName) as ListBinding;
        if (lr != null)
        {
            if (this.IsChecked())
            {
                lr.SetChecked2(true);
            }
            else
            {
                lr.SetChecked2(false);
            }
        }
        if (this.GetText() != string.Empty)
        {
            writer.WriteStartElement(this.GetText());
        }
        if (this.IsChecked())
        {
            if (this.techName != string.Empty && this.GetText() != string.Empty)
            {
                writer.WriteString(this.techName);
            }
            else if (this.GetText() != string.Empty)
            {
                writer.WriteString("true");
            }
        }
        else if (this.GetText() != string.Empty)
        {
            if (text != string.Empty)
            {
                writer.WriteString(text);
            }
            else
            {
                writer.WriteString("false");
            }
        }
        // SyncAttributes changes only the stored node and not the writer, so it can run while the
        // element is still open.
        this.SyncAttributes();
        if (this.GetText() != string.Empty)
        {
            writer.WriteEndElement();
        }
    }
}
