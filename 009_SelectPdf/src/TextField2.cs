/*
 * Holds one fillable text field. LoadFromXml reads its size limits, value, mode (multi-line, cells
 * or password), text margins and style from its XML element, then tries to replace the value with
 * one found in a bound data document, using XPath strings built from the parent's names.
 * ComputeSize2 settles the final width and height from the explicit size, the limits and the
 * measured text. Draw calls ComputeSize2 and paints the border, the background and either one
 * string or a row of cells. UpdateXmlNode and WriteXml write the current state back into the
 * element and into an output writer. Node, Parent and the format padding are base-class state, so
 * LoadFromXml has to run before sizing or drawing.
 */
using System;
using System.Drawing;
using System.Xml;

/// <summary>
/// Every reader treats a min or max limit of zero or less as no limit, because each one is tested
/// with "&gt; 0" before use.
/// </summary>
sealed class TextField2 : AnnotationBase2
{
    /// <summary>
    /// For a text-area field this holds markup (InnerXml or OuterXml), while _textAreaText holds
    /// the plain text that is measured and drawn.
    /// </summary>
    string _textValue;
    float _minWidth;
    float _maxWidth;
    float _minHeight;
    float _maxHeight;
    /// <summary>
    /// The value '\0' means no character was set, and Draw then repeats a decoded default mask
    /// string, one per value character.
    /// </summary>
    char _passwordCharAttribute;
    /// <summary>
    /// LoadFromXml assigns this directly from the parsed attribute, so a loaded value does not pass
    /// through the positive-only check in SetMaxLength.
    /// </summary>
    int _maxLength;
    /// <summary>
    /// Number of cells. Draw splits the value width evenly among them, and zero means the field is
    /// not drawn as cells.
    /// </summary>
    int _combCount;
    /// <summary>
    /// Set only when the password element is read. UpdateXmlNode uses this flag, not the mode, to
    /// choose where the style is written back.
    /// </summary>
    bool _isPasswordField;
    ControlType _controlTypeAttribute;
    /// <summary>
    /// Set when the value comes from the text-area child. Sizing and drawing then use _textAreaText
    /// instead of the stored markup.
    /// </summary>
    internal bool _isTextAreaControl;
    string _textAreaText;
    /// <summary>
    /// Stays null unless a margin child is present under the mode element, and ApplyTextMargins
    /// does nothing while it is null.
    /// </summary>
    Margins _textMargins;
    /// <summary>
    /// Set by Draw when the value box had to be raised to one font height. ApplyTextMargins then
    /// skips the top and bottom margins so the text keeps a full line.
    /// </summary>
    bool _isOutOfBounds;
    internal string Caption = string.Empty;

    #region "constructors"
    /// <summary>
    /// The name goes through the base SetText. LoadFromXml later uses it as the last step of its
    /// lookup paths, and WriteXml uses it as the element name.
    /// </summary>
    internal TextField2(string name)
    {
        SetText(name);
    }

    internal TextField2()
        : base()
    {
    }

    internal TextField2(string name, string value)
    {
        SetText(name);
        SetText2(value);
    }
    #endregion

    #region "properties"
    /// <summary>
    /// Gets the maximum width of the control.
    /// </summary>
    /// <returns>The maximum width of the control.</returns>
    public float GetMaxWidth()
    {
        return _maxWidth;
    }
    /// <summary>
    /// Sets the maximum width of the control.
    /// </summary>
    /// <param name="maxWidth">The maximum width of the control.</param>
    public void SetMaxWidth(float maxWidth)
    {
        _maxWidth = maxWidth;
    }
    /// <summary>
    /// Gets the maximum height of the control.
    /// </summary>
    /// <returns>The maximum height of the control.</returns>
    public float GetMaxHeight()
    {
        return _maxHeight;
    }
    /// <summary>
    /// Sets the maximum height of the control.
    /// </summary>
    /// <param name="maxHeight">The maximum height of the control.</param>
    public void SetMaxHeight(float maxHeight)
    {
        _maxHeight = maxHeight;
    }
    /// <summary>
    /// Gets the minimum width of the control.
    /// </summary>
    /// <returns>The minimum width of the control.</returns>
    public float GetMinWidth()
    {
        return _minWidth;
    }
    /// <summary>
    /// Sets the minimum width of the control.
    /// </summary>
    /// <param name="minWidth">The minimum width of the control.</param>
    public void SetMinWidth(float minWidth)
    {
        _minWidth = minWidth;
    }
    /// <summary>
    /// Gets the minimum height of the control.
    /// </summary>
    /// <returns>The minimum height of the control.</returns>
    public float GetMinHeight()
    {
        return _minHeight;
    }
    /// <summary>
    /// Sets the minimum height of the control.
    /// </summary>
    /// <param name="minHeight">The minimum height of the control.</param>
    public void SetMinHeight(float minHeight)
    {
        _minHeight = minHeight;
    }
    /// <summary>
    /// Sets the text of the control.
    /// </summary>
    /// <param name="text">The text of the control.</param>
    public void SetText2(string text)
    {
        _textValue = text;
    }
    /// <summary>
    /// Gets the text of the control.
    /// </summary>
    /// <returns>The text of the control.</returns>
    public string GetText2()
    {
        return _textValue;
    }
    /// <summary>
    /// Gets the type of the control.
    /// </summary>
    /// <returns>The type of the control.</returns>
    public ControlType GetMode()
    {
        return _controlTypeAttribute;
    }
    /// <summary>
    /// Sets the type of the control.
    /// </summary>
    /// <param name="theValue">The type of the control.</param>
    public void SetMode(ControlType theValue)
    {
        _controlTypeAttribute = theValue;
    }
    /// <summary>
    /// Gets the password character of the control.
    /// </summary>
    /// <returns>The password character.</returns>
    public char GetPasswordChar()
    {
        return _passwordCharAttribute;
    }
    /// <summary>
    /// Sets the password character of the control.
    /// </summary>
    /// <param name="passwordCharAttribute">The password character.</param>
    public void SetPasswordChar(char passwordCharAttribute)
    {
        _passwordCharAttribute = passwordCharAttribute;
    }
    /// <summary>
    /// Gets the maximum text length of the control.
    /// </summary>
    /// <returns>The maximum text length.</returns>
    public int GetMaxLength()
    {
        return _maxLength;
    }
    /// <summary>
    /// Sets the maximum text length of the control. Values not greater than zero are ignored.
    /// </summary>
    /// <param name="maxLength">The maximum text length.</param>
    public void SetMaxLength(int maxLength)
    {
        if (maxLength > 0)
            _maxLength = maxLength;
    }
    /// <summary>
    /// Gets the number of cells of the control.
    /// </summary>
    /// <returns>The number of cells.</returns>
    public int GetCombCount()
    {
        return _combCount;
    }
    /// <summary>
    /// Sets the number of cells of the control. Negative values are ignored.
    /// </summary>
    /// <param name="combCount">The number of cells.</param>
    public void SetCombCount(int combCount)
    {
        if (combCount >= 0)
            _combCount = combCount;
    }
    #endregion
    #region internal methods
    /// <summary>
    /// Width comes from the explicit width, else the min width, else the max width, else 0. Height
    /// comes from the explicit height, or else from the min height raised to fit the measured text.
    /// Example: width 0, min width 100, min height 20, text measured 35 high, format top 2 and
    /// bottom 2, max height 30. Height becomes 20, then 35 + 4 = 39, then 30 because 35 exceeds the
    /// max. The method returns 100x30, or 30x100 at 90 or 270 degrees.
    /// </summary>
    internal SizeF ComputeSize2()
    {
        // The locals start at zero. A zero left here never shrinks the control, because the last
        // step only ever grows the stored size.
        float height = 0;
        float width = 0;

        // setting control size
        if (GetWidth() <= 0)
        {
            // The min width is preferred over the max width when the control has no width of its
            // own.
            if (GetMinWidth() > 0)
                width = GetMinWidth();
            else
                if (GetMaxWidth() > 0)
                    width = GetMaxWidth();
        }
        else
            width = GetWidth();

        if (GetHeight() <= 0)
        {
            if (GetMinHeight() > 0)
            {
                height = GetMinHeight();
                if (height < GetMinHeight())
                    height = GetMinHeight();

                // Text-based growth happens only when Parent is a ReportItem; a parent of any
                // other type leaves the height at the min height.
                ReportItem parent = Parent as ReportItem;

                // Growth needs a non-empty value, a font, and a parent whose flow is not a row, so
                // fields inside a row keep their min height.
                if (string.IsNullOrEmpty(GetText2()) == false && GetFont() != null && parent != null && parent.FlowDirection() != BlockDirection.Row)
                {
                    SizeF stringSize = SizeF.Empty;
                    // Text-area text is always wrapped to the width. Plain text is measured on one
                    // line first and wrapped only when that line is wider than the width.
                    if (_isTextAreaControl)
                    {
                        if (_textAreaText != null)
                            stringSize = GetFont().MeasureTextWidth(_textAreaText, width);
                    }
                    else
                    {
                        stringSize = GetFont().MeasureText(GetText2());
                        if (stringSize.Width > width)
                            stringSize = GetFont().MeasureTextWidth(GetText2(), width);
                    }
                    // The measured height replaces the min height only when it is larger, and the
                    // format's top and bottom padding are then added on top of it.
                    if (height < stringSize.Height)
                    {
                        height = stringSize.Height;

                        if (parent.FlowDirection() != BlockDirection.Row)
                            height += GetFormat().GetTop() + GetFormat().GetBottom();
                    }
                    // The cap is tested against the measured text height, not the padded one, and
                    // when it applies it replaces the padded result.
                    if (GetMaxHeight() > 0 && stringSize.Height > GetMaxHeight())
                        height = GetMaxHeight();
                }
            }
            else if (Node.Attributes[StringResolver.Decode(-75685055)] == null)
            {
                // This branch runs only when there is no min height and the decoded attribute is
                // absent from Node. It sets the height on the control itself and then copies it
                // into the local height. An empty value gets one font line plus 0.5.
                if (GetFont() != null)
                {
                    if (_isTextAreaControl)
                        SetHeight(GetFont().MeasureTextWidth(_textAreaText, GetWidth()).Height);
                    else if (GetText2() != string.Empty)
                        SetHeight(GetFont().MeasureTextWidth(GetText2(), GetWidth()).Height);
                    else if (GetFont().MeasureHeight() > GetHeight())
                        SetHeight(GetFont().MeasureHeight() + 0.5f);
                }
                height = GetHeight();
            }
            else
                if (GetMaxHeight() > 0)
                    height = GetMaxHeight();
        }
        else
            height = GetHeight();

        // Both sizes only grow. A stored size that is already larger than the computed one is
        // kept, and the return value still uses the computed locals.
        if (GetWidth() < width)
            SetWidth(width);
        if (GetHeight() < height)
            SetHeight(height);

        // setting the accordingly size according to the rotation angle
        if (GetRotation() == Rotation.RotateAngle270 || GetRotation() == Rotation.RotateAngle90)
            return new SizeF(height, width);
        else
            return new SizeF(width, height);
    }

    /// <summary>
    /// Runs in a fixed order: common attributes, limits, value, mode and style, a bound value from
    /// displayDocument, then an indexed lookup in displayDocument. Each later step that finds a
    /// node overwrites the value set by the steps before it.
    /// </summary>
    internal void LoadFromXml(XmlNode sourceElement, XmlDocument displayDocument)
    {
        // Node is set before the name check, so UpdateXmlNode and the height lookup in
        // ComputeSize2 work on this element even when it is not processed further.
        Node = sourceElement;
        if (sourceElement.Name == StringResolver.Decode(-75570566))
        {
            // The one-argument overload reads the common attributes first, and the field name used
            // in the paths below is then read through GetText.
            LoadFromXml(sourceElement);

            // getting the size limits of the control
            if (sourceElement.Attributes[StringResolver.Decode(-75950738)] != null)
                SetMinWidth(ReadXmlUnitValues(sourceElement.Attributes[StringResolver.Decode(-75950738)].Value));

            if (sourceElement.Attributes[StringResolver.Decode(-75950747)] != null)
                SetMinHeight(ReadXmlUnitValues(sourceElement.Attributes[StringResolver.Decode(-75950747)].Value));

            if (sourceElement.Attributes[StringResolver.Decode(-75950765)] != null)
                SetMaxWidth(ReadXmlUnitValues(sourceElement.Attributes[StringResolver.Decode(-75950765)].Value));

            if (sourceElement.Attributes[StringResolver.Decode(-75950736)] != null)
                SetMaxHeight(ReadXmlUnitValues(sourceElement.Attributes[StringResolver.Decode(-75950736)].Value));

            // getting the value of the control
            if (sourceElement[StringResolver.Decode(-75634055)] != null)
            {
                // The value container can hold either a plain child or a text-area child, and only
                // the first one found is read.
                if (sourceElement[StringResolver.Decode(-75634055)][StringResolver.Decode(-75665529)] != null)
                {
                    SetText2(sourceElement[StringResolver.Decode(-75634055)][StringResolver.Decode(-75665529)].Value);
                    // XmlElement.Value is always null for an element, so the InnerText assigned
                    // here is the value that is kept.
                    if (sourceElement[StringResolver.Decode(-75634055)][StringResolver.Decode(-75665529)].Value == null)
                        SetText2(sourceElement[StringResolver.Decode(-75634055)][StringResolver.Decode(-75665529)].InnerText);

                    // int.Parse throws FormatException on non-numeric text. This code is outside
                    // the try block below, so the exception leaves LoadFromXml.
                    if (sourceElement[StringResolver.Decode(-75634055)][StringResolver.Decode(-75665529)].Attributes[StringResolver.Decode(-75952461)] != null)
                        _maxLength = int.Parse(sourceElement[StringResolver.Decode(-75634055)][StringResolver.Decode(-75665529)].Attributes[StringResolver.Decode(-75952461)].InnerText);
                }

                else if (sourceElement[StringResolver.Decode(-75634055)][StringResolver.Decode(-75950910)] != null)
                {
                    // InnerXml keeps any child markup in the stored value, while InnerText gives
                    // the plain text used for sizing and drawing.
                    SetText2(sourceElement[StringResolver.Decode(-75634055)][StringResolver.Decode(-75950910)].InnerXml);
                    _textAreaText = sourceElement[StringResolver.Decode(-75634055)][StringResolver.Decode(-75950910)].InnerText;
                    _isTextAreaControl = true;
                }
            }

            // getting control's type
            if (sourceElement[StringResolver.Decode(-75950881)] != null)
            {
                if (sourceElement[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951384)] != null)
                {
                    // A flag value of exactly 1 selects Multiline. The cell check that follows can
                    // override it, so a field that has both ends up in Comb mode.
                    if (sourceElement[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951384)].Attributes[StringResolver.Decode(-75952574)] != null &&
                        int.Parse(sourceElement[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951384)].Attributes[StringResolver.Decode(-75952574)].InnerText) == 1)
                        SetMode(ControlType.Multiline);


                    if (sourceElement[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951384)][StringResolver.Decode(-75952088)] != null &&
                        sourceElement[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951384)][StringResolver.Decode(-75952088)].Attributes[StringResolver.Decode(-75952089)] != null)
                    {
                        // A negative count is ignored by SetCombCount, and zero keeps the mode
                        // chosen so far.
                        SetCombCount(int.Parse(sourceElement[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951384)][StringResolver.Decode(-75952088)].Attributes[StringResolver.Decode(-75952089)].InnerText));
                        if (GetCombCount() > 0)
                            SetMode(ControlType.Comb);
                    }

                    if (sourceElement[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951384)][StringResolver.Decode(-75591752)] != null)
                        LoadAction(sourceElement[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951384)][StringResolver.Decode(-75591752)], false);

                    if (sourceElement[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951384)][StringResolver.Decode(-75951048)] != null)
                    {
                        // A fresh Margins object is filled from the margin child, replacing any
                        // margins from an earlier load.
                        _textMargins = new Margins();
                        ApplyLayoutAttributes(sourceElement[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951384)][StringResolver.Decode(-75951048)], _textMargins);
                    }
                }
                else if (sourceElement[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951365)] != null)
                {
                    // The password element is read only when the plain element is absent.
                    SetMode(ControlType.Password);

                    // char.Parse throws unless the attribute text is exactly one character.
                    if (sourceElement[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951365)].Attributes[StringResolver.Decode(-75952558)] != null)
                        _passwordCharAttribute = char.Parse(sourceElement[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951365)].Attributes[StringResolver.Decode(-75952558)].InnerText);

                    if (sourceElement[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951365)][StringResolver.Decode(-75591752)] != null)
                        LoadAction(sourceElement[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951365)][StringResolver.Decode(-75591752)], false);
                    _isPasswordField = true;
                    if (sourceElement[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951365)][StringResolver.Decode(-75951048)] != null)
                    {
                        _textMargins = new Margins();
                        ApplyLayoutAttributes(sourceElement[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951365)][StringResolver.Decode(-75951048)], _textMargins);
                    }
                }
            }

            // copying the value from the bound data document, if such an element exists
            try
            {
                // Any exception in this block is caught and discarded, so a bad path or a failed
                // lookup keeps the value read from the element. The bound path comes from the
                // binding child's path attribute, or else from the field name, or else from
                // Parent.Description joined to the name.
                char[] mySplit = new char[1];
                mySplit[0] = '.';
                string xpath = string.Empty;
                bool prefixApplyToValue = false;
                if (sourceElement[StringResolver.Decode(-75950939)] != null)
                {
                    XmlNode node = sourceElement[StringResolver.Decode(-75950939)];
                    // The prefix flag is true only when the mode attribute exists and differs from
                    // one decoded value. A true flag disables both Description-based paths below.
                    if (node.Attributes[StringResolver.Decode(-75950928)] != null && node.Attributes[StringResolver.Decode(-75950928)].Value != StringResolver.Decode(-75606765))
                        prefixApplyToValue = true;
                    if (node.Attributes[StringResolver.Decode(-75950707)] != null)
                    {
                        string nodeAttrValue = node.Attributes[StringResolver.Decode(-75950707)].Value;

                        bool applyTryWithIndexed = false;
                        // When either decoded marker appears in the path, it is used without the
                        // Parent.Description prefix.
                        if (nodeAttrValue.Contains(StringResolver.Decode(-75950693)) || nodeAttrValue.Contains(StringResolver.Decode(-75669096)))
                            applyTryWithIndexed = true;

                        xpath = nodeAttrValue.Replace(StringResolver.Decode(-75950699), string.Empty);
                        xpath = xpath.Replace(StringResolver.Decode(-75950684), string.Empty);
                        xpath = xpath.Replace(StringResolver.Decode(-75950659), string.Empty);
                        if (applyTryWithIndexed == false && node.Attributes[StringResolver.Decode(-75950928)] != null && node.Attributes[StringResolver.Decode(-75950928)].Value == StringResolver.Decode(-75950773) && Parent.Description != string.Empty)
                            xpath = Parent.Description + StringResolver.Decode(-75678977) + xpath;
                    }
                    else if (node.Attributes[StringResolver.Decode(-75950928)] != null && node.Attributes[StringResolver.Decode(-75950928)].Value == StringResolver.Decode(-75517454))
                    {
                        xpath = GetText();
                    }

                    else if (Parent.Description != null && !prefixApplyToValue)
                    {
                        xpath = Parent.Description + StringResolver.Decode(-75678977) + GetText();
                        xpath = xpath.Replace(StringResolver.Decode(-75950684), string.Empty);
                        // Dots become slashes, so a dotted name "a.b" turns into the steps "a/b".
                        xpath = xpath.Replace('.', '/');
                    }
                }
                // The query is a decoded prefix, then the part of Parent.FullName before the first
                // dot (with a decoded substring removed), then a decoded separator, then the path.
                // For a FullName of "Form.Page" only "Form" is used.
                if (xpath != string.Empty)
                {
                    xpath = xpath.Replace(StringResolver.Decode(-75950684), string.Empty);
                    xpath = xpath.Replace('.', '/');
                    string parentMapping = Parent.FullName.Split(mySplit)[0];
                    parentMapping = parentMapping.Replace(StringResolver.Decode(-75950779), string.Empty);
                    parentMapping = parentMapping + StringResolver.Decode(-75671065) + xpath;
                    parentMapping = StringResolver.Decode(-75679002) + parentMapping;
                    if (displayDocument != null)
                    {
                        XmlNode nodeFromDocument = displayDocument.SelectSingleNode(parentMapping);
                        if (nodeFromDocument != null)
                        {
                            // Only the first child of the matched node is read. A text-area field
                            // keeps that child's OuterXml as markup and its InnerText for drawing.
                            if (nodeFromDocument.FirstChild != null)
                            {
                                if (_isTextAreaControl)
                                {
                                    SetText2(nodeFromDocument.FirstChild.OuterXml);
                                    _textAreaText = nodeFromDocument.FirstChild.InnerText;
                                }
                                else
                                    SetText2(nodeFromDocument.FirstChild.InnerText);
                            }
                        }
                        // for not prefixApply values we try to find the element, if present, in the parent of the
                        // table
                        else if (Parent.Description != null && !prefixApplyToValue)
                        {
                            // This retry rebuilds the path from Parent.Description and the field
                            // name, and it stores InnerText even for text-area fields.
                            parentMapping = Parent.FullName.Split(mySplit)[0];
                            parentMapping = parentMapping.Replace(StringResolver.Decode(-75950779), string.Empty);
                            xpath = Parent.Description + StringResolver.Decode(-75678977) + GetText();
                            xpath = xpath.Replace(StringResolver.Decode(-75950684), string.Empty);
                            xpath = xpath.Replace('.', '/');
                            parentMapping = parentMapping + StringResolver.Decode(-75671065) + xpath;
                            parentMapping = StringResolver.Decode(-75679002) + parentMapping;
                            nodeFromDocument = displayDocument.SelectSingleNode(parentMapping);
                            if (nodeFromDocument != null && nodeFromDocument.FirstChild != null)
                                SetText2(nodeFromDocument.FirstChild.InnerText);
                        }
                    }
                }
            }
            catch { }
            // saving the initial xpath relative statement
            FullName = Parent.FullName;

            // composing the xpath relative statement string
            string xpathRelative = string.Empty;
            // An empty FullName gives a path made of the field name alone, without the separator.
            if (FullName != string.Empty)
                xpathRelative = FullName + StringResolver.Decode(-75678977) + GetText();
            else
                xpathRelative = GetText();

            if (displayDocument != null)
            {
                // searching the control value in the display xml file

                // tweaking the statement with selector index
                string mySearch = xpathRelative;
                // The path is split on '['. A piece containing the decoded marker keeps only the
                // text starting two characters after its ']'. For a piece "x]/Rest", IndexOf(']')
                // is 1, so "Rest" from index 3 is appended after the separator. Nothing is
                // appended when the piece ends at that point.
                string[] mySplitSearch = mySearch.Split('[');
                string modMySearch = string.Empty;
                foreach (string nextSplit in mySplitSearch)
                {
                    if (nextSplit.Contains(StringResolver.Decode(-75684651)))
                    {
                        int nextSelector = nextSplit.IndexOf(']') + 2;
                        if (nextSplit.Length > nextSelector)
                            modMySearch = modMySearch + StringResolver.Decode(-75671065) + nextSplit.Substring(nextSelector);
                    }
                    else
                        modMySearch += nextSplit;
                }

                modMySearch = StringResolver.Decode(-75679002) + modMySearch;
                // Each pass removes the character just before the decoded token, along with the
                // token's own step up to the next separator, and then trims trailing slashes. The
                // loop stops only when no token is left.
                while (modMySearch.Contains(StringResolver.Decode(-75684154)))
                {
                    // resolving the parent steps
                    int backSlash = modMySearch.IndexOf(StringResolver.Decode(-75684154));
                    if (backSlash != -1)
                    {
                        string parentC = modMySearch.Substring(0, backSlash - 1);
                        string xpathC = modMySearch.Substring(backSlash);
                        int xpathCSlash = xpathC.IndexOf(StringResolver.Decode(-75671065));
                        string xpathCOut = string.Empty;
                        if (xpathCSlash != -1)
                            xpathCOut = xpathC.Substring(xpathCSlash);
                        modMySearch = parentC + xpathCOut;
                        modMySearch = modMySearch.TrimEnd(new char[] { '/' });
                    }
                }


                XmlNodeList nodes = displayDocument.SelectNodes(modMySearch);
                // The match index comes from Parent.CountNamed for this field's name. A value is
                // taken only when there are more matches than that index, so an index of 2 needs
                // at least 3 nodes.
                int indexMultyples = Parent.CountNamed(GetText());
                if (nodes != null && nodes.Count > indexMultyples)
                {
                    XmlNode nodeFromDocument = nodes[indexMultyples];
                    if (nodeFromDocument != null && nodeFromDocument.FirstChild != null)
                        SetText2(nodeFromDocument.FirstChild.InnerText);
                }
            }
        }
    }


    #region Rendering

    /// <summary>
    /// Renders this instance.
    /// </summary>
    internal void Draw(PageCanvas graphics, RectangleF bounds)
    {
        // setting a font if no font is provided
        if (GetFont() == null)
        {
            // When there is no font, or the font measures under one unit high, the field falls
            // back to Helvetica 10 Regular.
            SetFont(new StandardFontMetrics(Standard14Font.Helvetica, 10f, FontStyle2.Regular));
        }
        else
        {
            if (GetFont().MeasureHeight() < 1f)
                SetFont(new StandardFontMetrics(Standard14Font.Helvetica, 10f, FontStyle2.Regular));
        }

        // A non-empty value with FontFallback on lets UseSystemFont choose a font for the value's
        // characters before measuring.
        if (GetText2() != string.Empty && FontFallback)
            UseSystemFont(GetText2());

        // extracting size of the displayed text
        SizeF stringSize = ComputeSize2();

        // creating the string format for the control value
        Paragraph2 stringDrawOptions = new Paragraph2();

        // setting the alignment of the control value
        stringDrawOptions.SetLineAlignment((VerticalAlignment)GetVerticalAlign());
        // The horizontal alignment is mapped through MapAlignment, while the vertical one is cast
        // straight to VerticalAlignment.
        stringDrawOptions.SetAlignment(MapAlignment(GetHorizontalAlign()));

        // calculating the interior size and bounds of the element
        RectangleF interiorSize = new RectangleF(bounds.Location.X + GetFormat().GetLeft(), bounds.Location.Y + GetFormat().GetTop(), stringSize.Width - (GetFormat().GetRight() + GetFormat().GetLeft()), stringSize.Height - (GetFormat().GetTop() + GetFormat().GetBottom()));
        // Nothing is drawn when the padding uses up all of the height.
        if (interiorSize.Height > 0)
        {
            // The border is skipped only for fields that have no action and sit in a parent whose
            // flow is a row.
            bool rowParentNode = false;
            if (GetAction() == null)
            {
                ReportItem parent = Parent as ReportItem;
                if (parent != null && parent.FlowDirection() == BlockDirection.Row)
                    rowParentNode = true;
            }

            // drawing element border
            if (GetAdditionalAction() != null && GetAdditionalAction().GetVisibility() != Visibility.Hidden && GetAdditionalAction().GetVisibility() != Visibility.Invisible && !rowParentNode)
                GetAdditionalAction().Render(graphics, bounds);

            // drawing element background
            if (GetOwner() != Visibility.Invisible && GetContent() != null)
            {
                // A background without a font takes the field's font, and its box is then raised
                // to at least one line of that font.
                if (GetContent().GetFont() == null)
                    GetContent().SetFont(GetFont());
                if (interiorSize.Height < GetContent().GetFont().MeasureHeight())
                {
                    if (interiorSize.Height + (GetFormat().GetTop() + GetFormat().GetBottom()) >= GetContent().GetFont().MeasureHeight())
                        interiorSize.Height = GetContent().GetFont().MeasureHeight();
                    else
                        interiorSize.Height = GetContent().GetFont().MeasureHeight();

                }
                // The background is drawn with the field's rotation in degrees.
                GetContent().Render(graphics, interiorSize, GetRotationDegrees());
            }

            // drawing element value
            RectangleF valueDisplayBounds = ArrangeBounds(interiorSize, GetRotation(), GetContent());
            // A missing color becomes black. If the value box is shorter than one font line, it is
            // raised to that height and _isOutOfBounds is set.
            if (GetText2() != null && GetText2() != string.Empty)
            {
                // setting control value text color
                if (GetColor().IsEmpty())
                    SetColor((DeviceColor)Color.Black);

                // checking that the height is not lower than the font height
                if (valueDisplayBounds.Height < GetFont().MeasureHeight())
                {
                    if (valueDisplayBounds.Height + (GetFormat().GetTop() + GetFormat().GetBottom()) >= GetFont().MeasureHeight())
                        valueDisplayBounds.Height = GetFont().MeasureHeight();
                    else
                        valueDisplayBounds.Height = GetFont().MeasureHeight();
                    _isOutOfBounds = true;
                }
            }
            // Hidden skips only the value, cells and action. The border and background above have
            // already been drawn.
            if (GetOwner() != Visibility.Hidden)
            {
                // Cell mode draws onto a separate form sized like the value box, where each cell
                // width is the width divided by the count. Example: width 120 and 6 cells give
                // cells 20 wide, and "ABC" fills the first 3. Characters beyond the count are not
                // drawn. Cell mode returns early, so margins, password masking and the plain
                // string path never apply to it.
                if (GetMode() == ControlType.Comb && GetCombCount() > 0)
                {
                    // clipping the combs
                    RectangleF clipBounds = valueDisplayBounds;
                    // The cells are laid out in the form's own coordinates starting at the origin,
                    // while clipBounds keeps the position on the page.
                    valueDisplayBounds.Location = PointF.Empty;
                    PdfPage3 clipPath = new PdfPage3(valueDisplayBounds.Size);
                    // The cast to float does not check the count. The enclosing condition
                    // guarantees it is above zero.
                    float combWidth = (float)(valueDisplayBounds.Width / GetCombCount());

                    // setting comb styles
                    Pen2 combPen = null;
                    CloneableNode combBrush = null;
                    if (GetAction() != null && GetAction().GetVisibility() != Visibility.Hidden)
                    {
                        combPen = GetAction().GetPen();
                        combBrush = GetAction().GetBrush(bounds);
                    }

                    // getting the value characters
                    char[] comValue = null;
                    if (GetText2() != null && GetText2() != string.Empty)
                        comValue = GetText2().ToCharArray();

                    // building the full size comb
                    RectangleF combBounds = new RectangleF(valueDisplayBounds.X, valueDisplayBounds.Y, combWidth, valueDisplayBounds.Height);
                    for (int i = 0; i < GetCombCount(); i++)
                    {
                        // drawing each cell of the comb element
                        if (GetAction() != null && GetAction().GetVisibility() != Visibility.Hidden)
                            clipPath.GetOrCreateWriter().PaintRectangle(combPen, combBrush, combBounds);
                        if (comValue != null && comValue.Length > i)
                        {
                            // Each character is centred in its cell, and this setting stays on
                            // stringDrawOptions from here on.
                            stringDrawOptions.SetAlignment(TextAlignment.Center);
                            clipPath.GetOrCreateWriter().DrawString(comValue[i].ToString(), GetFont(), new ColorStyle(GetColor()), combBounds, stringDrawOptions);
                        }
                        combBounds.X += combWidth;
                    }

                    // drawing the control on the working surface
                    graphics.PushState();
                    graphics.MoveTo(clipBounds.X, clipBounds.Y);
                    graphics.SetLeading((float)(-GetRotationDegrees()));
                    RectangleF myBounds = RotateRectangle(clipBounds);
                    graphics.DrawForm(clipPath, myBounds.Location);
                    graphics.PopState();
                    return;
                }

                // drawing the control on the working surface
                if (GetAction() != null && GetAction().GetVisibility() != Visibility.Hidden)
                    GetAction().Render(graphics, valueDisplayBounds);

                if (GetText2() != null && GetText2() != string.Empty)
                {
                    // The stored value is overwritten with the plain text, so after Draw GetText2
                    // returns _textAreaText instead of the markup.
                    if (_isTextAreaControl)
                        SetText2(_textAreaText);

                    string displayText = GetText2();
                    // The value is replaced by a mask of the same length, for example "abc" with
                    // '*' becomes "***". Only the drawn text is masked, so GetText2 still returns
                    // the value after Draw.
                    if (GetMode() == ControlType.Password)
                    {
                        int passwordLength = GetText2().Length;
                        if (passwordLength > 0)
                        {
                            string finalStr = string.Empty;
                            if (_passwordCharAttribute != '\0')
                            {
                                for (int i = 0; i < passwordLength; i++)
                                {
                                    finalStr += _passwordCharAttribute.ToString();
                                }
                            }
                            else
                            {
                                for (int i = 0; i < passwordLength; i++)
                                {
                                    finalStr += StringResolver.Decode(-75662560);
                                }
                            }
                            displayText = finalStr;
                        }
                    }

                    // Unrotated text is drawn straight into the margin-adjusted box. The rotated
                    // path moves to the box corner and sets the negative angle before drawing into
                    // the rotated box.
                    if (GetRotation() == Rotation.NoRotation)
                    {
                        graphics.DrawString(displayText, GetFont(), new ColorStyle(GetColor()), ApplyTextMargins(valueDisplayBounds), stringDrawOptions);
                        return;
                    }

                    graphics.PushState();
                    valueDisplayBounds = ApplyTextMargins(valueDisplayBounds);
                    graphics.MoveTo(valueDisplayBounds.X, valueDisplayBounds.Y);
                    graphics.SetLeading((float)(-GetRotationDegrees()));
                    RectangleF rotatedBounds = RotateRectangle(valueDisplayBounds);
                    graphics.DrawString(displayText, GetFont(), new ColorStyle(GetColor()), rotatedBounds, stringDrawOptions);
                    graphics.PopState();
                }
            }
        }
    }

    /// <summary>
    /// Example: with X 10, width 100, left margin 4 and right margin 6, the result is X 14 and
    /// width 90. Top and bottom margins are applied the same way unless the box was raised to one
    /// font line.
    /// </summary>
    RectangleF ApplyTextMargins(RectangleF bounds)
    {
        if (_textMargins != null)
        {
            bounds.X = bounds.X + _textMargins.GetLeft();
            bounds.Width = bounds.Width - (_textMargins.GetLeft() + _textMargins.GetRight());
            if (!_isOutOfBounds)
            {
                bounds.Y = bounds.Y + _textMargins.GetTop();
                bounds.Height = bounds.Height - (_textMargins.GetTop() + _textMargins.GetBottom());
            }
        }
        return bounds;
    }
    #endregion
    #region modifications to the xml field values
    /// <summary>
    /// SaveToXml writes the common part first. Limits are written only when positive, so a zero
    /// limit leaves any existing attribute as it is. The value text itself is not written here;
    /// only the value container, its plain child and the max-length attribute are kept in place.
    /// </summary>
    internal void UpdateXmlNode()
    {
        SaveToXml();
        if (GetMinHeight() > 0)
            SetFloatAttribute(Node, StringResolver.Decode(-75950747), GetMinHeight());

        if (GetMinWidth() > 0)
            SetFloatAttribute(Node, StringResolver.Decode(-75950738), GetMinWidth());

        if (GetMaxHeight() > 0)
            SetFloatAttribute(Node, StringResolver.Decode(-75950736), GetMaxHeight());

        if (GetMaxWidth() > 0)
            SetFloatAttribute(Node, StringResolver.Decode(-75950765), GetMaxWidth());

        // The container and plain child are created whenever there is a value or a max length.
        // When the container already exists, a new plain child is added only when it has no
        // text-area child.
        if (GetText2() != null || GetMaxLength() > 0)
        {
            if (Node[StringResolver.Decode(-75634055)] != null)
            {
                if (Node[StringResolver.Decode(-75634055)][StringResolver.Decode(-75665529)] != null)
                {
                    if (GetMaxLength() > 0)
                    {
                        XmlNode myNode = Node[StringResolver.Decode(-75634055)][StringResolver.Decode(-75665529)];
                        if (myNode.Attributes[StringResolver.Decode(-75952461)] != null)
                            myNode.Attributes[StringResolver.Decode(-75952461)].InnerText = GetMaxLength().ToString();
                        else
                            SetAttribute(myNode, StringResolver.Decode(-75952461), GetMaxLength().ToString());
                    }
                }
                else if (Node[StringResolver.Decode(-75634055)][StringResolver.Decode(-75950910)] == null)
                {
                    XmlNode myNode = Node.OwnerDocument.CreateNode(XmlNodeType.Element, StringResolver.Decode(-75665529), string.Empty);
                    if (GetMaxLength() > 0)
                        SetAttribute(myNode, StringResolver.Decode(-75952461), GetMaxLength().ToString());
                    Node[StringResolver.Decode(-75634055)].AppendChild(myNode);
                }
            }
            else
            {
                XmlNode myNode = Node.OwnerDocument.CreateNode(XmlNodeType.Element, StringResolver.Decode(-75634055), string.Empty);
                XmlNode controlNode = myNode.OwnerDocument.CreateNode(XmlNodeType.Element, StringResolver.Decode(-75665529), string.Empty);
                if (GetMaxLength() > 0)
                    SetAttribute(controlNode, StringResolver.Decode(-75952461), GetMaxLength().ToString());

                myNode.AppendChild(controlNode);
                Node.AppendChild(myNode);
            }
        }

        // This lookup, and the cell and style lookups below it, expect Node to have the mode
        // element, because the chained indexers dereference it without a null check.
        if (GetPasswordChar() != (char)0 && GetMode() == ControlType.Password && Node[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951365)] != null)
        {
            XmlNode myNode = Node[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951365)];
            if (myNode.Attributes[StringResolver.Decode(-75952558)] != null)
                myNode.Attributes[StringResolver.Decode(-75952558)].Value = GetPasswordChar().ToString();
            else
                SetAttribute(myNode, StringResolver.Decode(-75952558), GetPasswordChar().ToString());
        }

        // For a cell field, a decoded attribute is set to a decoded value, and the count is then
        // written to the cells child, which is created when it is missing.
        if (GetCombCount() > 0 && GetMode() == ControlType.Comb && Node[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951384)] != null)
        {
            XmlNode myNode = Node[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951384)];
            if (myNode.Attributes[StringResolver.Decode(-75952543)] != null)
                myNode.Attributes[StringResolver.Decode(-75952543)].Value = StringResolver.Decode(-75634077);
            else
                SetAttribute(myNode, StringResolver.Decode(-75952543), StringResolver.Decode(-75634077));

            if (myNode[StringResolver.Decode(-75952088)] != null)
            {
                if (GetCombCount() <= 0)
                    Node[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951384)].RemoveChild(myNode[StringResolver.Decode(-75952088)]);
                else if (myNode[StringResolver.Decode(-75952088)].Attributes[StringResolver.Decode(-75952089)] != null)
                    myNode[StringResolver.Decode(-75952088)].Attributes[StringResolver.Decode(-75952089)].Value = GetCombCount().ToString();
                else
                    SetAttribute(myNode[StringResolver.Decode(-75952088)], StringResolver.Decode(-75952089), GetCombCount().ToString());
            }
            else
            {
                if (GetCombCount() > 0)
                {
                    XmlNode myNode2 = myNode.OwnerDocument.CreateNode(XmlNodeType.Element, StringResolver.Decode(-75952088), string.Empty);
                    SetAttribute(myNode2, StringResolver.Decode(-75952089), GetCombCount().ToString());
                    myNode.AppendChild(myNode2);
                }
            }
        }

        // Only Multiline mode writes the flag. Other modes leave an existing flag as it is.
        if (Node[StringResolver.Decode(-75950881)] != null && Node[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951384)] != null)
        {
            XmlNode myNode = Node[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951384)];
            if (GetMode() == ControlType.Multiline)
            {
                if (myNode.Attributes[StringResolver.Decode(-75952574)] != null)
                    myNode.Attributes[StringResolver.Decode(-75952574)].Value = StringResolver.Decode(-75684756);
                else
                    SetAttribute(myNode, StringResolver.Decode(-75952574), StringResolver.Decode(-75684756));
            }
        }

        // The style goes into the first place that already holds a style child: under the password
        // or plain element, then directly under Node. If neither has one, a new child is created
        // under that element. Every branch returns, so this is always the last step.
        if (GetAction() != null)
        {
            if (_isPasswordField)
            {
                if (Node[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951365)][StringResolver.Decode(-75591752)] != null)
                {
                    GetAction().WriteToXml(Node[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951365)][StringResolver.Decode(-75591752)]);
                    return;
                }
                if (Node[StringResolver.Decode(-75591752)] != null)
                {
                    GetAction().WriteToXml(Node[StringResolver.Decode(-75591752)]);
                    return;
                }
                XmlNode newNode = Node.OwnerDocument.CreateNode(XmlNodeType.Element, StringResolver.Decode(-75591752), string.Empty);
                GetAction().WriteToXml(newNode);
                Node[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951365)].AppendChild(newNode);
                return;
            }

            if (Node[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951384)][StringResolver.Decode(-75591752)] != null)
            {
                GetAction().WriteToXml(Node[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951384)][StringResolver.Decode(-75591752)]);
                return;
            }
            if (Node[StringResolver.Decode(-75591752)] != null)
            {
                GetAction().WriteToXml(Node[StringResolver.Decode(-75591752)]);
                return;
            }
            XmlNode styleNode = Node.OwnerDocument.CreateNode(XmlNodeType.Element, StringResolver.Decode(-75591752), string.Empty);
            GetAction().WriteToXml(styleNode);
            Node[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951384)].AppendChild(styleNode);
        }
    }

    internal void WriteXml(XmlWriter displayXml, ReportItem parent)
    {
        // A widget registered under FullName in the parent's scope gets the current value before
        // the XML is written.
        TextFieldWidget widget = parent.Scope.GetObjectMapping(FullName) as TextFieldWidget;
        if (widget != null && GetText2() != null)
            widget.Text(GetText2());

        // Nothing is written, and Node is not updated, when the field has no name. A null value
        // gives an empty element.
        if (!string.IsNullOrEmpty(GetText()))
        {
            displayXml.WriteStartElement(GetText());

            if (GetText2() != null)
                displayXml.WriteString(GetText2());
            UpdateXmlNode();

            displayXml.WriteEndElement();
        }
    }
    #endregion
    #endregion
}
