/*
 * Models a choice form field whose options are LocaleSelection entries built over widget
 * dictionaries. The selection is read by scanning option dictionaries for the field value and a
 * state entry. It is written by updating the selection, activating the option and storing its
 * resolved value under two property keys. Option display values come from an array in the field
 * properties at construction. Appearances are drawn per option when widget points exist, or once
 * for the field otherwise. Clones rebuild their option list so that each option refers to the new
 * field.
 */
using System;

internal sealed class ChoiceField: ChoiceControlBase {
    internal ChoiceField(PropertyBag3 annotation, DocumentWriter2 page) :
    base(annotation, page, new ElementCollection4()) {
        // Display values are copied into the options only when the base constructor left a
        // non-empty option collection; otherwise InitOptions has nothing to fill.
        if (GetOptions() != null && GetOptions().GetCount() > 0) {
            InitOptions();
        }
    }

    /// <summary>
    /// Gets the list of options associated with this choice.
    /// </summary>
    public ElementCollection4 GetOptions() {
        // Returns null when Items holds anything other than an ElementCollection4.
        return base.Items as ElementCollection4;
    }
    internal void SetOptions(ElementCollection4 options) {
        this.Items = options;
    }
    /// <summary>
    /// Get the selected option, identified by its index, with a value of -1 if nothing is selected.
    /// </summary>
    public int GetSelectedIndex() {
        return FindSelectedIndex();
    }
    /// <summary>
    /// Set the selected option, identified by its index.
    /// </summary>
    public void SetSelectedIndex(int index) {
        ApplySelectedIndex(index);
    }
    /// <summary>
    /// Get the "value" of the selected option, or null if nothing is selected.
    /// </summary>
    public string GetSelectedValue() {
        int index = GetSelectedIndex();
        // An index of -1 from FindSelectedIndex means no option matched, so there is no value to
        // resolve.
        if (index <= -1) {
            return null;
        }
        return GetOptions()[index].ResolveLocale();
    }
    /// <summary>
    /// Set the selected option, identified by its "value".
    /// </summary>
    public void SetSelectedValue(string value) {
        ApplySelectedValue(value);
    }
    /// <summary>
    /// Get the option that is selected, or null if none is selected.
    /// </summary>
    public LocaleSelection GetSelectedItem() {
        int index = GetSelectedIndex();
        LocaleSelection option = null;
        if (index > -1) {
            option = GetOptions()[index];
        }
        return option;
    }
    /// <summary>
    /// Get the value of the option at the field's current position.
    /// </summary>
    public string GetDefaultValue() {
        // Rotation() is used as the option index, so it must fall within the option collection.
        return GetOptions()[Rotation()].ResolveLocale();
    }
    /// <summary>
    /// Set the value of the option at the field's current position.
    /// </summary>
    public void SetDefaultValue(string value) {
        int i = Rotation();
        GetOptions()[i].StoreLocale(value);
    }
    internal string FindOptionValue(string value) {
        string result = value;
        // Each option is tested against its resolved value first and then its display value. The
        // first hit returns that option's resolved value, so passing an option's display text
        // yields its resolved value. With no hit the input comes back unchanged.
        foreach (LocaleSelection item in GetOptions()) {
            if (item.ResolveLocale() == value) {
                result = item.ResolveLocale();
                break;
            }
            if (item.GetLocale() == value) {
                result = item.ResolveLocale();
                break;
            }
        }
        return result;
    }
    internal override ColorStyleElement CreateItem(int index, PropertyBag3 source) {
        return new LocaleSelection(this, index, source);
    }

    private int FindSelectedIndex() {
        int index = -1;
        LocaleSelection option;
        PropertyBag3 source;
        PdfName pdfName;
        TextValue pdfText;
        PdfName state;
        ElementCollection4 options = GetOptions();
        // Only options whose source holds the state entry are examined. The value found for an
        // option may be a name or a text object, and a value or state spelled "null" in any letter
        // case counts as absent.
        for (int i = 0, count = options.GetCount(); i < count; i++) {
            option = options[i];
            source = option.GetSource();
            PdfObject2 pdfValue = DocumentNode2.FindAttributeValue(source, Resolver(), StringResolver.Decode(-75685825));
            pdfName = pdfValue as PdfName;
            pdfText = null;
            if (pdfName == null) {
                pdfText = pdfValue as TextValue;
            }
            if (source.ContainsKey2(StringResolver.Decode(-75564402))) {
                if (pdfName != null || pdfText != null) {
                    state = Resolver().WriteObject(source.GetValue(StringResolver.Decode(-75564402))) as PdfName;
                    if (state.GetName().ToLower() != "null") {
                        if (pdfName != null && pdfName.GetName().ToLower() != "null") {
                            if (state.GetName() == pdfName.GetName() || option.GetLocale() == pdfName.GetName()) {
                                index = i;
                            }
                            // The scan ends at the first option that has a state entry and a real
                            // value matching that option. When no option matches, -1 is returned.
                            if (index == i) {
                                break;
                            }
                        }
                        if (pdfText != null && pdfText.GetText().ToLower() != "null") {
                            if (state.GetName() == pdfText.GetText() || option.GetLocale() == pdfText.GetText()) {
                                index = i;
                            }
                            if (index == i) {
                                break;
                            }
                        }
                    }
                }
            }
        }
        return index;
    }
    private void ApplySelectedIndex(int index) {
        // Selecting the index that is already selected does nothing, and no properties are
        // rewritten.
        if (GetSelectedIndex() != index) {
            LocaleSelection option = GetOptions()[index];
            // The new option is passed with its group value before it is marked active. Its
            // resolved value is then written under both property keys, so the stored field value
            // matches the choice.
            this.UpdateSelection(option, ChoiceControlBase.GetGroupValue(option.GetSource(), Resolver()), true);
            option.SetActive(true);
            GetProperties().SetKeyText(StringResolver.Decode(-75685825), option.ResolveLocale());
            GetProperties().SetKeyText(StringResolver.Decode(-75564225), option.ResolveLocale());
        }
    }
    private void ApplySelectedValue(string value) {
        if (value == null) {
            throw new ArgumentNullException("value");
        }
        // Mapping through FindOptionValue lets a caller pass either an option's display text or
        // its resolved value. Text that matches no option is stored as given.
        string optionValue = FindOptionValue(value);
        // No specific option is passed here, only the value.
        this.UpdateSelection(null, optionValue, true);
        GetProperties().SetKeyText(StringResolver.Decode(-75685825), optionValue);
        GetProperties().SetKeyText(StringResolver.Decode(-75564225), optionValue);
    }

    internal override void Initialize() {
        base.Initialize();
        ObjectArray2 points = PathPoints();
        // With widget points, each point is drawn with the option at the same index, On when that
        // option is active. The option collection must have at least as many entries as there are
        // points. Options without a cached entry are skipped.
        if (points != null) {
            for (int i = 0; i < points.GetCount(); i++) {
                LocaleSelection option = GetOptions()[i];
                ButtonState state = option.IsActive() ? ButtonState.On : ButtonState.Off;

                if (option.ResolveCachedEntry() != null) {
                    this.DrawState(option.ResolveCachedEntry().GetCurrentRecord(), state, option);
                }
            }
            return;
        }
        // Without points, a single appearance is drawn on the canvas, On only when the selected
        // index equals Rotation().
        ButtonState selected = (GetSelectedIndex() == Rotation() ? ButtonState.On : ButtonState.Off);
        this.DrawState(Canvas.GetCurrentRecord(), selected, null);
    }

    internal override void OnLoaded() {
        base.OnLoaded();
        ObjectArray2 points = PathPoints();

        if (points != null) {
            for (int i = 0; i < points.GetCount(); i++) {
                // Each point is resolved to its dictionary and paired with the option at the same
                // index for EnsureImages. A point that does not resolve to a PropertyBag3 is
                // passed as null.
                PropertyBag3 f = Resolver().WriteObject(points[i]) as PropertyBag3;
                LocaleSelection ch = GetOptions()[i];
                this.EnsureImages(f, ch);
            }
            return;
        }
        PropertyBag3 f2 = this.ResolveNode(GetProperties(), Resolver());
        base.EnsureImages(f2, null);
    }
    internal PropertyNode CreateChild(PropertyBag3 source, PdfPage4 page) {
        // The child is built against the writer of the page's document root, and the context
        // dictionary is copied with that same writer. This ties the child to the page's document
        // rather than to this field's resolver.
        DocumentWriter2 writer = page.GetDocument().GetRoot().GetWriter();
        ChoiceField field = new ChoiceField(source, writer);
        field.SetOwner(page);
        field.SetName2(this.BuildPath());
        field.Context().SetDictionary(Context().GetDictionary().CreateCopy(writer) as PropertyBag3);
        return field;
    }
    internal PdfAnnotation CloneField() {
        // MemberwiseClone shares every reference with the original, so the properties, context
        // dictionary and option list are replaced next with copies.
        ChoiceField a = MemberwiseClone() as ChoiceField;
        a.SetProperties(GetProperties().CreateCopy(Resolver()) as PropertyBag3);
        a.Context().SetDictionary(Context().GetDictionary().CreateCopy(Resolver()) as PropertyBag3);

        // Options are rebuilt from each original option's source, at the same indexes, so that the
        // clone is their owner.
        a.SetOptions(new ElementCollection4());
        for (int i = 0; i < GetOptions().GetCount(); i++) {
            LocaleSelection option = new LocaleSelection(a, i, GetOptions()[i].GetSource());
            a.GetOptions().AddElement(option);
        }

        return a;
    }
    internal override ElementProxy CreateAttribute(PropertyBag3 widget) {
        base.CreateAttribute(widget);
        LocaleSelection result = null;

        // The new option's index is the current count, so it goes at the end. When there is no
        // option collection, nothing is added and null is returned.
        if (GetOptions() != null) {
            result = new LocaleSelection(this, GetOptions().GetCount(), widget);
            GetOptions().AddElement(result);
        }

        // Creates an empty array under the property key when PathPoints() returns null, then
        // appends a reference to the widget dictionary.
        if (PathPoints() == null) {
            GetProperties()[StringResolver.Decode(-75619268)] = new ObjectArray2();
        }
        PathPoints().Add(new ValueReference(widget));

        return result;
    }

    private void InitOptions() {
        if (GetProperties().ContainsKey2(StringResolver.Decode(-75578241))) {
            PdfObject2 value = GetProperties().GetValue(StringResolver.Decode(-75578241));
            // The array may be stored directly or behind a ValueReference. Anything that is not an
            // array leaves all options untouched.
            ObjectArray2 array = (value is ValueReference ? ((ValueReference)value).GetValue() : value) as ObjectArray2;
            if (array == null) {
                return;
            }
            // Only as many entries as both the array and the option collection allow are read,
            // e.g. 5 entries and 3 options fill options 0 to 2.
            int count = array.GetCount() <= GetOptions().GetCount() ? array.GetCount() : GetOptions().GetCount();
            for (int i = 0; i < count; i++) {
                PdfObject2 item = array[i];
                // Entries that are not text, either directly or through a reference, are skipped
                // and leave that option's display value as it was.
                TextValue text = (item is ValueReference ? ((ValueReference)item).GetValue() : item) as TextValue;
                if (text != null) {
                    GetOptions()[i].SetLocale(text.GetText());
                }
            }
        }
    }
}
