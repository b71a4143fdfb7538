/*
 * Keeps the shared state of a form field or annotation (position, size, rotation, lock and
 * visibility flags, tooltip, paragraph alignment and margins, font, colour and actions) and moves
 * it between its fields and an XML element. LoadFromXml reads a node's attributes and child
 * elements into the fields, handing the TextAppearance child to ReadTextAppearance to build a font
 * and colour. SaveToXml later writes changed values back into the element held by Node, creating
 * Shadow, ToolTip, Paragraph, Link and Fill children when they are missing. The raw Flags, Align
 * and VAlign strings kept while loading are what SaveToXml compares against to decide whether to
 * rewrite those attributes, so loading must come before saving. ComputeSize, EnsureFont,
 * GetRotationDegrees and RotateRectangle supply layout values, and ToCheckMark and ToCheckName map
 * check mark shapes to symbol code strings.
 */
using System;
using System.Drawing;
using System.Xml;

/// <summary>
/// Abstract base for fields and annotations; the XML element it reads and writes is reached through
/// Node from ItemNode2.
/// </summary>
internal abstract class AnnotationBase2 : ItemNode2
{
    /// <summary>
    /// Tooltip text, filled from ToolTip/Text in LoadFromXml and written back there by SaveToXml
    /// only when non-empty.
    /// </summary>
    private string label;

    /// <summary>
    /// Built from the Shadow child element; when set, SaveToXml writes it back into Shadow.
    /// </summary>
    private TextBlock3 content;

    /// <summary>
    /// Current font; stays null until ReadTextAppearance or a caller sets one, and EnsureFont
    /// substitutes a default when it is null or too small.
    /// </summary>
    private MeasuredText font;

    /// <summary>
    /// Set from the RGB attribute of TextAppearance/Fill/Color; WriteTextAppearance writes it back
    /// only when it is not black.
    /// </summary>
    private DeviceColor color;

    /// <summary>
    /// Main action set; LoadFromXml never fills it, only SetAction or LoadAction with additional
    /// set to false do.
    /// </summary>
    private ActionSet action;

    /// <summary>
    /// Raw Flags attribute as read, kept in its original case; SaveToXml compares it with the
    /// lowercase name of the current visibility to decide whether to rewrite Flags.
    /// </summary>
    private string flagsText;

    private VerticalAlign verticalAlign;

    private HorizontalAlign3 horizontalAlign;

    /// <summary>
    /// Raw Align value from Paragraph; it stays null when no Align was read, and then SaveToXml
    /// never writes Align.
    /// </summary>
    private string alignText;

    /// <summary>
    /// Raw VAlign value, used the same way as alignText but for the VAlign attribute.
    /// </summary>
    private string verticalAlignText;

    /// <summary>
    /// A value of zero or less means not set: ComputeSize then fills it from the node and SaveToXml
    /// skips writing it; the same holds for height.
    /// </summary>
    private float width;

    private float height;

    private PointF position;

    /// <summary>
    /// Set only from NoView="true"; when true, SaveToXml writes NoView="true", and nothing here
    /// ever removes that attribute.
    /// </summary>
    private bool isLocked;

    /// <summary>
    /// Read from the Rotate attribute and used by ComputeSize, GetRotationDegrees and
    /// RotateRectangle.
    /// </summary>
    private Rotation rotation;

    /// <summary>
    /// Filled by LoadAction with additional set to true, which LoadFromXml does for the Zone child.
    /// </summary>
    private ActionSet additionalAction;

    /// <summary>
    /// Set to true by ReadTextAppearance when the requested font could not be kept and Times Roman
    /// was used instead; nothing here resets it.
    /// </summary>
    internal bool FontFallback;

    /// <summary>
    /// Taken from the Paragraph LineSpacing attribute and used by ReadTextAppearance as the font
    /// size when TextAppearance has no Size; at zero or less, 10 is used instead.
    /// </summary>
    internal float DefaultFontSize;

    internal Rotation GetRotation()
    {
        return this.rotation;
    }

    internal void SetRotation(Rotation value)
    {
        this.rotation = value;
    }

    internal ActionSet GetAdditionalAction()
    {
        return this.additionalAction;
    }

    internal void SetAdditionalAction(ActionSet value)
    {
        this.additionalAction = value;
    }

    public bool GetIsLocked()
    {
        return this.isLocked;
    }

    public void SetIsLocked(bool value)
    {
        this.isLocked = value;
    }

    public float GetWidth()
    {
        return this.width;
    }

    public void SetWidth(float value)
    {
        this.width = value;
    }

    public float GetHeight()
    {
        return this.height;
    }

    public void SetHeight(float value)
    {
        this.height = value;
    }

    public PointF GetPosition()
    {
        return this.position;
    }

    public void SetPosition(PointF value)
    {
        this.position = value;
    }

    internal MeasuredText GetFont()
    {
        return this.font;
    }

    /// <summary>
    /// Null is ignored, so a font once set cannot be cleared through this setter; SetLabel,
    /// SetContent and SetAction behave the same way.
    /// </summary>
    public void SetFont(MeasuredText value)
    {
        if (value != null)
        {
            this.font = value;
        }
    }

    public string GetLabel()
    {
        return this.label;
    }

    public void SetLabel(string value)
    {
        if (value != null)
        {
            this.label = value;
        }
    }

    /// <summary>
    /// Returns null when no Shadow element was read and no content was set.
    /// </summary>
    public TextBlock3 GetContent()
    {
        if (this.content != null)
        {
            return this.content;
        }
        return null;
    }

    public void SetContent(TextBlock3 value)
    {
        if (value != null)
        {
            this.content = value;
        }
    }

    public DeviceColor GetColor()
    {
        return this.color;
    }

    /// <summary>
    /// Unlike the font, label, content and action setters, this one also stores null.
    /// </summary>
    public void SetColor(DeviceColor value)
    {
        this.color = value;
    }

    public ActionSet GetAction()
    {
        return this.action;
    }

    public void SetAction(ActionSet value)
    {
        if (value != null)
        {
            this.action = value;
        }
    }

    public HorizontalAlign3 GetHorizontalAlign()
    {
        return this.horizontalAlign;
    }

    public void SetHorizontalAlign(HorizontalAlign3 value)
    {
        this.horizontalAlign = value;
    }

    public VerticalAlign GetVerticalAlign()
    {
        return this.verticalAlign;
    }

    public void SetVerticalAlign(VerticalAlign value)
    {
        this.verticalAlign = value;
    }

    /// <summary>
    /// Returns the size as laid out on the page, first filling any missing dimension from the node
    /// with the same attribute pairing LoadFromXml uses. When both the long and short attribute are
    /// present, the short one is read later and wins.
    /// </summary>
    internal SizeF ComputeSize()
    {
        // Only a height of zero or less is refilled, so a value already set by LoadFromXml or a
        // caller is kept.
        if (this.GetHeight() <= 0f)
        {
            if (this.Node.Attributes["Width"] != null)
            {
                this.SetHeight(this.ParseFloat(this.Node.Attributes["Width"].Value));
            }
            if (this.Node.Attributes["W"] != null)
            {
                this.SetHeight(this.ParseFloat(this.Node.Attributes["W"].Value));
                // Grows the height so one line of the current font fits, with 0.5 of slack; for
                // example W="8" with a font measuring 11.2 gives a height of 11.7. This check runs
                // only after reading W, not after Width.
                if (this.GetFont() != null && this.GetFont().MeasureHeight() > this.GetHeight())
                {
                    this.SetHeight(this.GetFont().MeasureHeight() + 0.5f);
                }
            }
        }
        if (this.GetWidth() <= 0f)
        {
            if (this.Node.Attributes["Height"] != null)
            {
                this.SetWidth(this.ParseFloat(this.Node.Attributes["Height"].Value));
            }
            if (this.Node.Attributes["H"] != null)
            {
                this.SetWidth(this.ParseFloat(this.Node.Attributes["H"].Value));
            }
        }
        // A quarter turn swaps the sides, so a 100 by 20 element rotated 90 or 270 degrees reports
        // 20 by 100.
        if (this.GetRotation() == Rotation.RotateAngle270 || this.GetRotation() == Rotation.RotateAngle90)
        {
            return new SizeF(this.GetHeight(), this.GetWidth());
        }
        return new SizeF(this.GetWidth(), this.GetHeight());
    }

    /// <summary>
    /// A missing font, or one whose measured height is under 1, is replaced with 10 point regular
    /// Helvetica, and that replacement is stored on the element, not just returned.
    /// </summary>
    internal MeasuredText EnsureFont()
    {
        if (this.GetFont() == null)
        {
            this.SetFont(new StandardFontMetrics(Standard14Font.Helvetica, 10f, FontStyle2.Regular));
        }
        else if (this.GetFont().MeasureHeight() < 1f)
        {
            this.SetFont(new StandardFontMetrics(Standard14Font.Helvetica, 10f, FontStyle2.Regular));
        }
        return this.GetFont();
    }

    /// <summary>
    /// Attributes and children that are absent leave their fields untouched, so values set earlier
    /// survive. Paragraph is handled before TextAppearance, which matters because its LineSpacing
    /// sets DefaultFontSize, the fallback size used while reading TextAppearance.
    /// </summary>
    internal void LoadFromXml(XmlNode node)
    {
        if (node.Attributes["Rect"] != null)
        {
            this.SetText(node.Attributes["Rect"].Value);
        }
        // X and Y each replace one coordinate and keep the other, so either may appear alone.
        if (node.Attributes["X"] != null)
        {
            float x = this.ParseFloat(node.Attributes["X"].Value);
            PointF current = this.GetPosition();
            PointF newPosition = new PointF(x, current.Y);
            this.SetPosition(newPosition);
        }
        if (node.Attributes["Y"] != null)
        {
            PointF current2 = this.GetPosition();
            PointF newPosition2 = new PointF(current2.X, this.ParseFloat(node.Attributes["Y"].Value));
            this.SetPosition(newPosition2);
        }
        if (node.Attributes["Height"] != null)
        {
            this.SetWidth(this.ParseFloat(node.Attributes["Height"].Value));
        }
        if (node.Attributes["Width"] != null)
        {
            this.SetHeight(this.ParseFloat(node.Attributes["Width"].Value));
        }
        // Only the exact text "true" locks the element; any other value, or a missing attribute,
        // leaves isLocked as it was.
        if (node.Attributes["NoView"] != null && node.Attributes["NoView"].InnerText == "true")
        {
            this.SetIsLocked(true);
        }
        // The value is compared in lower case, so "Hidden" and "HIDDEN" both give Hidden; any
        // unrecognised value becomes Visible.
        if (node.Attributes["Flags"] != null)
        {
            this.flagsText = node.Attributes["Flags"].Value;
            string flags = this.flagsText.ToLower();
            if (!(flags == "hidden"))
            {
                if (!(flags == "visible"))
                {
                    if (!(flags == "invisible"))
                    {
                        if (flags == "inactive")
                        {
                            this.SetOwner(Visibility.Inactive);
                        }
                        else
                        {
                            this.SetOwner(Visibility.Visible);
                        }
                    }
                    else
                    {
                        this.SetOwner(Visibility.Invisible);
                    }
                }
                else
                {
                    this.SetOwner(Visibility.Visible);
                }
            }
            else
            {
                this.SetOwner(Visibility.Hidden);
            }
        }
        // Only the exact strings "90", "180" and "270" change the rotation; anything else, such as
        // "0" or "-90", leaves the current rotation in place.
        if (node.Attributes["Rotate"] != null)
        {
            string value = node.Attributes["Rotate"].Value;
            if (!(value == "90"))
            {
                if (!(value == "180"))
                {
                    if (value == "270")
                    {
                        this.SetRotation(Rotation.RotateAngle270);
                    }
                }
                else
                {
                    this.SetRotation(Rotation.RotateAngle180);
                }
            }
            else
            {
                this.SetRotation(Rotation.RotateAngle90);
            }
        }
        if (node["Shadow"] != null)
        {
            this.ReadContent(node["Shadow"]);
        }
        if (node["Link"] != null)
        {
            this.ReadAttributes(node["Link"]);
        }
        // Both ToolTip and its Text child must exist; the Text element's inner text becomes the
        // label.
        if (node["ToolTip"] != null && node["ToolTip"]["Text"] != null)
        {
            this.SetLabel(node["ToolTip"]["Text"].InnerText);
        }
        // Zone is loaded into the additional action set, replacing any set loaded before.
        if (node["Zone"] != null)
        {
            this.LoadAction(node["Zone"], true);
        }
        if (node["Paragraph"] != null)
        {
            // Align is compared case-sensitively, unlike Flags; an unknown value is still kept in
            // alignText but leaves the alignment unchanged.
            if (node["Paragraph"].Attributes["Align"] != null)
            {
                this.alignText = node["Paragraph"].Attributes["Align"].Value;
                string align = this.alignText;
                if (!(align == "left"))
                {
                    if (!(align == "right"))
                    {
                        if (!(align == "center"))
                        {
                            if (!(align == "justify"))
                            {
                                if (align == "justifyall")
                                {
                                    this.SetHorizontalAlign(HorizontalAlign3.JustifyAll);
                                }
                            }
                            else
                            {
                                this.SetHorizontalAlign(HorizontalAlign3.Justify);
                            }
                        }
                        else
                        {
                            this.SetHorizontalAlign(HorizontalAlign3.Center);
                        }
                    }
                    else
                    {
                        this.SetHorizontalAlign(HorizontalAlign3.Right);
                    }
                }
                else
                {
                    this.SetHorizontalAlign(HorizontalAlign3.Left);
                }
            }
            // VAlign follows the same rules: exact lowercase match, unknown values stored but
            // ignored.
            if (node["Paragraph"].Attributes["VAlign"] != null)
            {
                this.verticalAlignText = node["Paragraph"].Attributes["VAlign"].Value;
                string verticalText = this.verticalAlignText;
                if (!(verticalText == "top"))
                {
                    if (!(verticalText == "middle"))
                    {
                        if (verticalText == "bottom")
                        {
                            this.SetVerticalAlign(VerticalAlign.Bottom);
                        }
                    }
                    else
                    {
                        this.SetVerticalAlign(VerticalAlign.Middle);
                    }
                }
                else
                {
                    this.SetVerticalAlign(VerticalAlign.Top);
                }
            }
            // These four values are added to the current margins instead of replacing them, so
            // reading the same node twice doubles them; a left margin of 2 and SpaceBefore="3"
            // yields 5. WriteParagraphSpacing writes each margin side back under the same
            // attribute name it is read from here.
            if (node["Paragraph"].Attributes["SpaceBefore"] != null)
            {
                float value2 = this.ParseFloat(node["Paragraph"].Attributes["SpaceBefore"].Value);
                Margins margins = this.GetFormat();
                margins.SetLeft(margins.GetLeft() + value2);
            }
            if (node["Paragraph"].Attributes["SpaceAfter"] != null)
            {
                float value3 = this.ParseFloat(node["Paragraph"].Attributes["SpaceAfter"].Value);
                Margins margins2 = this.GetFormat();
                margins2.SetRight(margins2.GetRight() + value3);
            }
            if (node["Paragraph"].Attributes["LeftIndent"] != null)
            {
                float value4 = this.ParseFloat(node["Paragraph"].Attributes["LeftIndent"].Value);
                Margins margins3 = this.GetFormat();
                margins3.SetTop(margins3.GetTop() + value4);
            }
            if (node["Paragraph"].Attributes["RightIndent"] != null)
            {
                float value5 = this.ParseFloat(node["Paragraph"].Attributes["RightIndent"].Value);
                Margins margins4 = this.GetFormat();
                margins4.SetBottom(margins4.GetBottom() + value5);
            }
            // Stored as DefaultFontSize; it only takes effect when the TextAppearance read below
            // has no Size attribute.
            if (node["Paragraph"].Attributes["LineSpacing"] != null)
            {
                this.DefaultFontSize = this.ParseFloat(node["Paragraph"].Attributes["LineSpacing"].Value);
            }
        }
        if (node["TextAppearance"] != null)
        {
            this.ReadTextAppearance(node["TextAppearance"]);
        }
    }

    /// <summary>
    /// Each call builds a fresh ActionSet and loads it from the node, replacing the additional set
    /// when the flag is true and the main action otherwise.
    /// </summary>
    internal void LoadAction(XmlNode node, bool additional)
    {
        if (additional)
        {
            this.SetAdditionalAction(new ActionSet());
            this.GetAdditionalAction().Load(node);
        }
        else
        {
            this.action = new ActionSet();
            this.action.Load(node);
        }
    }

    /// <summary>
    /// Replaces any existing content with a new block read from the node.
    /// </summary>
    private void ReadContent(XmlNode node)
    {
        this.content = new TextBlock3(true);
        this.content.ReadXml(node);
    }

    /// <summary>
    /// Builds the font and colour from a TextAppearance element. The size starts as
    /// DefaultFontSize, or 10 when that is zero or less, and a Size attribute overrides it.
    /// </summary>
    private void ReadTextAppearance(XmlNode node)
    {
        string text = string.Empty;
        float num = ((this.DefaultFontSize > 0f) ? this.DefaultFontSize : 10f);
        FontStyle2 style = FontStyle2.Regular;
        if (node.Attributes["Name"] != null)
        {
            text = node.Attributes["Name"].Value;
        }
        if (node.Attributes["Size"] != null)
        {
            num = this.ParseFloat(node.Attributes["Size"].Value);
        }
        // Only one style is kept, checked in the order Bold, Italic, Strikeout, Underline; only
        // the attribute's presence counts, so Bold="false" still gives bold.
        if (node.Attributes["Bold"] != null)
        {
            style = FontStyle2.Bold;
        }
        else if (node.Attributes["Italic"] != null)
        {
            style = FontStyle2.Italic;
        }
        else if (node.Attributes["Strikeout"] != null)
        {
            style = FontStyle2.Strikeout;
        }
        else if (node.Attributes["Underline"] != null)
        {
            style = FontStyle2.Underline;
        }
        if (node["Fill"] != null)
        {
            XmlNode xmlNode = node["Fill"]["Color"];
            if (xmlNode != null && xmlNode.Attributes["RGB"] != null)
            {
                // RGB must hold three comma-separated byte values such as "255,0,0"; fewer than
                // three parts, or a value outside 0 to 255, makes this throw.
                string[] array = xmlNode.Attributes["RGB"].Value.Split(',');
                this.SetColor(new DeviceColor(byte.Parse(array[0]), byte.Parse(array[1]), byte.Parse(array[2])));
            }
        }
        // The five standard names, matched case-sensitively, produce built-in metrics without
        // looking up installed fonts.
        if (text == "TimesRoman" || text == "Helvetica" || text == "Courier" || text == "Symbol" || text == "ZapfDingbats")
        {
            switch (text)
            {
            case "TimesRoman":
            case "times":
                this.SetFont(new StandardFontMetrics(Standard14Font.TimesRoman, num, style));
                break;
            case "Helvetica":
                this.SetFont(new StandardFontMetrics(Standard14Font.Helvetica, num, style));
                break;
            case "Courier":
                this.SetFont(new StandardFontMetrics(Standard14Font.Courier, num, style));
                break;
            case "Symbol":
                this.SetFont(new StandardFontMetrics(Standard14Font.Symbol, num, style));
                break;
            case "ZapfDingbats":
                this.SetFont(new StandardFontMetrics(Standard14Font.ZapfDingbats, num, style));
                break;
            }
        }
        else if (text != string.Empty && num != 0f)
        {
            // Any other non-empty name with a non-zero size is built as a System.Drawing font,
            // with FontStyle2 cast straight to FontStyle.
            this.SetFont(new PdfFont2(new Font(text, num, (FontStyle)style), num, true));
        }
        // Any font whose GetText result differs from the requested name is swapped for Times Roman
        // at the same size and style, and FontFallback is set; with no Name attribute the
        // requested name is empty, so a font set earlier is swapped too.
        if (this.GetFont() != null && this.GetFont().GetText() != text)
        {
            this.SetFont(new StandardFontMetrics(Standard14Font.TimesRoman, num, style));
            this.FontFallback = true;
        }
    }

    /// <summary>
    /// When TextValue.RequiresUnicode reports true for the text and the current font is a
    /// StandardFontMetrics, replaces it with a PdfFont2 of the same name, base size and style; null
    /// text, a missing font and other font types are left alone.
    /// </summary>
    internal void UseSystemFont(string text)
    {
        if (text != null && TextValue.RequiresUnicode(text) && this.GetFont() != null && this.GetFont() is StandardFontMetrics)
        {
            this.SetFont(new PdfFont2(new Font(this.GetFont().GetText(), this.GetFont().GetBaseSize(), (FontStyle)this.GetFont().GetFont()), this.GetFont().GetBaseSize(), true));
        }
    }

    /// <summary>
    /// Writes state back into Node. Width, height and tooltip are written only when set, NoView
    /// only when locked, and Flags, Align and VAlign only when they differ from what was read, so
    /// unchanged values keep their original text.
    /// </summary>
    internal void SaveToXml()
    {
        if (this.GetIsLocked())
        {
            if (this.Node.Attributes["NoView"] != null)
            {
                this.Node.Attributes["NoView"].Value = "true";
            }
            else
            {
                XmlAttribute xmlAttribute = this.Node.OwnerDocument.CreateAttribute("NoView");
                xmlAttribute.InnerText = "true";
                this.Node.Attributes.Append(xmlAttribute);
            }
        }
        // Uses the same attribute pairing as LoadFromXml, so a loaded value goes back to the
        // attribute it came from.
        if (this.GetWidth() > 0f)
        {
            this.SetFloatAttribute(this.Node, "Height", this.GetWidth());
        }
        if (this.GetHeight() > 0f)
        {
            this.SetFloatAttribute(this.Node, "Width", this.GetHeight());
        }
        // Content goes into the existing Shadow element when there is one, otherwise into a new
        // Shadow appended at the end of Node.
        if (this.GetContent() != null)
        {
            if (this.Node["Shadow"] != null)
            {
                this.GetContent().ApplyToXml(this.Node["Shadow"]);
            }
            else
            {
                XmlNode xmlNode = this.Node.OwnerDocument.CreateNode(XmlNodeType.Element, "Shadow", string.Empty);
                this.GetContent().ApplyToXml(xmlNode);
                this.Node.AppendChild(xmlNode);
            }
        }
        if (this.flagsText != null || this.flagsText != string.Empty)
        {
            Visibility visibility = Visibility.Visible;
            // Visible is never written back, so returning to Visible leaves any old Flags
            // attribute as it is. Otherwise Flags is rewritten when the lowercase visibility name
            // differs from the text read; a read value of "Hidden" with visibility Hidden becomes
            // "hidden", and an element without Flags gains one.
            if (this.GetOwner() != visibility)
            {
                string text = this.flagsText;
                visibility = this.GetOwner();
                if (text != visibility.ToString().ToLower())
                {
                    if (this.Node.Attributes["Flags"] != null)
                    {
                        XmlAttribute obj = this.Node.Attributes["Flags"];
                        visibility = this.GetOwner();
                        obj.Value = visibility.ToString().ToLower();
                    }
                    else
                    {
                        XmlNode node = this.Node;
                        visibility = this.GetOwner();
                        this.SetAttribute(node, "Flags", visibility.ToString().ToLower());
                    }
                }
            }
        }
        // Only an existing TextAppearance child is updated; WriteTextAppearance never creates one.
        if (this.GetFont() != null)
        {
            this.WriteTextAppearance(this.Node);
        }
        // Margins are written on every save, even when unchanged, as long as at least one is
        // non-zero.
        this.WriteParagraphSpacing(this.Node);
        // A null or empty label writes nothing and leaves an existing tooltip in place.
        if (this.GetLabel() != null && this.GetLabel() != string.Empty)
        {
            if (this.Node["ToolTip"] != null)
            {
                string text2;
                if (this.Node["ToolTip"]["Text"] != null)
                {
                    text2 = this.GetLabel();
                    this.Node["ToolTip"]["Text"].InnerText = text2;
                }
                else
                {
                    XmlNode xmlNode2 = this.Node["ToolTip"].OwnerDocument.CreateNode(XmlNodeType.Element, "Text", string.Empty);
                    text2 = this.GetLabel();
                    xmlNode2.InnerText = text2;
                    this.Node["ToolTip"].AppendChild(xmlNode2);
                }
            }
            else
            {
                XmlNode xmlNode3 = this.Node.OwnerDocument.CreateNode(XmlNodeType.Element, "ToolTip", string.Empty);
                XmlNode xmlNode4 = xmlNode3.OwnerDocument.CreateNode(XmlNodeType.Element, "Text", string.Empty);
                string labelText = this.GetLabel();
                xmlNode4.InnerText = labelText;
                xmlNode3.AppendChild(xmlNode4);
                this.Node.AppendChild(xmlNode3);
            }
        }
        // Runs only when Align was present at load; the lowercase enum name is what gets written,
        // so Center gives "center".
        if (this.alignText != null && this.alignText != this.GetHorizontalAlign().ToString().ToLower())
        {
            string text3 = this.GetHorizontalAlign().ToString().ToLower();
            if (this.GetHorizontalAlign() == HorizontalAlign3.JustifyAll)
            {
                text3 = "justifyall";
            }
            if (this.Node["Paragraph"] != null)
            {
                if (this.Node["Paragraph"].Attributes["Align"] != null)
                {
                    this.Node["Paragraph"].Attributes["Align"].Value = text3;
                }
                else
                {
                    this.SetAttribute(this.Node["Paragraph"], "Align", text3);
                }
            }
            else
            {
                XmlNode xmlNode5 = this.Node.OwnerDocument.CreateNode(XmlNodeType.Element, "Paragraph", string.Empty);
                this.SetAttribute(xmlNode5, "Align", text3);
                this.Node.AppendChild(xmlNode5);
            }
        }
        // Same pattern as Align, writing "top", "middle" or "bottom" and creating a Paragraph
        // element when it is missing.
        if (this.verticalAlignText != null && this.GetVerticalAlign().ToString().ToLower() != this.verticalAlignText)
        {
            if (this.Node["Paragraph"] != null)
            {
                if (this.Node["Paragraph"].Attributes["VAlign"] != null)
                {
                    XmlAttribute obj2 = this.Node["Paragraph"].Attributes["VAlign"];
                    VerticalAlign align = this.GetVerticalAlign();
                    obj2.Value = align.ToString().ToLower();
                }
                else
                {
                    XmlElement xmlElement = this.Node["Paragraph"];
                    string name = "VAlign";
                    VerticalAlign align = this.GetVerticalAlign();
                    this.SetAttribute(xmlElement, name, align.ToString().ToLower());
                }
            }
            else
            {
                XmlNode xmlNode6 = this.Node.OwnerDocument.CreateNode(XmlNodeType.Element, "Paragraph", string.Empty);
                XmlNode obj3 = xmlNode6;
                string name2 = "VAlign";
                VerticalAlign align = this.GetVerticalAlign();
                this.SetAttribute(obj3, name2, align.ToString().ToLower());
                this.Node.AppendChild(xmlNode6);
            }
        }
    }

    /// <summary>
    /// Writes the four margins as attributes of the Link child, creating it when absent. Each value
    /// is the float's ToString result with "f" appended, so a left margin of 2.5 becomes
    /// SpaceBefore="2.5f". Nothing is written when all four margins are zero.
    /// </summary>
    private void WriteParagraphSpacing(XmlNode node)
    {
        if (this.GetFormat().GetBottom() != 0f || this.GetFormat().GetTop() != 0f || this.GetFormat().GetLeft() != 0f || this.GetFormat().GetRight() != 0f)
        {
            if (node["Link"] != null)
            {
                XmlAttributeCollection attributes = node["Link"].Attributes;
                if (attributes["SpaceBefore"] != null)
                {
                    attributes["SpaceBefore"].Value = this.GetFormat().GetLeft().ToString() + "f";
                }
                else
                {
                    string text = "SpaceBefore";
                    float num = this.GetFormat().GetLeft();
                    this.SetAttribute(node["Link"], text, num.ToString() + "f");
                }
                if (attributes["SpaceAfter"] != null)
                {
                    attributes["SpaceAfter"].Value = this.GetFormat().GetRight().ToString() + "f";
                }
                else
                {
                    string text2 = "SpaceAfter";
                    float num = this.GetFormat().GetRight();
                    this.SetAttribute(node["Link"], text2, num.ToString() + "f");
                }
                if (attributes["RightIndent"] != null)
                {
                    attributes["RightIndent"].Value = this.GetFormat().GetBottom().ToString() + "f";
                }
                else
                {
                    string text3 = "RightIndent";
                    float num = this.GetFormat().GetBottom();
                    this.SetAttribute(node["Link"], text3, num.ToString() + "f");
                }
                // LeftIndent is the last attribute handled, so returning here after updating it
                // skips nothing.
                if (attributes["LeftIndent"] != null)
                {
                    attributes["LeftIndent"].Value = this.GetFormat().GetTop().ToString() + "f";
                    return;
                }
                string text4 = "LeftIndent";
                float num2 = this.GetFormat().GetTop();
                this.SetAttribute(node["Link"], text4, num2.ToString() + "f");
            }
            else
            {
                XmlNode xmlNode = node.OwnerDocument.CreateNode(XmlNodeType.Element, "Link", string.Empty);
                string text5 = "SpaceBefore";
                float num = this.GetFormat().GetLeft();
                this.SetAttribute(xmlNode, text5, num.ToString() + "f");
                string text6 = "SpaceAfter";
                num = this.GetFormat().GetRight();
                this.SetAttribute(xmlNode, text6, num.ToString() + "f");
                string text7 = "RightIndent";
                num = this.GetFormat().GetBottom();
                this.SetAttribute(xmlNode, text7, num.ToString() + "f");
                string text8 = "LeftIndent";
                num = this.GetFormat().GetTop();
                this.SetAttribute(xmlNode, text8, num.ToString() + "f");
                node.AppendChild(xmlNode);
            }
        }
    }

    /// <summary>
    /// Converts a marker shape to the ShapeKind of the same name; any value without its own case
    /// becomes Check.
    /// </summary>
    internal ShapeKind ToCheckMark(MarkerShape shape)
    {
        ShapeKind result = ShapeKind.Check;
        switch (shape)
        {
        default:
            result = ShapeKind.Check;
            break;
        case MarkerShape.Check:
            result = ShapeKind.Check;
            break;
        case MarkerShape.Circle:
            result = ShapeKind.Circle;
            break;
        case MarkerShape.Cross:
            result = ShapeKind.Cross;
            break;
        case MarkerShape.Diamond:
            result = ShapeKind.Diamond;
            break;
        case MarkerShape.Square:
            result = ShapeKind.Square;
            break;
        case MarkerShape.Star:
            result = ShapeKind.Star;
            break;
        }
        return result;
    }

    /// <summary>
    /// Returns the symbol code string for a shape; Check and any shape without its own case give
    /// "4".
    /// </summary>
    internal string ToCheckName(ShapeKind shape)
    {
        ShapeKind kind = shape;
        string result = "4";
        switch (kind)
        {
        case ShapeKind.Circle:
            return "108";
        case ShapeKind.Cross:
            return "56";
        case ShapeKind.Diamond:
            return "117";
        case ShapeKind.Square:
            return "110";
        case ShapeKind.Star:
            return "72";
        default:
            return result;
        }
    }

    /// <summary>
    /// Updates the existing TextAppearance child from the current font and colour. Style attributes
    /// already present are never removed, so a change from bold to italic keeps Bold and adds
    /// Italic.
    /// </summary>
    private void WriteTextAppearance(XmlNode node)
    {
        if (this.GetFont() != null && node["TextAppearance"] != null)
        {
            XmlNode xmlNode = node["TextAppearance"];
            if (xmlNode.Attributes["Name"] != null)
            {
                xmlNode.Attributes["Name"].Value = this.GetFont().GetText();
            }
            else
            {
                this.SetAttribute(xmlNode, "Name", this.GetFont().GetText());
            }
            // A size of zero or less, or exactly 0.1, is not written, so any existing Size
            // attribute keeps its old value.
            if (this.GetFont().GetBaseSize() > 0f && this.GetFont().GetBaseSize() != 0.1f)
            {
                if (xmlNode.Attributes["Size"] != null)
                {
                    XmlAttribute obj = xmlNode.Attributes["Size"];
                    float num = this.GetFont().GetBaseSize();
                    obj.Value = num.ToString() + "f";
                }
                else
                {
                    string name = "Size";
                    float num = this.GetFont().GetBaseSize();
                    this.SetAttribute(xmlNode, name, num.ToString() + "f");
                }
            }
            // Bold and Italic are written as the lowercase style name ("bold", "italic"),
            // Underline and Strikeout as "true"; Regular writes nothing.
            FontStyle2 style = this.GetFont().GetFont();
            switch (style)
            {
            case FontStyle2.Bold:
                if (xmlNode.Attributes["Bold"] != null)
                {
                    XmlAttribute obj2 = xmlNode.Attributes["Bold"];
                    style = this.GetFont().GetFont();
                    obj2.Value = style.ToString().ToLower();
                }
                else
                {
                    string name2 = "Bold";
                    style = this.GetFont().GetFont();
                    this.SetAttribute(xmlNode, name2, style.ToString().ToLower());
                }
                break;
            case FontStyle2.Italic:
                if (xmlNode.Attributes["Italic"] != null)
                {
                    XmlAttribute obj3 = xmlNode.Attributes["Italic"];
                    style = this.GetFont().GetFont();
                    obj3.Value = style.ToString().ToLower();
                }
                else
                {
                    string name3 = "Italic";
                    style = this.GetFont().GetFont();
                    this.SetAttribute(xmlNode, name3, style.ToString().ToLower());
                }
                break;
            case FontStyle2.Underline:
                if (xmlNode.Attributes["Underline"] != null)
                {
                    xmlNode.Attributes["Underline"].Value = "true";
                }
                else
                {
                    this.SetAttribute(xmlNode, "Underline", "true");
                }
                break;
            case FontStyle2.Strikeout:
                if (xmlNode.Attributes["Strikeout"] != null)
                {
                    xmlNode.Attributes["Strikeout"].Value = "true";
                }
                else
                {
                    this.SetAttribute(xmlNode, "Strikeout", "true");
                }
                break;
            }
            this.GetColor();
            DeviceColor deviceColor = this.GetColor();
            // Black (all three bytes zero) is never written, so an existing RGB value stays when
            // the colour is black. Otherwise the bytes are joined as "r,g,b", so 0,128,255 becomes
            // "0,128,255", the same format ReadTextAppearance parses.
            if (deviceColor.GetRedByte() != 0 || deviceColor.GetGreenByte() != 0 || deviceColor.GetBlueByte() != 0)
            {
                string text = "";
                text = text + deviceColor.GetRedByte() + ",";
                text = text + deviceColor.GetGreenByte() + ",";
                text += deviceColor.GetBlueByte();
                if (xmlNode["Fill"] != null)
                {
                    if (xmlNode["Fill"]["Color"] != null)
                    {
                        if (xmlNode["Fill"]["Color"].Attributes["RGB"] != null)
                        {
                            xmlNode["Fill"]["Color"].Attributes["RGB"].Value = text;
                        }
                        else
                        {
                            this.SetAttribute(xmlNode["Fill"]["Color"], "RGB", text);
                        }
                    }
                    else
                    {
                        XmlNode xmlNode2 = xmlNode.OwnerDocument.CreateNode(XmlNodeType.Element, "Color", string.Empty);
                        this.SetAttribute(xmlNode2, "RGB", text);
                        xmlNode["Fill"].AppendChild(xmlNode2);
                    }
                }
                else
                {
                    XmlNode xmlNode3 = xmlNode.OwnerDocument.CreateNode(XmlNodeType.Element, "Fill", string.Empty);
                    XmlNode xmlNode4 = xmlNode3.OwnerDocument.CreateNode(XmlNodeType.Element, "Color", string.Empty);
                    this.SetAttribute(xmlNode4, "RGB", text);
                    xmlNode3.AppendChild(xmlNode4);
                    xmlNode.AppendChild(xmlNode3);
                }
            }
        }
    }

    /// <summary>
    /// Creates an attribute in the node's own document and appends it; callers use it when the
    /// attribute is not already present.
    /// </summary>
    internal void SetAttribute(XmlNode node, string name, string value)
    {
        XmlAttribute xmlAttribute = node.OwnerDocument.CreateAttribute(name);
        xmlAttribute.Value = value;
        node.Attributes.Append(xmlAttribute);
    }

    /// <summary>
    /// Any rotation other than the three quarter turns, including none, gives 0.
    /// </summary>
    internal int GetRotationDegrees()
    {
        int result = 0;
        switch (this.GetRotation())
        {
        case Rotation.RotateAngle180:
            result = 180;
            break;
        case Rotation.RotateAngle270:
            result = 270;
            break;
        case Rotation.RotateAngle90:
            result = 90;
            break;
        }
        return result;
    }

    /// <summary>
    /// Returns a rectangle sized from rect but placed relative to the origin, ignoring rect's own X
    /// and Y, with sides swapped for quarter turns. A 100 by 20 rect gives (0, 0, 100, 20) at 0,
    /// (-20, 0, 20, 100) at 90, (-100, -20, 100, 20) at 180 and (0, -100, 20, 100) at 270.
    /// </summary>
    internal RectangleF RotateRectangle(RectangleF rect)
    {
        RectangleF result = default(RectangleF);
        // GetRotationDegrees only returns 0, 90, 180 or 270, so one of these cases always applies.
        switch (this.GetRotationDegrees())
        {
        case 0:
            result = new RectangleF(0f, 0f, rect.Width, rect.Height);
            break;
        case 90:
            result = new RectangleF(0f - rect.Height, 0f, rect.Height, rect.Width);
            break;
        case 180:
            result = new RectangleF(0f - rect.Width, 0f - rect.Height, rect.Width, rect.Height);
            break;
        case 270:
            result = new RectangleF(0f, 0f - rect.Width, rect.Height, rect.Width);
            break;
        }
        return result;
    }
}
