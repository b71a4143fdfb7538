/*
 * Reads and writes a PDF text field's dictionary (value, flags, alignment, highlight mode, help
 * text, length limit and the font-and-color style string) and turns that state into drawn
 * appearances. Flag setters go through Get/SetExportFlags. Value and style setters mark the
 * annotation dirty and flag the script session as initialized, which BuildAppearance requires
 * before it builds anything. OnLoaded builds a stored appearance form for each kid, or for the
 * field itself, while Initialize draws straight onto page canvases. Both paths end in
 * DrawAppearance, which sizes the font through FitSingleLineFont or FitMultilineFont. Kid
 * dictionaries and the childWidgets list are kept index-aligned.
 */
using System;
using System.Drawing;
using System.Globalization;
using System.Text;
using System.Text.RegularExpressions;

internal sealed class TextFieldWidget : PdfAnnotation {
    /// <summary>
    /// Holds one CopyableElement per entry of the kids array, in the same order. OnLoaded and
    /// Initialize look up GetChildWidgets()[i] by the kid index, so any change to one list must be
    /// mirrored in the other.
    /// </summary>
    private WidgetList childWidgets;
    /// <summary>
    /// Read through IsDirty4. DrawAppearance only resizes the font to fit when this flag or
    /// isFontResolved is set.
    /// </summary>
    private bool appearanceDirty;
    /// <summary>
    /// Caches the last color parsed by ResolveBackColor. It starts as black (0,0,0) and is returned
    /// unchanged when no style entry is found.
    /// </summary>
    private DeviceColor backgroundColor = new DeviceColor((byte)0, (byte)0, (byte)0);
    /// <summary>
    /// Set once HandleRefresh is hooked to property changes.
    /// </summary>
    private bool refreshHooked;
    /// <summary>
    /// Resolves each kid through the writer and wraps it with its index, so childWidgets starts
    /// aligned with the kids array. Without kids the list stays empty.
    /// </summary>
    internal TextFieldWidget(PropertyBag3 properties, DocumentWriter2 writer) : base(properties, writer) {
        ObjectArray2 kids = PathPoints();
        childWidgets = new WidgetList();
        if (kids != null) {
            for (int i = 0; i < kids.GetCount(); i++) {
                PropertyBag3 kid = writer.WriteObject(kids[i]) as PropertyBag3;
                CopyableElement widget = new CopyableElement(this, i, kid);
                childWidgets.Add(widget);
            }
        }
    }
    /// <summary>
    /// Delegates to the base dirty flag, which Visible(bool) sets.
    /// </summary>
    public bool Visible() {
        return IsDirty();
    }
    public void Visible(bool value) {
        SetDirty(value);
    }
    /// <summary>
    /// Reads InteriorColor, while the setter below writes through WriteBorderPath instead.
    /// </summary>
    public DeviceColor BorderColor2() {
        return InteriorColor();
    }
    public void BorderColor(DeviceColor color) {
        WriteBorderPath(color);
    }
    /// <summary>
    /// Parses the color from the style string on the resolved node. If the node lacks it, the
    /// string is looked up through the parent chain with node.Resolve. Either result is cached in
    /// backgroundColor, so a later call that finds nothing returns the previously parsed color
    /// rather than black.
    /// </summary>
    public DeviceColor ResolveBackColor() {
        PropertyBag3 node = ResolveNode(GetProperties(), Resolver());
        if (node != null && node.ContainsKey2(StringResolver.Decode(-75519733))) {
            TextValue appearance = Resolver().WriteObject(node.GetValue(StringResolver.Decode(-75519733))) as TextValue;
            backgroundColor = ParseColor(appearance.Value());
            return backgroundColor;
        }
        if (node != null) {
            TextValue inherited = node.Resolve(Resolver(), StringResolver.Decode(-75519733), StringResolver.Decode(-75609455)) as TextValue;
            if (inherited != null) {
                backgroundColor = ParseColor(inherited.Value());
            }
        }
        return backgroundColor;
    }
    /// <summary>
    /// Rebuilds the style string with the given color and keeps the existing font name and size
    /// parsed by ParseFontSize. That string is looked for first on the resolved node and then on
    /// the field's own properties. With no string in either place, family and base size come from
    /// Font2. The new string is always written to the resolved node, and the session is marked
    /// initialized so BuildAppearance will rebuild.
    /// </summary>
    public void SerializeColor(DeviceColor color) {
        PropertyBag3 node = ResolveNode(GetProperties(), Resolver());
        string fontName = null;
        float fontSize = 0f;
        if (node != null && node.ContainsKey2(StringResolver.Decode(-75519733))) {
            PropertyBag3 fonts = Resolver().WriteObject(Parent().GetSymbolTable().GetValue(StringResolver.Decode(-75596960))) as PropertyBag3;
            TextValue appearance = node.GetValue(StringResolver.Decode(-75519733)) as TextValue;
            fontName = ParseFontSize(appearance.Value(), out fontSize);
            ValueReference fontReference = fonts.GetValue(fontName) as ValueReference;
            if (fontReference != null) {
                fontReference.GetValue();
            }
        } else if (node != null && GetProperties().ContainsKey2(StringResolver.Decode(-75519733))) {
            PropertyBag3 fonts = Resolver().WriteObject(Parent().GetSymbolTable().GetValue(StringResolver.Decode(-75596960))) as PropertyBag3;
            TextValue appearance = GetProperties().GetValue(StringResolver.Decode(-75519733)) as TextValue;
            fontName = ParseFontSize(appearance.Value(), out fontSize);
            ValueReference fontReference = fonts.GetValue(fontName) as ValueReference;
            if (fontReference != null) {
                fontReference.GetValue();
            }
        }
        if (fontName != null) {
            TextStyle3 style = new TextStyle3();
            style.SetFamily(fontName);
            style.SetSize(fontSize);
            style.SetColor(color);
            node[StringResolver.Decode(-75519733)] = new TextValue(style.ToString());
        } else {
            TextStyle3 style = new TextStyle3();
            style.SetFamily(Font2().GetText());
            style.SetSize(Font2().GetBaseSize());
            style.SetColor(color);
            node[StringResolver.Decode(-75519733)] = new TextValue(style.ToString());
        }
        GetScriptSession().SetIsInitialized(true);
    }
    /**
    the text alignment property.

    @return text alignment, either 0 (left-justified), 1 (centered), or
    2 (right-justified).
    */
    public TextAlignment Alignment() {
        // Defaults to Left when the entry is neither on the node nor inherited through the parent
        // chain. The stored integer is cast as it stands to TextAlignment.
        PropertyBag3 node = ResolveNode(GetProperties(), Resolver());
        TextAlignment alignment = TextAlignment.Left;
        if (node != null && node.ContainsKey2(StringResolver.Decode(-75685724))) {
            NumericValue value = node.GetValue(StringResolver.Decode(-75685724)) as NumericValue;
            alignment = (TextAlignment)value.IntValue();
        } else if (node != null) {
            NumericValue inherited = node.Resolve(Resolver(), StringResolver.Decode(-75685724), StringResolver.Decode(-75609455)) as NumericValue;
            if (inherited != null) {
                alignment = (TextAlignment)inherited.IntValue();
            }
        }
        return alignment;
    }
    /**
    the text alignment property.

    @param alignment text alignment, either 0 (left-justified), 1 (centered), or
    2 (right-justified).
    */
    public void Alignment(TextAlignment alignment) {
        // Always writes on the resolved node, not on an ancestor the getter may have inherited
        // from, and marks the session initialized so appearances are rebuilt.
        ResolveNode(GetProperties(), Resolver()).SetEntry(StringResolver.Decode(-75685724), new NumericValue((int)alignment));
        GetScriptSession().SetIsInitialized(true);
    }
    /**
    the border highlighting mode.

    @return the border highlighting mode.
    */
    public HighlightMode HighlightMode() {
        // Reads only the resolved node, with no inheritance. A missing entry gives NoHighlighting,
        // and any name ToHighlightMode does not recognise gives Invert.
        PropertyBag3 node = ResolveNode(GetProperties(), Resolver());
        HighlightMode mode = global::HighlightMode.NoHighlighting;
        if (node.ContainsKey2(StringResolver.Decode(-75685031))) {
            PdfName name = Resolver().WriteObject(node.GetValue(StringResolver.Decode(-75685031))) as PdfName;
            mode = ToHighlightMode(name);
        }
        return mode;
    }
    /**
    the border highlighting mode.

    @param newHighlightMode the border highlighting mode.
    */
    public void HighlightMode(HighlightMode newHighlightMode) {
        // Stores the name from ToHighlightName, so Invert writes the default name, which reads
        // back as Invert.
        ResolveNode(GetProperties(), Resolver())[StringResolver.Decode(-75685031)] = new PdfName(ToHighlightName(newHighlightMode));
    }
    /**
    method that returns the text of the field.

    @return text of the field.
    */
    public string Text() {
        // A value stored as a stream reference is decoded through its filter chain and read whole
        // as ASCII. Otherwise the value is looked up with FindAttributeOrFallback, inheriting from
        // ancestors. A missing or non-text value yields an empty string, never null.
        string text = string.Empty;
        ValueReference reference = GetProperties().GetValue(StringResolver.Decode(-75685825)) as ValueReference;
        TextValue value;
        if (reference != null) {
            PdfStream2 stream = reference.GetValue() as PdfStream2;
            stream.ApplyFilterChain();
            byte[] bytes = new byte[stream.GetStream().Length];
            stream.GetStream().Position = 0L;
            stream.GetStream().Read(bytes, 0, (int)stream.GetStream().Length);
            value = new TextValue(Encoding.ASCII.GetString(bytes));
        } else {
            value = DocumentNode2.FindAttributeOrFallback(GetProperties(), Resolver(), StringResolver.Decode(-75685825), true) as TextValue;
        }
        if (value != null) {
            text = value.Value();
        } else {
            text = string.Empty;
        }
        return text;
    }
    /**
    method used to set the text of the field.

    @param newText text of the form field.
    */
    public void Text(string newText) {
        // Read-only fields skip the write and only clear the dirty flag, yet the bound settings
        // item below is still synced from the current text. Null is rejected only for writable
        // fields.
        if ((GetExportFlags() & ControlStyle.ReadOnly) == 0) {
            if (newText == null) {
                throw new ArgumentNullException(StringResolver.Decode(-75665529));
            }
            // While this base flag is set, DrawAppearance draws the text fresh rather than reusing
            // a stored normal appearance stream.
            isRefreshSuspended = true;
            // When an action dictionary points at a target that carries a text entry, that text is
            // stored as the value first. The SetEntry that follows then replaces it with newText.
            if (GetProperties().ContainsKey2(StringResolver.Decode(-75519770))) {
                PropertyBag3 actions = GetProperties().GetValue(StringResolver.Decode(-75519770)) as PropertyBag3;
                if (actions != null) {
                    ValueReference reference = actions.GetValue(StringResolver.Decode(-75685090)) as ValueReference;
                    if (reference != null) {
                        PropertyBag3 target = reference.GetValue() as PropertyBag3;
                        if (target != null) {
                            TextValue value = DocumentWriter2.UnwrapIndirect(target.GetValue(StringResolver.Decode(-75577480))) as TextValue;
                            if (value != null) {
                                string valueText = value.Value();
                                GetProperties().SetEntry(StringResolver.Decode(-75685825), new TextValue(valueText));
                            }
                        }
                    }
                }
            }
            GetProperties().SetEntry(StringResolver.Decode(-75685825), new TextValue(newText));
            PropertyBag3 node = ResolveNode(GetProperties(), Resolver());
            Resolver().WriteObject(node.GetValue(StringResolver.Decode(-75577383)));
            // Marks the annotation dirty and the session initialized; BuildAppearance checks the
            // latter before building anything.
            SetDirty2(true);
            GetScriptSession().SetIsInitialized(true);
            // When the form manager asks for a refresh, HandleRefresh is hooked to property
            // changes so that OnLoaded rebuilds appearances after later edits.
            FormDataManager manager = (object)Parent() as FormDataManager;
            if (manager != null && manager.requiresRefresh && !refreshHooked) {
                GetProperties().AddChangingHandler(new FrameHandler(HandleRefresh));
                refreshHooked = true;
            }
        } else {
            SetDirty2(false);
        }
        // Syncs a bound settings entry only when the form data has changed and settings are in
        // use. The lookup name is GetName() with one substring removed.
        FormDataManager formData = (object)Parent() as FormDataManager;
        if (formData != null && formData.IsChanged() && formData.GetUseSettings()) {
            string name = GetName().Replace(StringResolver.Decode(-75673235), string.Empty);
            ItemNode2 entry = formData.FindSettingsEntry(name);
            if (entry != null) {
                UpdateBoundItem(entry);
            }
        }
    }
    /// <summary>
    /// Uses the same inherited lookup as Text, but returns null, not an empty string, when the
    /// entry is absent.
    /// </summary>
    public string HelpText() {
        string text = null;
        TextValue value = DocumentNode2.FindAttributeOrFallback(GetProperties(), Resolver(), StringResolver.Decode(-75564225), true) as TextValue;
        if (value != null) {
            text = value.Value();
        }
        return text;
    }
    /// <summary>
    /// Throws on null. The text goes on the field's own properties and marks the field dirty.
    /// </summary>
    public void HelpText(string text) {
        if (text == null) {
            throw new ArgumentNullException(StringResolver.Decode(-75564640));
        }
        GetProperties().SetText(StringResolver.Decode(-75564225), text);
        SetDirty2(true);
    }
    /**
    method indicating whether text should be spell checked.

    @return true if text should be spell-checked, otherwise false.
    */
    public bool SpellCheckDisabled() {
        // Returns true when the DoNotSpellCheck flag is clear. The setter clears the flag for true
        // and sets it for false.
        return (GetExportFlags() & ControlStyle.DoNotSpellCheck) == 0;
    }
    /**
    method indicating whether text should be checked for spelling errors.

    @param spellCheckBool true if text must be spell-checked, otherwise false.
    */
    public void SpellCheckDisabled(bool spellCheckBool) {
        if (spellCheckBool) {
            SetExportFlags(GetExportFlags() & ~ControlStyle.DoNotSpellCheck);
            return;
        }
        SetExportFlags(GetExportFlags() | ControlStyle.DoNotSpellCheck);
    }
    /**
    method indicating whether the display character limit must be equal to the
    maximum number of characters in the field or not.

    @return true if character limit is equal to the maximum number of characters
    allowed, otherwise false.
    */
    public bool CombDisplay() {
        // True only when Comb is set and Multiline, Password and FileSelect are all clear. For
        // example, Comb together with Password reads as false even though the Comb bit is stored.
        if ((GetExportFlags() & ControlStyle.Comb) == 0) {
            return false;
        }
        if ((GetExportFlags() & ControlStyle.Multiline) != 0) {
            return false;
        }
        if ((GetExportFlags() & ControlStyle.Password) != 0) {
            return false;
        }
        return (GetExportFlags() & ControlStyle.FileSelect) == 0;
    }
    /**
    method indicating whether display character limit must be equal to the
    maximum number of characters in the field or not.

    @param charLimitBool true if character limit is equal to the maximum number
    of characters allowed, otherwise false.
    */
    public void CombDisplay(bool charLimitBool) {
        // Changes only the Comb bit, so CombDisplay can still return false after this is set to
        // true if a conflicting flag is on.
        if (charLimitBool) {
            SetExportFlags(GetExportFlags() | ControlStyle.Comb);
            return;
        }
        SetExportFlags(GetExportFlags() & ~ControlStyle.Comb);
    }
    /**
    method indicating whether field is a multiline text box.

    @return true if this field is a multiline text box, otherwise false.
    */
    public bool MultilineEnabled() {
        return (GetExportFlags() & ControlStyle.Multiline) != 0;
    }
    /**
    method indicating whether field is a multiline text box.

    @param multilineBool true if this field is a multiline text box, otherwise
    false.
    */
    public void MultilineEnabled(bool multilineBool) {
        if (multilineBool) {
            SetExportFlags(GetExportFlags() | ControlStyle.Multiline);
            return;
        }
        SetExportFlags(GetExportFlags() & ~ControlStyle.Multiline);
    }
    /**
    method indicating whether field is a password protected field.

    @return true if this field is password protected, otherwise false.
    */
    public bool PasswordMasked() {
        return (GetExportFlags() & ControlStyle.Password) != 0;
    }
    /**
    method indicating whether field is a password protected field.

    @param passwordBool true if this field is password protected, otherwise
    false.
    */
    public void PasswordMasked(bool passwordBool) {
        if (passwordBool) {
            SetExportFlags(GetExportFlags() | ControlStyle.Password);
            return;
        }
        SetExportFlags(GetExportFlags() & ~ControlStyle.Password);
    }
    /**
    method indicating whether horizontal scrolling is permitted.

    @return true if field has horizontal scrolling capability, otherwise false.
    */
    public bool ScrollingDisabled() {
        // Returns true when the DoNotScroll flag is clear.
        return (GetExportFlags() & ControlStyle.DoNotScroll) == 0;
    }
    /**
    method indicating whether horizontal scrolling is permitted.

    @param scrollBool true if field has horizontal scrolling capability,
    otherwise false.
    */
    public void ScrollingDisabled(bool scrollBool) {
        // Passing true clears DoNotScroll, and false sets it.
        if (scrollBool) {
            SetExportFlags(GetExportFlags() & ~ControlStyle.DoNotScroll);
            return;
        }
        SetExportFlags(GetExportFlags() | ControlStyle.DoNotScroll);
    }
    /// <summary>
    /// Uses an inherited lookup and returns 0 when the entry is absent. DrawAppearance draws comb
    /// cells only when this value is non-zero.
    /// </summary>
    public int MaxLength() {
        int length = 0;
        NumericValue value = DocumentNode2.FindAttributeOrFallback(GetProperties(), Resolver(), StringResolver.Decode(-75564617), true) as NumericValue;
        if (value != null) {
            length = value.IntValue();
        }
        return length;
    }
    public void MaxLength(int length) {
        // Stored on the field's own properties, even when the current value was inherited.
        GetProperties().SetInt(StringResolver.Decode(-75564617), length);
        SetDirty2(true);
    }
    /// <summary>
    /// True only when the form-level style string exists and parses to size 0, and some applicable
    /// string has no size. With kids, the field's own string must be missing or size 0, and at
    /// least one kid must lack a string or have size 0. Without kids, the field's own string must
    /// be missing or size 0. A missing form-level string or a non-zero form-level size gives false.
    /// </summary>
    public bool HasUnresolvedCalc() {
        float size;
        bool result = false;
        PdfDocument3 document = (object)Resolver().GetDocument() as PdfDocument3;
        if (document != null) {
            if (document.GetAcroForm().GetProperties().ContainsKey2(StringResolver.Decode(-75519733))) {
                TextValue formAppearance = document.GetAcroForm().GetProperties().GetEntries()[new PdfName(StringResolver.Decode(-75519733))] as TextValue;
                size = 0f;
                ParseFontSize(formAppearance.Value(), out size);
                if (size != 0f) {
                    return result;
                }
                if (GetProperties().ContainsKey2(StringResolver.Decode(-75619268))) {
                    bool autoSize = false;
                    ObjectArray2 kids = GetProperties().GetValue(StringResolver.Decode(-75619268)) as ObjectArray2;
                    PropertyBag3 kid = null;
                    if (GetProperties().ContainsKey2(StringResolver.Decode(-75519733))) {
                        TextValue appearance = GetProperties().GetEntries()[new PdfName(StringResolver.Decode(-75519733))] as TextValue;
                        size = 0f;
                        ParseFontSize(appearance.Value(), out size);
                        if (size == 0f) {
                            autoSize = true;
                        }
                    }
                    if (!autoSize && GetProperties().ContainsKey2(StringResolver.Decode(-75519733))) {
                        return result;
                    }
                    foreach (PdfObject2 item in kids.GetChildren()) {
                        kid = ((ValueReference)item).GetValue() as PropertyBag3;
                        if (!kid.ContainsKey2(StringResolver.Decode(-75519733))) {
                            result = true;
                        } else {
                            TextValue kidAppearance = kid.GetEntries()[new PdfName(StringResolver.Decode(-75519733))] as TextValue;
                            size = 0f;
                            ParseFontSize(kidAppearance.Value(), out size);
                            if (size == 0f) {
                                result = true;
                            }
                        }
                    }
                } else {
                    if (!GetProperties().ContainsKey2(StringResolver.Decode(-75519733))) {
                        result = true;
                    } else {
                        TextValue appearance = GetProperties().GetEntries()[new PdfName(StringResolver.Decode(-75519733))] as TextValue;
                        size = 0f;
                        ParseFontSize(appearance.Value(), out size);
                        if (size == 0f) {
                            result = true;
                        }
                    }
                }
            }
        }
        return result;
    }
    /// <summary>
    /// DrawAppearance reads this flag; SetDirty3 changes only this field.
    /// </summary>
    public bool IsDirty4() {
        return appearanceDirty;
    }
    public void SetDirty3(bool value) {
        appearanceDirty = value;
    }
    /// <summary>
    /// Returns the live list, so callers that add to it shift its alignment with the kids array.
    /// </summary>
    public WidgetList GetChildWidgets() {
        return childWidgets;
    }
    internal void SetChildWidgets(WidgetList widgets) {
        childWidgets = widgets;
    }
    /// <summary>
    /// Pushes the current text into the bound item according to its type. Text fields take it
    /// verbatim. Value cells parse it as an invariant-culture float, so "3.5" gives 3.5, while
    /// "3,5" fails and gives NaN. Date fields parse it as an invariant-culture date or get null.
    /// Other item types are left alone.
    /// </summary>
    private void UpdateBoundItem(ItemNode2 item) {
        TextField2 textField = (object)item as TextField2;
        if (textField != null) {
            textField.SetText2(Text());
            return;
        }
        ReportValueCell valueCell = (object)item as ReportValueCell;
        if (valueCell != null) {
            double number;
            if (double.TryParse(Text(), NumberStyles.Float, CultureInfo.InvariantCulture, out number)) {
                valueCell.SetNumericValue(number);
                return;
            }
            valueCell.SetNumericValue(double.NaN);
            return;
        }
        XmlDateField dateField = (object)item as XmlDateField;
        if (dateField != null) {
            DateTime date;
            if (DateTime.TryParse(Text(), CultureInfo.InvariantCulture, DateTimeStyles.None, out date)) {
                dateField.SetDateNullable(new DateTime?(date));
                return;
            }
            dateField.SetDateNullable(default(DateTime?));
        }
    }
    /// <summary>
    /// Rebuilds all stored appearances on a property change.
    /// </summary>
    internal void HandleRefresh(object sender, ContextEventArgs2 args) {
        OnLoaded();
    }
    /// <summary>
    /// Invert and any unlisted value map to the default name.
    /// </summary>
    private string ToHighlightName(HighlightMode mode) {
        switch (mode) {
        default:
            return StringResolver.Decode(-75685020);
        case global::HighlightMode.NoHighlighting:
            return StringResolver.Decode(-75685673);
        case global::HighlightMode.Outline:
            return StringResolver.Decode(-75685646);
        case global::HighlightMode.Push:
            return StringResolver.Decode(-75685735);
        }
    }
    /// <summary>
    /// Compares names exactly and case-sensitively. Anything else, including the default name,
    /// yields Invert.
    /// </summary>
    private HighlightMode ToHighlightMode(PdfName name) {
        string value = name.GetName();
        if (value == StringResolver.Decode(-75685735)) {
            return global::HighlightMode.Push;
        }
        if (value == StringResolver.Decode(-75685673)) {
            return global::HighlightMode.NoHighlighting;
        }
        if (value == StringResolver.Decode(-75685646)) {
            return global::HighlightMode.Outline;
        }
        return global::HighlightMode.Invert;
    }
    /// <summary>
    /// With kids, builds one appearance per kid, using the widget at the same index. Otherwise
    /// builds one appearance for the resolved field node.
    /// </summary>
    internal override void OnLoaded() {
        base.OnLoaded();
        ObjectArray2 kids = PathPoints();
        if (kids != null) {
            for (int i = 0; i < kids.GetCount(); i++) {
                PropertyBag3 kid = Resolver().WriteObject(kids[i]) as PropertyBag3;
                BuildAppearance(kid, GetChildWidgets()[i]);
            }
            return;
        }
        PropertyBag3 node = ResolveNode(GetProperties(), Resolver());
        BuildAppearance(node, null);
    }
    /// <summary>
    /// The child shares the page document's writer, is owned by the page, is named from BuildPath
    /// and gets its own copy of this field's context attributes.
    /// </summary>
    internal PropertyNode CreateChild(PropertyBag3 properties, PdfPage4 page) {
        DocumentWriter2 writer = page.GetDocument().GetRenderContext().GetWriter();
        TextFieldWidget child = new TextFieldWidget(properties, writer);
        child.SetOwner(page);
        child.SetName2(BuildPath());
        child.Context().SetAttributes(Context().GetAttributes().CreateCopy(writer) as PropertyBag3);
        return child;
    }
    /// <summary>
    /// MemberwiseClone makes a shallow copy, so the properties and context attributes are replaced
    /// by copies. A new widget list is also built whose wrappers point at the copy but keep the
    /// original kid sources. The copy cache on the original is cleared before CreateCopy runs.
    /// </summary>
    internal PdfAnnotation Duplicate() {
        TextFieldWidget copy = MemberwiseClone() as TextFieldWidget;
        GetProperties().copyCache = null;
        copy.SetProperties(GetProperties().CreateCopy(Resolver()) as PropertyBag3);
        copy.Context().SetAttributes(Context().GetAttributes().CreateCopy(Resolver()) as PropertyBag3);
        copy.SetChildWidgets(new WidgetList());
        copy.refreshHooked = false;
        for (int i = 0; i < GetChildWidgets().Count(); i++) {
            CopyableElement widget = new CopyableElement(copy, i, GetChildWidgets()[i].GetSource());
            copy.GetChildWidgets().Add(widget);
        }
        return copy;
    }
    /// <summary>
    /// Appends the new widget and its reference together, creating the kids array when it is
    /// missing, so the widget index equals the new kid's position.
    /// </summary>
    internal override ElementProxy CreateAttribute(PropertyBag3 properties) {
        base.CreateAttribute(properties);
        CopyableElement widget = new CopyableElement(this, childWidgets.Count(), properties);
        childWidgets.Add(widget);
        if (PathPoints() == null) {
            GetProperties()[StringResolver.Decode(-75619268)] = new ObjectArray2();
        }
        PathPoints().Add(new ValueReference((PdfObject2)properties));
        return widget;
    }
    /// <summary>
    /// Does nothing until the script session is initialized. A null node or a pending refresh only
    /// sets the refresh flag and leaves the stored appearance untouched. Otherwise the normal
    /// appearance is drawn into a fresh form sized to the widget bounds, or to the field bounds
    /// when there is no widget.
    /// </summary>
    private void BuildAppearance(PropertyBag3 node, ElementProxy widget) {
        bool shouldRefresh = GetScriptSession().GetShouldRefresh();
        if (!GetScriptSession().GetIsInitialized()) {
            return;
        }
        if (node == null || shouldRefresh) {
            GetScriptSession().SetShouldRefresh(true);
            return;
        }
        Resolver().WriteObject(node.GetValue(StringResolver.Decode(-75574937)));
        PropertyBag3 appearances = new PropertyBag3();
        RectangleF bounds = widget != null ? widget.GetBounds() : Bounds();
        PdfPage3 form = null;
        // A rotation of exactly 90, 180 or 270 keeps or swaps the form size and sets a matching
        // matrix. Any other value, or no rotation entry, falls through to the identity matrix
        // below. For a 100×20 box at 90, the form is 20×100 with the matrix [0 1 -1 0 100 0].
        if (node.ContainsKey2(StringResolver.Decode(-75577383))) {
            PropertyBag3 characteristics = node.GetValue(StringResolver.Decode(-75577383)) as PropertyBag3;
            if (characteristics != null && characteristics.ContainsKey2(StringResolver.Decode(-75685821))) {
                NumericValue rotation = characteristics.GetValue(StringResolver.Decode(-75685821)) as NumericValue;
                if (rotation != null) {
                    if (rotation.FloatValue() == 90f) {
                        form = new PdfPage3(new SizeF(bounds.Size.Height, bounds.Size.Width), false);
                        float[] matrix = new float[6];
                        matrix[1] = 1f;
                        matrix[2] = -1f;
                        matrix[4] = bounds.Size.Width;
                        ((PropertyBag3)form.FormStream)[StringResolver.Decode(-75501347)] = new ObjectArray2(matrix);
                    } else if (rotation.FloatValue() == 180f) {
                        form = new PdfPage3(bounds.Size, false);
                        float[] matrix = new float[6];
                        matrix[0] = -1f;
                        matrix[3] = -1f;
                        matrix[4] = bounds.Size.Width;
                        matrix[5] = bounds.Size.Height;
                        ((PropertyBag3)form.FormStream)[StringResolver.Decode(-75501347)] = new ObjectArray2(matrix);
                    } else if (rotation.FloatValue() == 270f) {
                        form = new PdfPage3(new SizeF(bounds.Size.Height, bounds.Size.Width), false);
                        float[] matrix = new float[6];
                        matrix[1] = -1f;
                        matrix[2] = 1f;
                        matrix[5] = bounds.Size.Height;
                        ((PropertyBag3)form.FormStream)[StringResolver.Decode(-75501347)] = new ObjectArray2(matrix);
                    }
                }
            }
        }
        if (form == null) {
            form = new PdfPage3(bounds.Size, false);
            ((PropertyBag3)form.FormStream)[StringResolver.Decode(-75501347)] = new ObjectArray2(new float[]{1f, 0f, 0f, 1f, 0f, 0f});
        }
        // Drawing happens inside a marked-content section, after the page rotation is applied. The
        // finished form becomes the only entry of a new appearance dictionary, which replaces the
        // node's previous one.
        form.GetOrCreateWriter().GetOutput().BeginMarkedContent(StringResolver.Decode(-75525652));
        form.GetOrCreateWriter().ApplyPageRotation();
        DrawAppearance(form.GetOrCreateWriter(), widget);
        form.GetOrCreateWriter().GetOutput().EndMarkedContent();
        appearances.SetEntry(StringResolver.Decode(-75685673), new ValueReference((ISource)form));
        node.SetEntry(StringResolver.Decode(-75574937), appearances);
    }
    /// <summary>
    /// Draws directly onto page canvases. Without kids the field draws once on its owner's current
    /// record. Otherwise each kid is drawn on a canvas chosen below, and kids with no usable canvas
    /// are skipped.
    /// </summary>
    internal override void Initialize() {
        base.Initialize();
        ObjectArray2 kids = PathPoints();
        if (kids == null) {
            DrawAppearance(GetOwner().GetCurrentRecord(), null);
            return;
        }
        for (int index = 0; index < kids.GetCount(); index++) {
            ElementProxy widget = GetChildWidgets()[index];
            // A widget already tied to a page element draws there and skips the rest of the loop
            // body.
            if (widget.ResolveCachedEntry() != null) {
                if (widget.ResolveCachedEntry() is PageElement) {
                    DrawAppearance(widget.ResolveCachedEntry().GetCurrentRecord(), widget);
                    continue;
                }
            }
            PropertyBag3 kid = DocumentWriter2.UnwrapIndirect(kids[index]) as PropertyBag3;
            // Kids with no page entry, or whose page reference carries a key, are resolved through
            // the parent's page map. Annotations on the mapped page whose parent's name equals
            // this field's name are removed, and then the widget is drawn on that page. If the
            // page map is empty or the page does not resolve, nothing is drawn for that kid.
            if (kid == null || !kid.ContainsKey2(StringResolver.Decode(-75685735)) || (kid.GetValue(StringResolver.Decode(-75685735)) as ValueReference).GetKey() != null) {
                if (Parent().PageMap.Count > 0 && kid != null) {
                    PropertyBag3 pageNode = DocumentWriter2.UnwrapIndirect(kid.GetValue(StringResolver.Decode(-75685735))) as PropertyBag3;
                    if (pageNode != null) {
                        DocumentCanvas mappedPage = Parent().PageMap[pageNode];
                        ObjectArray2 annotations = mappedPage.GetDocumentNode().GetValue(StringResolver.Decode(-75575491)) as ObjectArray2;
                        if (annotations != null) {
                            for (int i = annotations.GetCount() - 1; i >= 0; i--) {
                                if (annotations[i] is ValueReference) {
                                    PropertyBag3 annotation = DocumentWriter2.UnwrapIndirect(annotations[i]) as PropertyBag3;
                                    if (annotation != null && annotation.ContainsKey2(StringResolver.Decode(-75609455))) {
                                        annotation = DocumentWriter2.UnwrapIndirect(annotation.GetValue(StringResolver.Decode(-75609455))) as PropertyBag3;
                                        if (annotation != null && annotation.ContainsKey2(StringResolver.Decode(-75685771))) {
                                            TextValue fieldName = annotation.GetValue(StringResolver.Decode(-75685771)) as TextValue;
                                            if (fieldName != null && fieldName.Value() == GetName()) {
                                                annotations.RemoveAt(i);
                                            }
                                        }
                                    }
                                }
                            }
                        }
                        DrawAppearance(mappedPage.GetCurrentRecord(), widget);
                    }
                }
                continue;
            }
            // Uses the widget's cached page while that page is rendering. Otherwise the render
            // context's widget-page setting chooses between the widget's cached entry and the
            // owner.
            DocumentCanvas canvas = null;
            PdfPage4 page = null;
            bool useWidgetPage = false;
            if (widget != null) {
                if (widget.ResolveCachedEntry() != null) {
                    page = widget.ResolveCachedEntry() as PdfPage4;
                }
            }
            if (page != null && page.IsRendering2()) {
                canvas = page;
            } else {
                if (GetOwner() != null) {
                    page = GetOwner() as PdfPage4;
                    if (page != null && page.GetDocument() != null && page.GetDocument().GetRenderContext() != null) {
                        useWidgetPage = page.GetDocument().GetRenderContext().GetUseWidgetPages();
                    }
                }
                if (useWidgetPage && widget != null && widget.ResolveCachedEntry() != null) {
                    canvas = widget.ResolveCachedEntry();
                } else {
                    canvas = GetOwner();
                }
            }
            if (canvas == null) {
                continue;
            }
            DrawAppearance(canvas.GetCurrentRecord(), widget);
        }
    }
    /// <summary>
    /// Takes a snapshot of the field's bounds, colors, border and font, then adjusts it for saving,
    /// masking, direction and wrapping. After sizing the font, it draws comb cells, a stored
    /// appearance stream or the text in its rectangle.
    /// </summary>
    private void DrawAppearance(PageCanvas canvas, ElementProxy widget) {
        PdfAnnotation.FromAnnotation state;
        CreateSnapshot(out state, widget);
        // When saving, a zero border width is raised to 1 if there is an outline shape and the
        // resolved node has no entry under one key.
        if (GetAllowsSave()) {
            if (state.BorderWidth == 0 && state.OutlineShape != null && !ResolveNode(GetProperties(), Resolver()).ContainsKey2(StringResolver.Decode(-75575025))) {
                state.BorderWidth = 1;
                state.OutlineShape.SetWidth(1f);
            }
        }
        // Without a document context, the box takes the whole page size of the canvas.
        if (canvas.GetDocumentContext() == null) {
            state.Bounds.Size = canvas.GetPageSize();
        }
        // When not saving, the box is placed at the origin of the canvas.
        if (!GetAllowsSave()) {
            state.Bounds.Location = new PointF(0f, 0f);
        }
        string text = Text();
        // Password fields draw one mask string per character of the real text, so a 4-character
        // value gives four copies.
        if (PasswordMasked()) {
            text = string.Empty;
            for (int i = 0; i < Text().Length; i++) {
                text += StringResolver.Decode(-75662560);
            }
        }
        // Classifies the characters with GetStringTypeExW; any type code of 2 or 6 turns on
        // right-to-left layout.
        ushort[] charTypes = new ushort[text.Length];
        KernelNativeMethods.GetStringTypeExW(2048u, CharClasses.CT_TYPE2, text, text.Length, charTypes);
        state.Format.SetRightToLeft(ContainsRightToLeft(charTypes));
        state.Format.SetLineLimit(false);
        // Single-line text is centered vertically, and it does not wrap while a refresh is
        // pending.
        if (!MultilineEnabled()) {
            state.Format.SetVerticalAlignment(VerticalAlignment.Middle);
            if (GetScriptSession().GetShouldRefresh()) {
                state.Format.SetWrapMode(WrapMode2.None);
            }
        }
        // When saving, single-line text wraps by character. Lines are limited when the font's
        // height is smaller than the box height.
        if (!MultilineEnabled() && GetAllowsSave()) {
            state.Format.SetWrapMode(WrapMode2.Character);
            if (Font2().MeasureHeight() < state.Bounds.Height) {
                state.Format.SetLineLimit(true);
            }
        }
        // Lets an unsaved, unrotated single-line box without comb layout grow to fit a PdfFont2
        // text shorter than 255 characters. For example, a text 130 wide and 10 high in a 100×20
        // box makes the box width 130.
        if (state.Font is PdfFont2 && GetScriptSession().GetIsInitialized() && !GetAllowsSave() && state.Rotation == 0 && text.Length < 255 && !GetAllowsSave()) {
            SizeF textSize = state.Font.MeasureText(text);
            if (textSize.Width > state.Bounds.Width && textSize.Height < state.Bounds.Height && !CombDisplay() && !MultilineEnabled()) {
                state.Bounds.Width = textSize.Width;
            }
        }
        // Depth comes from the owner's rotation, the locked flag from GetAllowsSave and the
        // visible flag from CombDisplay.
        RenderState2 renderState = new RenderState2(state.Bounds, state.BackgroundColor, state.ForegroundColor, state.OutlineShape, state.BorderStyle, state.BorderWidth, state.ShadowColor, state.Rotation);
        if (GetOwner() != null) {
            renderState.SetDepth(GetOwner().GetRotation());
        }
        renderState.SetLocked(GetAllowsSave());
        renderState.SetVisible(CombDisplay());
        // For one specific font text, the snapshot font is replaced with a fresh
        // StandardFontMetrics of the same family, size and font before sizing.
        if (state.Font.GetText().Equals(StringResolver.Decode(-75588570))) {
            StandardFontMetrics standardFont = state.Font as StandardFontMetrics;
            if (standardFont != null) {
                state.Font = new StandardFontMetrics(standardFont.GetFamily(), state.Font.GetBaseSize(), state.Font.GetFont());
            }
        }
        // A standard font whose text differs from its family name is registered in the owner's
        // font resources.
        if (state.Font is StandardFontMetrics) {
            StandardFontMetrics standardFont = state.Font as StandardFontMetrics;
            if (!state.Font.GetText().Equals(standardFont.GetFamily().ToString())) {
                GetOwner().GetFontResources().AddFont(standardFont.GetText());
            }
        }
        // Text with extended characters, drawn with a standard Font2, sets the canvas substitution
        // flag from NeedsSubstitution.
        if (TextValue.HasExtendedChars(text) && Font2() is StandardFontMetrics) {
            canvas.NeedsFontSubstitution = NeedsSubstitution();
        }
        // Single-line sizing runs only for non-empty text, only when saving or once the font is
        // resolved, and only when IsDirty4 or isFontResolved is set.
        if (text != string.Empty && (GetAllowsSave() || isFontResolved) && (IsDirty4() || isFontResolved) && !MultilineEnabled()) {
            FitSingleLineFont(ref state, renderState, text);
        } else if ((IsDirty4() || isFontResolved) && MultilineEnabled()) {
            if (!GetScriptSession().GetShouldRefresh() && !GetAllowsSave()) {
                PropertyBag3 fonts = null;
                float fontSize = 0f;
                string fontName = string.Empty;
                TextValue appearance = GetProperties().GetValue(StringResolver.Decode(-75519733)) as TextValue;
                if (appearance != null) {
                    fontName = ParseFontSize(appearance.Value(), out fontSize);
                }
                PropertyBag3 resources = canvas.GetOutput().GetResources();
                resources = DocumentWriter2.UnwrapIndirect(resources.GetValue(StringResolver.Decode(-75517609))) as PropertyBag3;
                if (resources != null && resources.ContainsKey2(StringResolver.Decode(-75596960))) {
                    fonts = DocumentWriter2.UnwrapIndirect(resources.GetValue(StringResolver.Decode(-75596960))) as PropertyBag3;
                    if (!fonts.ContainsKey2(fontName)) {
                        fonts[new PdfName(fontName)] = new ValueReference((ISource)Font2());
                        resources.SetValue(StringResolver.Decode(-75596960), new ValueReference((PdfObject2)fonts));
                    }
                } else if (resources != null) {
                    fonts = new PropertyBag3();
                    fonts[new PdfName(fontName)] = new ValueReference((ISource)Font2());
                    resources.SetValue(StringResolver.Decode(-75596960), new ValueReference((PdfObject2)fonts));
                }
                if (state.BorderWidth == 0 && state.OutlineShape != null && !ResolveNode(GetProperties(), Resolver()).ContainsKey2(StringResolver.Decode(-75575025))) {
                    state.BorderWidth = 1;
                    state.OutlineShape.SetWidth(1f);
                }
            }
            // Empty multiline text keeps its current font size.
            if (text != string.Empty) {
                FitMultilineFont(ref state, text);
            }
            BorderPainter.MultilineLayout = true;
        }
        // Nothing is drawn unless the properties hold one of these two entries, the second being
        // the kids array.
        if (GetProperties().ContainsKey2(StringResolver.Decode(-75575781)) || GetProperties().ContainsKey2(StringResolver.Decode(-75619268))) {
            // Comb layout needs a non-zero MaxLength; otherwise drawing continues as ordinary
            // text.
            if (CombDisplay() && MaxLength() != 0) {
                BorderPainter.DrawCharacterCells(canvas, renderState, text, state.Font, state.Format, MultilineEnabled(), ScrollingDisabled(), MaxLength());
                return;
            }
            // Kids without a field-level style string, or a field carrying a particular set of
            // entries, reuse the stored normal appearance stream. It is drawn as a form at the
            // widget location, or at the field bounds when there is no widget. While
            // isRefreshSuspended is set, the text is drawn fresh instead. If no stored stream
            // exists, nothing is drawn.
            if (GetProperties().ContainsKey2(StringResolver.Decode(-75619268)) && !GetProperties().ContainsKey2(StringResolver.Decode(-75519733)) || GetProperties().ContainsKey2(StringResolver.Decode(-75574937)) && GetProperties().ContainsKey2(StringResolver.Decode(-75519770)) && !GetProperties().ContainsKey2(StringResolver.Decode(-75685724)) && !GetProperties().ContainsKey2(StringResolver.Decode(-75575025)) && GetProperties().ContainsKey2(StringResolver.Decode(-75609455))) {
                PropertyBag3 node = ResolveNode(GetProperties(), Resolver());
                if (node.ContainsKey2(StringResolver.Decode(-75574937)) && !isRefreshSuspended) {
                    PropertyBag3 appearances = node.GetValue(StringResolver.Decode(-75574937)) as PropertyBag3;
                    if (appearances != null) {
                        PdfObject2 normal = appearances.GetValue(StringResolver.Decode(-75685673));
                        if (normal != null) {
                            PropertyBag3 normalAppearance = DocumentWriter2.UnwrapIndirect(normal) as PropertyBag3;
                            if (normalAppearance != null) {
                                PdfStream2 stream = normalAppearance as PdfStream2;
                                if (stream != null) {
                                    PdfPage3 form = new PdfPage3(stream);
                                    if (widget != null) {
                                        canvas.DrawForm(form, widget.GetLocation());
                                        return;
                                    }
                                    canvas.DrawForm(form, Bounds().Location);
                                    return;
                                }
                            }
                        }
                    }
                } else {
                    BorderPainter.DrawTextInRect(canvas, renderState, text, state.Font, state.Format, MultilineEnabled(), ScrollingDisabled());
                    return;
                }
            } else {
                // When the canvas needs substitution and the text contains a specific substring,
                // the font switches to a system font named after Font2 at its base size. Text that
                // NeedsCjkFont matches, drawn with a standard font, switches to the HeiseiMinchoW3
                // descriptor.
                if (canvas.NeedsFontSubstitution && text.Contains(StringResolver.Decode(-75518600))) {
                    state.Font = new PdfFont2(new System.Drawing.Font(Font2().GetText(), Font2().GetBaseSize()), true);
                }
                if (state.Font is StandardFontMetrics && canvas.NeedsFontSubstitution && NeedsCjkFont(text)) {
                    state.Font = new FontDescriptor3(FontFamilyKind.HeiseiMinchoW3, state.Font.GetBaseSize());
                }
                BorderPainter.DrawTextInRect(canvas, renderState, text, state.Font, state.Format, MultilineEnabled(), ScrollingDisabled());
            }
        }
    }
    /// <summary>
    /// Grows the font from size 0 in steps of 1, up to 70% of the box height, until the text
    /// overflows the box width or the available height. It then steps back by 0.001 until the
    /// measured string is narrower than availableWidth and shorter than availableHeight. Text that
    /// fits even at the largest step keeps that size, and if nothing fits above 0.248 the size
    /// becomes 0.248.
    /// </summary>
    private void FitSingleLineFont(ref PdfAnnotation.FromAnnotation state, RenderState2 renderState, string text) {
        float availableWidth;
        // Beveled or inset borders reserve 8 depth units of width and other borders reserve 4. A
        // 100-wide box with depth 2 leaves 84 or 92.
        if (renderState.GetFont() == BorderStyle2.Beveled || renderState.GetFont() == BorderStyle2.Inset) {
            availableWidth = state.Bounds.Width - 8 * renderState.GetDepth();
        } else {
            availableWidth = state.Bounds.Width - 4 * renderState.GetDepth();
        }
        // For a 20-high box with border 1, availableHeight is 18 and the size cap is 14.
        float availableHeight = state.Bounds.Height - 2 * state.BorderWidth;
        float minimumSize = 0.248f;
        // Trailing spaces are measured when the text ends with one particular string.
        if (text.EndsWith(StringResolver.Decode(-75665965))) {
            state.Format.SetMeasureTrailingSpaces(true);
        }
        float maximumSize = state.Bounds.Height * 7f / 10f;
        for (float size = 0f; size <= maximumSize; size++) {
            if (state.Font is StandardFontMetrics) {
                state.Font.SetBaseSize(size);
            } else {
                state.Font.SetBaseSize(size);
            }
            SizeF measured = state.Font.MeasureTextWithFormat(text, state.Format);
            // The upward search tests against the full box width, while the step back tests the
            // narrower availableWidth, so the chosen size also clears the border padding.
            if (measured.Width > state.Bounds.Width || measured.Height > availableHeight) {
                float candidate = size;
                do {
                    candidate -= 0.001f;
                    state.Font.SetBaseSize(candidate);
                    float width = state.Font.MeasureString(text, state.Format);
                    if (candidate < minimumSize) {
                        state.Font.SetBaseSize(minimumSize);
                        return;
                    }
                    measured = state.Font.MeasureTextWithFormat(text, state.Format);
                    if (width < availableWidth && measured.Height < availableHeight) {
                        state.Font.SetBaseSize(candidate);
                        return;
                    }
                } while (candidate > minimumSize);
                return;
            }
        }
    }
    /// <summary>
    /// Treats the box as a number of whole lines times its width and compares that capacity with
    /// the single-run width of the text. With 60 of usable height, a 12-high line and a width of
    /// 100, capacity is 5×100 = 500. A 620-wide text then shrinks the size by 0.2 until the
    /// capacity exceeds the width.
    /// </summary>
    private void FitMultilineFont(ref PdfAnnotation.FromAnnotation state, string text) {
        PdfAnnotation.FromAnnotation working = state;
        bool resized = false;
        float size = working.Font.GetContainer().FontSize;
        ParagraphLayout layout = new ParagraphLayout();
        // The usable area loses 2 border widths horizontally and 6 vertically before measuring.
        working.Bounds.Width = working.Bounds.Width - 2 * working.BorderWidth;
        working.Bounds.Height = working.Bounds.Height - 6 * working.BorderWidth;
        if (text.EndsWith(StringResolver.Decode(-75665965))) {
            working.Format.SetMeasureTrailingSpaces(true);
        }
        SizeF measured = working.Font.MeasureTextWithFormat(text, working.Format);
        float lines = (int)(working.Bounds.Height / measured.Height);
        float capacity = lines * working.Bounds.Width;
        while (capacity <= measured.Width) {
            resized = true;
            size -= 0.2f;
            working.Font.GetContainer().FontSize = size;
            measured = working.Font.MeasureTextWithFormat(text, working.Format);
            lines = (int)(working.Bounds.Height / measured.Height);
            capacity = lines * working.Bounds.Width;
        }
        // Once the font is resolved and no shrinking happened, the size grows by 0.2 while the
        // text still fits, ending one step past the fit.
        if (isFontResolved && !resized) {
            while (capacity >= measured.Width) {
                resized = true;
                size += 0.2f;
                working.Font.GetContainer().FontSize = size;
                measured = working.Font.MeasureTextWithFormat(text, working.Format);
                lines = (int)(working.Bounds.Height / measured.Height);
                capacity = lines * working.Bounds.Width;
            }
        }
        // The size is written back only after a resize: 0.2 below the final step, or 0.4 below
        // when a real paragraph layout still needs more lines than fit. If the size never changed,
        // the font is left as it was.
        if (resized) {
            TextLayout3 result = layout.LayoutTextInSize(text, working.Font, working.Format, working.Bounds.Size);
            if (lines != result.GetItemCount() && result.GetItemCount() > lines) {
                state.Font.GetContainer().FontSize = size - 0.4f;
                return;
            }
            state.Font.GetContainer().FontSize = size - 0.2f;
        }
    }
    /// <summary>
    /// Stops at the first code equal to 2 or 6; an empty array gives false.
    /// </summary>
    private bool ContainsRightToLeft(ushort[] charTypes) {
        bool found = false;
        for (int i = 0, count = charTypes.Length; i < count; i++) {
            if (charTypes[i] == 2 || charTypes[i] == 6) {
                found = true;
                break;
            }
        }
        return found;
    }
    /// <summary>
    /// Starts at 70% of the field height, or 12 when the height is 0. For single-line fields it
    /// scales down so the text fits the width: height 20 gives 14, and a text 140 wide at 14 in a
    /// 100-wide box gives 10. Multiline fields always get 12.5.
    /// </summary>
    internal override float MeasureFontSize(Standard14Font font) {
        float size = 12f;
        if (Bounds().Height > 0f) {
            size = Bounds().Height * 7f / 10f;
        }
        StandardFontMetrics metrics = new StandardFontMetrics(font, size);
        if (!MultilineEnabled()) {
            SizeF measured = metrics.MeasureText(Text());
            if (measured.Width > Bounds().Width) {
                size = size * Bounds().Width / measured.Width;
            }
        } else {
            size = 12.5f;
        }
        return size;
    }
    /// <summary>
    /// Returns false only when the font's own dictionary has an entry, read as encoding, whose name
    /// equals one fixed value. A font with no dictionary link always needs substitution.
    /// </summary>
    private bool NeedsSubstitution() {
        PropertyBag3 fontNode = (object)Font2().GetLink() as PropertyBag3;
        if (fontNode != null && fontNode.ContainsKey2(StringResolver.Decode(-75528045))) {
            PdfName encoding = fontNode.GetValue(StringResolver.Decode(-75528045)) as PdfName;
            if (encoding != null && encoding.GetName() == StringResolver.Decode(-75517404)) {
                return false;
            }
        }
        return true;
    }
    /// <summary>
    /// Matches a fixed pattern anywhere in the text.
    /// </summary>
    private static bool NeedsCjkFont(string text) {
        return Regex.IsMatch(text, StringResolver.Decode(-75602226));
    }
}
