/*
 * Wraps one interactive form field dictionary and gives it a typed value model and a way to be
 * flattened. The constructor calls Initialize, which reads the field's type and flags, sets Kind,
 * and picks the value getter, setter, commit and content-factory delegates for that kind. The
 * Value and DefaultValue setters go through those delegates, mark the field modified by
 * registering it with formNode, and mirror the new value into the XML data document when the form
 * has a root. Prepare runs later, when the document is written. If HasOverride is set, it calls
 * Flatten, which detaches the widget from its parent and page and draws each appearance stream
 * into the page content as a named resource. Resolved values are cached in fields on first read:
 * kids, tag, name, bounds and defaultFont.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;
using System.Xml;

/// <summary>
/// Callers must not use an instance after Dispose, because every member that reads the dictionary
/// or resolves through writer needs the two references it clears.
/// </summary>
internal sealed class FormFieldControl : IFormField2, IFormControl, IDisposable, PdfObject, IRenderable2
{
    private NamedObjectTable fieldDictionary;
    private PdfWriter writer;
    /// <summary>
    /// Set only by Initialize. Kind decides which delegates are used and whether kids are handled
    /// as radio widgets.
    /// </summary>
    private FieldKind kind;
    /// <summary>
    /// These four delegates are bound in Initialize, so Value and DefaultValue never branch on Kind
    /// themselves.
    /// </summary>
    private ValueSetterDelegate valueSetter;
    private ValueGetterDelegate valueGetter;
    private ValueSetterDelegate defaultValueSetter;
    private ValueGetterDelegate defaultValueGetter;
    private CommitDelegate commit;
    /// <summary>
    /// Flag bits taken from the dictionary, or from defaultFlags when the dictionary has none.
    /// Initialize and CreateTextAppearance test single bits of it.
    /// </summary>
    private int fieldFlags;
    /// <summary>
    /// Becomes true on the first MarkModified call and never resets. Prepare and CreateLayouts use
    /// it to decide whether stored data or appearances must be rebuilt.
    /// </summary>
    private bool modified;
    /// <summary>
    /// The last value given to Value, which wins over the dictionary on later reads. SetChoiceValue
    /// may replace it with the PdfArray it builds.
    /// </summary>
    private object currentValue;
    private object defaultValue;
    /// <summary>
    /// Cached on the first GetKids call. For radio groups its entries are replaced in place, first
    /// with SettingsBinding wrappers and, in Prepare, with WrappedSource.
    /// </summary>
    private PdfArray kids;
    /// <summary>
    /// When true, Prepare flattens the field instead of keeping it interactive.
    /// </summary>
    private bool hasOverride;
    private FormFieldNode formNode;
    private ContentFactoryDelegate contentFactory;
    private TextString tag;
    private TextString name;
    private bool prepared;
    private ObjectUri fieldType;
    private FixedValue defaultFlags;
    private TextString defaultAppearance;
    private Font2 font;
    private Font2 defaultFont;
    private PdfConformance2 conformance;
    private ColorMode2 colorMode;
    /// <summary>
    /// RectangleF.Empty marks "not computed yet" for GetBounds.
    /// </summary>
    private RectangleF bounds = RectangleF.Empty;
    /// <summary>
    /// NotSet means no explicit alignment was given, so GetAlignment reads it from the dictionary
    /// or its ancestors.
    /// </summary>
    private AlignmentMode2 alignment = AlignmentMode2.NotSet;
    private bool enabled = true;

    /// <summary>
    /// Validates the required references before use. Initialize runs before formNode is assigned
    /// because it needs only the dictionary, writer, fieldType and defaultFlags, all of which are
    /// set just above it.
    /// </summary>
    public FormFieldControl(FormFieldNode formNode, PdfWriter writer, NamedObjectTable fieldDictionary, ObjectUri fieldType, FixedValue flags, TextString defaultAppearance)
    {
        if (formNode == null)
            throw new Exception(StringResolver.Decode(-75901179));
        if (writer == null)
            throw new Exception(StringResolver.Decode(-75901179));
        if (fieldDictionary == null)
            throw new Exception(StringResolver.Decode(-75901179));
        if (flags == null)
            throw new Exception(StringResolver.Decode(-75901179));

        defaultFlags = flags;
        this.fieldType = fieldType;
        this.defaultAppearance = defaultAppearance;
        this.writer = writer;
        this.fieldDictionary = fieldDictionary;
        Initialize();
        this.formNode = formNode;
    }

    public PdfConformance2 Owner
    {
        get { return conformance; }
        set { conformance = value; }
    }

    public ColorMode2 Resources
    {
        get { return colorMode; }
        set { colorMode = value; }
    }

    public bool IsEnabled
    {
        get { return enabled; }
        set { enabled = value; }
    }

    /// <summary>
    /// Resolves and caches the child array. For radio groups, each child is wrapped once in a
    /// SettingsBinding that takes over the child's object id, so later writes point to the wrapper.
    /// Callers that index the result expect the array entry to exist. Later calls return the cached
    /// array, including any replacements Prepare made.
    /// </summary>
    public PdfArray GetKids()
    {
        if (kids == null)
        {
            kids = writer.WriteObject(fieldDictionary.GetItem(StringResolver.Decode(-75619268))) as PdfArray;
            if (Kind != FieldKind.RadioGroup)
                return kids;

            for (int index = 0; index < kids.Count; index++)
            {
                PdfObject kid = kids[index];
                SettingsBinding binding = new SettingsBinding(writer, kid);
                writer.CopyObjectId(kid, binding);
                kids[index] = binding;
            }
        }
        return kids;
    }

    public bool HasOverride
    {
        get { return hasOverride; }
        set { hasOverride = value; }
    }

    /// <summary>
    /// The getter caches the resolved TextString. If the entry is missing, it returns null without
    /// caching, so a later read tries the dictionary again.
    /// </summary>
    public string Tag
    {
        get
        {
            if (tag == null)
            {
                tag = writer.WriteObject(fieldDictionary.GetItem(StringResolver.Decode(-75576898))) as TextString;
                if (tag == null)
                    return null;
            }
            return tag.GetText();
        }
        // A null value removes the entry and clears the cache. Otherwise the cached or newly created
        // TextString is updated in place, so the dictionary and the cache share one object.
        set
        {
            if (value == null && fieldDictionary.GetItem(StringResolver.Decode(-75576898)) != null)
            {
                fieldDictionary.RemoveNamed(StringResolver.Decode(-75576898));
                tag = null;
                return;
            }

            if (tag == null)
            {
                tag = writer.WriteObject(fieldDictionary.GetItem(StringResolver.Decode(-75576898))) as TextString;
                if (tag == null)
                {
                    tag = new TextString(value);
                    fieldDictionary.SetNamed(StringResolver.Decode(-75576898), tag);
                }
            }
            tag.SetText(value);
        }
    }

    public ColorPalette2 PaintStyle
    {
        get { return null; }
        set { }
    }

    /// <summary>
    /// Reads the field's own entry first and then walks up the parent chain through
    /// GetInheritedValue. Only a TextString result is cached.
    /// </summary>
    public string Name
    {
        get
        {
            if (name == null)
            {
                PdfObject item = fieldDictionary.GetItem(StringResolver.Decode(-75685771));
                if (item == null)
                    item = GetInheritedValue(StringResolver.Decode(-75685771));
                name = writer.WriteObject(item) as TextString;
                if (name == null)
                    return null;
            }
            return name.GetText();
        }
        // Null names are rejected. When no name entry exists, a new TextString is created and
        // stored, and the method returns early, since the object was built with the value already.
        set
        {
            if (value == null)
                throw new Exception(StringResolver.Decode(-75901179));

            if (name == null)
            {
                name = writer.WriteObject(fieldDictionary.GetItem(StringResolver.Decode(-75685771))) as TextString;
                if (name == null)
                {
                    name = new TextString(value);
                    fieldDictionary.SetNamed(StringResolver.Decode(-75685771), name);
                    return;
                }
            }
            name.SetText(value);
        }
    }

    /// <summary>
    /// Converts the dictionary rectangle from bottom-up to top-down coordinates once and caches it.
    /// For example, page height 792 with Y 100 and height 20 gives Y = 792 - (100 + 20) = 672.
    /// </summary>
    public RectangleF GetBounds()
    {
        if (bounds == RectangleF.Empty)
        {
            bounds = GetRectangle(fieldDictionary);
            SizeF pageSize = Page.GetSize();
            bounds.Y = pageSize.Height - (bounds.Y + bounds.Height);
        }
        return bounds;
    }

    public void SetBounds(RectangleF value)
    {
    }

    public bool IsPrepared
    {
        get { return prepared; }
    }

    private bool IsModified()
    {
        return modified;
    }

    public bool IsRequired
    {
        get { return false; }
        set { }
    }

    public bool IsExportable
    {
        get { return false; }
        set { }
    }

    public ContextHolder2 Options
    {
        get { return null; }
        set { }
    }

    /// <summary>
    /// Resolves the page entry each time, with no caching. The result is null when the entry is
    /// missing or is not a PdfPage2.
    /// </summary>
    public PdfPage2 Page
    {
        get { return writer.WriteObject(fieldDictionary.GetItem(StringResolver.Decode(-75685735))) as PdfPage2; }
    }

    public Font2 Font
    {
        get { return font; }
        set { font = value; }
    }

    /// <summary>
    /// Computed once. It starts from the document's default font. When the default appearance text
    /// is not empty, it is replaced by the font named there and given the parsed size, so this
    /// depends on Page being resolvable.
    /// </summary>
    public Font2 DefaultFont
    {
        get
        {
            if (defaultFont == null)
            {
                defaultFont = Page.GetDocument().GetDefaultFont();
                if (GetDefaultAppearance() != null && GetDefaultAppearance().GetText() != string.Empty)
                {
                    DefaultAppearance appearance = ParseDefaultAppearance(GetDefaultAppearance().GetText());
                    defaultFont = GetFont(appearance.FontName);
                    defaultFont.Size = appearance.FontSize;
                }
            }
            return defaultFont;
        }
    }

    /// <summary>
    /// Precedence is an explicit SetAlignment value, then the field's own entry, then the nearest
    /// ancestor's entry, then Left. The stored integer is cast straight to AlignmentMode2.
    /// </summary>
    public AlignmentMode2 GetAlignment()
    {
        if (alignment != AlignmentMode2.NotSet)
            return alignment;

        FixedValue quadding = writer.WriteObject(fieldDictionary.GetItem(StringResolver.Decode(-75685724))) as FixedValue;
        if (quadding == null)
            quadding = GetInheritedValue(StringResolver.Decode(-75685724)) as FixedValue;
        if (quadding != null)
            return (AlignmentMode2)(int)quadding.Value();
        return AlignmentMode2.Left;
    }

    public void SetAlignment(AlignmentMode2 value)
    {
        alignment = value;
    }

    /// <summary>
    /// A dictionary entry overrides the type passed to the constructor and also overwrites the
    /// cached fieldType.
    /// </summary>
    internal ObjectUri GetFieldType()
    {
        PdfObject item = fieldDictionary.GetItem(StringResolver.Decode(-75618882));
        if (item != null)
            fieldType = writer.WriteObject(item) as ObjectUri;
        return fieldType;
    }

    /// <summary>
    /// Returns the dictionary's flags object when present, otherwise the constructor's
    /// defaultFlags, which is never null because the constructor checks it.
    /// </summary>
    internal FixedValue GetFlags()
    {
        PdfObject item = fieldDictionary.GetItem(StringResolver.Decode(-75576905));
        if (item != null)
            return writer.WriteObject(item) as FixedValue;
        return defaultFlags;
    }

    /// <summary>
    /// Prefers the dictionary entry and otherwise returns the constructor's value, which may be
    /// null.
    /// </summary>
    internal TextString GetDefaultAppearance()
    {
        PdfObject item = fieldDictionary.GetItem(StringResolver.Decode(-75519733));
        if (item != null)
            return writer.WriteObject(item) as TextString;
        return defaultAppearance;
    }

    internal NamedObjectTable GetDictionary()
    {
        return fieldDictionary;
    }

    public void WriteTo(CompressingWriter output)
    {
        WriteDictionary(output);
    }

    /// <summary>
    /// Called once per document write. prepared is set first, so even the flatten path reports
    /// itself as prepared.
    /// </summary>
    public void Prepare(Document2 document)
    {
        prepared = true;
        if (HasOverride)
        {
            Flatten();
            return;
        }

        if (IsModified())
        {
            // Switches the name string to Unicode encoding when XML data is attached, so the name
            // is written in the same form the data document matching relies on.
            if (formNode.GetRoot() != null && writer.WriteObject(fieldDictionary.GetItem(StringResolver.Decode(-75685771))) is TextString)
                (writer.WriteObject(fieldDictionary.GetItem(StringResolver.Decode(-75685771))) as TextString).SetEncoding(TextString.TextEncoding.Unicode);

            if (Kind == FieldKind.RadioGroup)
            {
                // Each entry is expected to still be a SettingsBinding at this point. It is added
                // to the document as its own object and then replaced in the cached kids array by
                // a WrappedSource that points to it.
                for (int index = 0, count = GetKids().Count; index < count; index++)
                {
                    SettingsBinding binding = GetKids()[index] as SettingsBinding;
                    document.AddObject(binding);
                    GetKids()[index] = new WrappedSource(binding);
                }
            }
        }
    }

    public void SetAlignment(HorizontalAlign2 value)
    {
        SetAlignment(ToAlignmentMode(value));
    }

    public FieldKind Kind
    {
        get { return kind; }
    }

    /// <summary>
    /// Reads return the cached value when one exists; otherwise the stored entry goes through
    /// ConvertValue. Writes compare by reference, since both sides are object, so an equal string
    /// held in a different instance still counts as a change and is written again.
    /// </summary>
    public object Value
    {
        get
        {
            if (currentValue != null)
                return currentValue;
            return ConvertValue(valueGetter());
        }
        set
        {
            if (value == null)
                throw new Exception(StringResolver.Decode(-75901179));

            if (currentValue != value)
            {
                // MarkModified runs before the setter delegate so the field is registered with
                // formNode even if the delegate then throws on an unsupported type.
                MarkModified();
                currentValue = value;
                valueSetter(value);
                if (formNode.GetRoot() != null)
                {
                    // Splits Name into a node-name group and an index group. An empty index
                    // selects the first matching node, and an index such as "2" selects nodes[2].
                    // XmlNodeList's indexer yields null past the end, in which case a new node is
                    // added and given the value text.
                    Regex pattern = new Regex(StringResolver.Decode(-75892653));
                    Match match = pattern.Match(Name);
                    string nodeName = match.Groups[StringResolver.Decode(-75892619)].Value;
                    string indexText = match.Groups[StringResolver.Decode(-75892730)].Value;
                    if (nodeName == string.Empty)
                        nodeName = Name;
                    XmlNodeList nodes = formNode.GetRoot().GetDataDocument().FindNodes(nodeName);
                    int index = indexText == string.Empty ? 0 : int.Parse(indexText, CultureInfo.InvariantCulture);
                    XmlNode node = nodes[index];
                    if (node == null)
                        node = formNode.GetRoot().GetDataDocument().AddNode(nodeName);
                    node.InnerText = value.ToString();
                }
            }
        }
    }

    /// <summary>
    /// Works like Value, but through the default-value delegates and the defaultValue cache.
    /// </summary>
    public object DefaultValue
    {
        get
        {
            if (defaultValue != null)
                return defaultValue;
            return ConvertValue(defaultValueGetter());
        }
        set
        {
            if (value == null)
                throw new Exception(StringResolver.Decode(-75901179));

            if (defaultValue != value)
            {
                MarkModified();
                defaultValue = value;
                defaultValueSetter(value);
                // Mirrors the default into the same XML node lookup that the Value setter uses.
                if (formNode.GetRoot() != null)
                {
                    Regex pattern = new Regex(StringResolver.Decode(-75892653));
                    Match match = pattern.Match(Name);
                    string nodeName = match.Groups[StringResolver.Decode(-75892619)].Value;
                    string indexText = match.Groups[StringResolver.Decode(-75892730)].Value;
                    if (nodeName == string.Empty)
                        nodeName = Name;
                    XmlNodeList nodes = formNode.GetRoot().GetDataDocument().FindNodes(nodeName);
                    int index = indexText == string.Empty ? 0 : int.Parse(indexText, CultureInfo.InvariantCulture);
                    XmlNode node = nodes[index];
                    if (node == null)
                        node = formNode.GetRoot().GetDataDocument().AddNode(nodeName);
                    node.InnerText = value.ToString();
                }
            }
        }
    }

    /// <summary>
    /// Always reads false. Setting it only registers the field as modified.
    /// </summary>
    public bool IsReadOnly
    {
        get { return false; }
        set { MarkModified(); }
    }

    public void Dispose()
    {
        writer = null;
        fieldDictionary = null;
    }

    /// <summary>
    /// Walks the chain of parent references upward, resolving each parent as a NamedObjectTable. It
    /// returns the first non-null value found for key, or null once a parent is missing or is not a
    /// dictionary. The field's own dictionary is not checked here.
    /// </summary>
    private PdfObject GetInheritedValue(string key)
    {
        PdfObject result = null;
        NamedObjectTable current = fieldDictionary;
        while (current != null && result == null)
        {
            PdfObject parent = current.GetItem(StringResolver.Decode(-75609455));
            current = writer.WriteObject(parent) as NamedObjectTable;
            if (current != null)
            {
                PdfObject item = current.GetItem(key);
                result = writer.WriteObject(item);
            }
        }
        return result;
    }

    /// <summary>
    /// Sets the field type in three steps: the dictionary entry, then the constructor argument,
    /// then, only for fields with no kids, an inherited entry. The flags come from the dictionary
    /// or from defaultFlags. By default the getters read the stored value entries, and each type
    /// branch then binds its own setters, commit action and appearance factory.
    /// </summary>
    private void Initialize()
    {
        PdfObject item = fieldDictionary.GetItem(StringResolver.Decode(-75618882));
        string type = null;
        if (item != null)
            type = (writer.WriteObject(item) as ObjectUri).GetPath();
        else if (fieldType != null)
            type = fieldType.GetPath();

        if (type == null && fieldDictionary.GetItem(StringResolver.Decode(-75619268)) == null)
        {
            item = GetInheritedValue(StringResolver.Decode(-75618882));
            if (item != null)
                type = (writer.WriteObject(item) as ObjectUri).GetPath();
        }

        PdfObject flags = fieldDictionary.GetItem(StringResolver.Decode(-75576905));
        if (flags != null)
            fieldFlags = (int)(writer.WriteObject(flags) as FixedValue).Value();
        else
            fieldFlags = (int)defaultFlags.Value();

        valueGetter = new ValueGetterDelegate(GetStoredValue);
        defaultValueGetter = new ValueGetterDelegate(GetStoredDefaultValue);

        if (type == StringResolver.Decode(-75525652))
        {
            kind = FieldKind.TextField;
            valueSetter = new ValueSetterDelegate(SetTextValue);
            defaultValueSetter = new ValueSetterDelegate(SetTextDefaultValue);
            commit = new CommitDelegate(CommitDefaultValue);
            contentFactory = new ContentFactoryDelegate(CreateTextAppearance);
        }
        else if (type == StringResolver.Decode(-75578323))
        {
            // With the 131072 bit set, a choice field is a combo box drawn like a text field.
            // Without it, the field is a list box drawn by CreateListAppearance.
            if ((fieldFlags & 131072) != 0)
            {
                kind = FieldKind.ComboBox;
                contentFactory = new ContentFactoryDelegate(CreateTextAppearance);
            }
            else
            {
                kind = FieldKind.ListBox;
                contentFactory = new ContentFactoryDelegate(CreateListAppearance);
            }
            valueSetter = new ValueSetterDelegate(SetChoiceValue);
            defaultValueSetter = new ValueSetterDelegate(SetChoiceDefaultValue);
            commit = new CommitDelegate(CommitNothing);
        }
        else if (type == StringResolver.Decode(-75577211))
        {
            // Button subtypes are chosen in a fixed order. The 65536 bit makes it a push button
            // with no value. Otherwise the 32768 bit, or a name entry together with kids, makes it
            // a radio group. Anything left is a check box.
            if ((fieldFlags & 65536) != 0)
            {
                kind = FieldKind.Button;
                valueSetter = new ValueSetterDelegate(SetNoValue);
                defaultValueSetter = new ValueSetterDelegate(SetNoValue);
                commit = new CommitDelegate(CommitNothing);
            }
            else if ((fieldFlags & 32768) != 0)
            {
                kind = FieldKind.RadioGroup;
                valueSetter = new ValueSetterDelegate(SetRadioValue);
                defaultValueSetter = new ValueSetterDelegate(SetRadioDefaultValue);
                commit = new CommitDelegate(CommitRadio);
            }
            else if (fieldDictionary.GetItem(StringResolver.Decode(-75685771)) != null && fieldDictionary.GetItem(StringResolver.Decode(-75619268)) != null)
            {
                kind = FieldKind.RadioGroup;
                valueSetter = new ValueSetterDelegate(SetRadioValue);
                defaultValueSetter = new ValueSetterDelegate(SetRadioDefaultValue);
                commit = new CommitDelegate(CommitRadio);
            }
            else
            {
                kind = FieldKind.ChechBox;
                valueSetter = new ValueSetterDelegate(SetCheckBoxValue);
                defaultValueSetter = new ValueSetterDelegate(SetCheckBoxDefaultValue);
                commit = new CommitDelegate(CommitNothing);
            }
            contentFactory = new ContentFactoryDelegate(CreateEmptyAppearance);
        }
        else if (type == StringResolver.Decode(-75619178))
        {
            kind = FieldKind.Signature;
            valueSetter = new ValueSetterDelegate(SetSignatureValue);
            valueGetter = new ValueGetterDelegate(GetStoredValue);
            defaultValueSetter = new ValueSetterDelegate(SetSignatureValue);
            defaultValueGetter = new ValueGetterDelegate(GetStoredDefaultValue);
            commit = new CommitDelegate(CommitNothing);
            contentFactory = new ContentFactoryDelegate(CreateEmptyAppearance);
        }
        else
        {
            // An unrecognized type is accepted only when the dictionary has kids. Without kids,
            // construction fails with a message that includes the type string.
            if (fieldDictionary.GetItem(StringResolver.Decode(-75619268)) == null)
                throw new Exception(StringResolver.Decode(-75892717) + type + StringResolver.Decode(-75892683));

            kind = FieldKind.Node;
            valueSetter = new ValueSetterDelegate(SetNodeValue);
            valueGetter = new ValueGetterDelegate(GetNodeValue);
            defaultValueSetter = new ValueSetterDelegate(SetNodeValue);
            defaultValueGetter = new ValueGetterDelegate(GetNodeValue);
            contentFactory = new ContentFactoryDelegate(CreateEmptyAppearance);
        }

        // Any non-radio field that has kids becomes a Node, whose value delegates do nothing and
        // return null. The content factory from the branch above is kept.
        if (Kind != FieldKind.RadioGroup && fieldDictionary.GetItem(StringResolver.Decode(-75619268)) != null)
        {
            kind = FieldKind.Node;
            valueSetter = new ValueSetterDelegate(SetNodeValue);
            valueGetter = new ValueGetterDelegate(GetNodeValue);
            defaultValueSetter = new ValueSetterDelegate(SetNodeValue);
            defaultValueGetter = new ValueGetterDelegate(GetNodeValue);
        }
    }

    /// <summary>
    /// GetAlignment never returns NotSet, because it falls back to Left. The alignment entry is
    /// therefore always written before the dictionary is serialized.
    /// </summary>
    private void WriteDictionary(CompressingWriter output)
    {
        if (GetAlignment() != AlignmentMode2.NotSet)
            fieldDictionary[StringResolver.Decode(-75685724)] = new FixedValue((long)(int)GetAlignment());
        fieldDictionary.WriteTo(output);
    }

    /// <summary>
    /// If CanFlatten fails, this throws before anything changes. Otherwise the widget is detached
    /// from its parent and page first, and each layout is then drawn into its page's content. A
    /// null layout list ends the method with the widget already removed.
    /// </summary>
    private void Flatten()
    {
        if (CanFlatten())
        {
            WrappedSource wrapper = new WrappedSource(fieldDictionary);
            RemoveFromParent(wrapper);
            RemoveFromPage(wrapper);
        }
        else
        {
            throw new Exception(StringResolver.Decode(-75892286));
        }

        FieldLayout[] layouts = CreateLayouts();
        if (layouts == null)
            return;

        foreach (FieldLayout layout in layouts)
        {
            // layout.WidgetRef is the widget's page reference. Indexing formNode with the resolved
            // page dictionary gives the content stream that the drawing commands are appended to.
            NamedObjectTable page = writer.WriteObject(layout.WidgetRef) as NamedObjectTable;
            BufferedPayload content = formNode[page];
            string resourceName = WriteFormXObject(content, layout);
            AddXObjectResource(page, resourceName, layout);
        }
    }

    /// <summary>
    /// Requires the page to have a resources entry, and throws NotSupportedException otherwise. It
    /// marks the resources object, or the page when resources are stored inline, for output. It
    /// then creates the XObject sub-dictionary if missing and registers the appearance stream under
    /// resourceName.
    /// </summary>
    private void AddXObjectResource(NamedObjectTable page, string resourceName, FieldLayout layout)
    {
        PdfObject item = page.GetItem(StringResolver.Decode(-75517609));
        if (item == null)
            throw new NotSupportedException();

        if (item is WrappedSource)
            writer.AppendToContent((item as WrappedSource).Inner());
        else
            writer.AppendToContent(page);

        NamedObjectTable resources = writer.WriteObject(item) as NamedObjectTable;
        NamedObjectTable xObjects;
        item = resources.GetItem(StringResolver.Decode(-75517593));
        if (item == null)
        {
            xObjects = new NamedObjectTable();
            resources.SetNamed(StringResolver.Decode(-75517593), xObjects);
        }
        else
        {
            xObjects = writer.WriteObject(item) as NamedObjectTable;
        }
        xObjects.SetNamed(resourceName, layout.Widget);
    }

    /// <summary>
    /// Writes a block that maps the appearance's own box onto the widget rectangle by translating
    /// to the widget origin and scaling by the size ratio. For example, a 200x40 widget showing a
    /// 100x20 appearance box is scaled 2 by 2. The new resource name is returned so the caller can
    /// register the stream under it.
    /// </summary>
    private string WriteFormXObject(BufferedPayload content, FieldLayout layout)
    {
        Transform2D transform = new Transform2D();
        transform.Translate(layout.Bounds.X, layout.Bounds.Y);
        transform.Scale(layout.Bounds.Width / layout.ContentBounds.Width, layout.Bounds.Height / layout.ContentBounds.Height);
        content.WriteString(StringResolver.Decode(-75892227));
        content.WriteString(transform.ToString() + StringResolver.Decode(-75892341));
        content.WriteString(StringResolver.Decode(-75892346));
        string resourceName = CreateUniqueName();
        content.WriteString(StringResolver.Decode(-75671065) + resourceName + StringResolver.Decode(-75665965));
        content.WriteString(StringResolver.Decode(-75892330));
        content.WriteString(StringResolver.Decode(-75892307));
        return resourceName;
    }

    /// <summary>
    /// A fresh GUID string per call, so resource names added to the same page do not collide.
    /// </summary>
    private string CreateUniqueName()
    {
        return Guid.NewGuid().ToString();
    }

    /// <summary>
    /// Flattening needs the field to be reachable either through a parent entry or through
    /// registration in formNode. A plain field needs a page entry, and a radio group needs every
    /// kid binding to carry one. GetKids is called before kids is read, so the cache is filled.
    /// </summary>
    private bool CanFlatten()
    {
        bool result = true;
        result &= fieldDictionary.ContainsName(StringResolver.Decode(-75609455)) || IsRegistered();
        if (Kind != FieldKind.RadioGroup)
        {
            result &= fieldDictionary.ContainsName(StringResolver.Decode(-75685735));
        }
        else
        {
            for (int index = 0, count = GetKids().Count; index < count; index++)
                result &= (kids[index] as SettingsBinding).ContainsKey(StringResolver.Decode(-75685735));
        }
        return result;
    }

    /// <summary>
    /// Registration is checked against a new WrappedSource of this field, so it depends on how
    /// formNode compares wrappers.
    /// </summary>
    private bool IsRegistered()
    {
        return formNode.ContainsNode(new WrappedSource(this));
    }

    /// <summary>
    /// With a parent, the widget wrapper is removed from the parent's kids array if present and the
    /// parent is marked for output. In both paths the field is dropped from formNode.Children.
    /// </summary>
    private void RemoveFromParent(WrappedSource widget)
    {
        if (fieldDictionary.ContainsName(StringResolver.Decode(-75609455)))
        {
            PdfObject item = fieldDictionary.GetItem(StringResolver.Decode(-75609455));
            NamedObjectTable parent = writer.WriteObject(item) as NamedObjectTable;
            item = parent.GetItem(StringResolver.Decode(-75619268));
            PdfArray parentKids = writer.WriteObject(item) as PdfArray;
            if (parentKids.ContainsItem(widget))
                parentKids.RemoveItem(widget);
            writer.AppendToContent(parent);
            formNode.Children.Remove(this);
            return;
        }
        formNode.Children.Remove(this);
    }

    /// <summary>
    /// A radio group removes each kid's widget annotation from that kid's own page. Other fields
    /// remove their single widget from the page entry in their dictionary.
    /// </summary>
    private void RemoveFromPage(WrappedSource widget)
    {
        PdfObject pageRef;
        if (Kind == FieldKind.RadioGroup)
        {
            PdfArray radioKids = writer.WriteObject(fieldDictionary.GetItem(StringResolver.Decode(-75619268))) as PdfArray;
            for (int index = 0, count = radioKids.Count; index < count; index++)
            {
                SettingsBinding binding = writer.WriteObject(radioKids[index]) as SettingsBinding;
                pageRef = binding.GetStore().GetItem(StringResolver.Decode(-75685735));
                RemoveAnnotation(pageRef, new WrappedSource(binding.GetStore()));
            }
            return;
        }
        pageRef = fieldDictionary.GetItem(StringResolver.Decode(-75685735));
        RemoveAnnotation(pageRef, widget);
    }

    /// <summary>
    /// The page reference must resolve to a DocumentPage. The removal is by wrapper, and the page
    /// is queued for output afterwards.
    /// </summary>
    private void RemoveAnnotation(PdfObject pageRef, WrappedSource widget)
    {
        DocumentPage page = writer.WriteObject(pageRef) as DocumentPage;
        page.GetChildElements().RemoveItem(widget);
        writer.AppendToContent(page);
    }

    /// <summary>
    /// A new appearance is generated when the field has none, always for list boxes, and for
    /// modified text and combo fields. Otherwise the stored appearance is reused. The generated
    /// stream is queued for output because it was created here. A null from the factory means
    /// nothing is drawn.
    /// </summary>
    private FieldLayout[] CreateLayouts()
    {
        if (Kind != FieldKind.RadioGroup)
        {
            PdfObject appearance = fieldDictionary.GetItem(StringResolver.Decode(-75574937));
            if (appearance == null || (Kind == FieldKind.ListBox || (Kind == FieldKind.TextField || Kind == FieldKind.ComboBox) && IsModified()))
            {
                FieldLayout[] layouts = new FieldLayout[1];
                BufferedPayload content = contentFactory();
                if (content == null)
                    return null;
                layouts[0] = CreateLayout(content, fieldDictionary);
                writer.AppendToContent(content);
                return layouts;
            }
            return CreateLayouts(appearance, fieldDictionary);
        }
        return CreateRadioLayouts();
    }

    /// <summary>
    /// Builds one layout for each radio kid from that kid's own appearance. Kids whose current
    /// state has no appearance stream are skipped, so the result can be shorter than the kid count.
    /// </summary>
    private FieldLayout[] CreateRadioLayouts()
    {
        int count = GetKids().Count;
        ArrayList layouts = new ArrayList();
        for (int index = 0; index < count; index++)
        {
            NamedObjectTable widget = (GetKids()[index] as SettingsBinding).GetStore();
            PdfObject appearance = widget.GetItem(StringResolver.Decode(-75574937));
            FieldLayout[] widgetLayouts = CreateLayouts(appearance, widget);
            if (widgetLayouts != null)
                layouts.Add(widgetLayouts[0]);
        }
        return (FieldLayout[])layouts.ToArray(typeof(FieldLayout));
    }

    /// <summary>
    /// The normal appearance entry is either a single stream or a dictionary of states. For states,
    /// the widget's current state name picks the stream, and a missing state returns null. Any
    /// other shape throws.
    /// </summary>
    private FieldLayout[] CreateLayouts(PdfObject appearance, NamedObjectTable widget)
    {
        NamedObjectTable appearanceDictionary = writer.WriteObject(appearance) as NamedObjectTable;
        PdfObject item = appearanceDictionary.GetItem(StringResolver.Decode(-75685673));
        PdfObject normal = writer.WriteObject(item);
        FieldLayout[] layouts = new FieldLayout[1];
        if (normal is BufferedPayload)
        {
            layouts[0] = CreateLayout(normal as BufferedPayload, widget);
        }
        else if (normal is NamedObjectTable)
        {
            NamedObjectTable states = normal as NamedObjectTable;
            string state = GetAppearanceState(widget);
            item = states.GetItem(state);
            if (item == null)
                return null;
            NamedObjectTable stateStream = writer.WriteObject(item) as NamedObjectTable;
            layouts[0] = CreateLayout(stateStream as BufferedPayload, widget);
        }
        else
        {
            throw new Exception(StringResolver.Decode(-75892597));
        }
        return layouts;
    }

    /// <summary>
    /// Uses the stream's own box when it has one. Otherwise the box is the widget rectangle moved
    /// to the origin and written back into the stream. For example, a widget at [100 200 300 240]
    /// gives bounds (100, 200, 200, 40) and a content box of (0, 0, 200, 40).
    /// </summary>
    private FieldLayout CreateLayout(BufferedPayload content, NamedObjectTable widget)
    {
        RectangleF widgetBounds = GetRectangle(widget);
        RectangleF contentBounds;
        PdfObject box = content.GetItem(StringResolver.Decode(-75622485));
        if (box != null)
        {
            PdfArray boxArray = writer.WriteObject(box) as PdfArray;
            contentBounds = ToRectangle(boxArray);
        }
        else
        {
            contentBounds = widgetBounds;
            RectangleF empty = RectangleF.Empty;
            contentBounds.Location = empty.Location;
            ShapeBounds shape = new ShapeBounds(contentBounds);
            content.SetNamed(StringResolver.Decode(-75622485), shape);
        }
        return new FieldLayout(new WrappedSource(content), widgetBounds, contentBounds, widget.GetItem(StringResolver.Decode(-75685735)));
    }

    private RectangleF GetRectangle(NamedObjectTable dictionary)
    {
        PdfObject item = dictionary.GetItem(StringResolver.Decode(-75575781));
        PdfArray rectangle = writer.WriteObject(item) as PdfArray;
        return ToRectangle(rectangle);
    }

    /// <summary>
    /// Exactly four entries are required. Each one is resolved and converted to double before
    /// ToRectangle(double[]) builds the rectangle.
    /// </summary>
    private RectangleF ToRectangle(PdfArray array)
    {
        if (array == null)
            throw new Exception(StringResolver.Decode(-75901179));
        if (array.Count != 4)
            throw new Exception(StringResolver.Decode(-75892293));

        double[] values = new double[array.Count];
        for (int index = 0, count = array.Count; index < count; index++)
        {
            PdfObject item = array[index];
            object resolved = writer.WriteObject(item);
            values[index] = DrawingHelpers.ObjectToDouble(resolved);
        }
        return ToRectangle(values);
    }

    /// <summary>
    /// Reads the values as x1, y1, x2, y2 and does not normalize them. For [10 20 110 50] the
    /// result is X 10, Y 20, width 100, height 30.
    /// </summary>
    private static RectangleF ToRectangle(double[] values)
    {
        RectangleF rectangle = RectangleF.Empty;
        rectangle.X = (float)values[0];
        rectangle.Y = (float)values[1];
        rectangle.Width = (float)(values[2] - values[0]);
        rectangle.Height = (float)(values[3] - values[1]);
        return rectangle;
    }

    /// <summary>
    /// The widget must carry a state entry. Without one this throws, and a non-name value leaves
    /// state null.
    /// </summary>
    private string GetAppearanceState(NamedObjectTable widget)
    {
        PdfObject item = widget.GetItem(StringResolver.Decode(-75564402));
        if (item == null)
            throw new Exception(StringResolver.Decode(-75892597));
        ObjectUri state = writer.WriteObject(item) as ObjectUri;
        return state.GetPath();
    }

    /// <summary>
    /// Registers the field with formNode only on the first call, so repeated edits never add it
    /// twice.
    /// </summary>
    private void MarkModified()
    {
        if (!modified)
        {
            formNode.AddChild(this);
            modified = true;
        }
    }

    /// <summary>
    /// Unlike Value, this returns the stored object without conversion. Appearance builders use it
    /// because they handle TextString and PdfArray themselves.
    /// </summary>
    private object GetRawValue()
    {
        if (currentValue != null)
            return currentValue;
        return valueGetter();
    }

    /// <summary>
    /// TextString becomes its text and a name becomes its path. For check boxes, the path is
    /// compared with a fixed resolved state name, and any other name gives true. Other objects,
    /// such as a multi-select PdfArray, pass through unchanged.
    /// </summary>
    private object ConvertValue(object raw)
    {
        object result;
        if (raw is TextString)
        {
            result = (raw as TextString).GetText();
        }
        else if (raw is ObjectUri)
        {
            result = (raw as ObjectUri).GetPath();
            if (Kind == FieldKind.ChechBox)
                result = (result as string) != StringResolver.Decode(-75576586);
        }
        else
        {
            result = raw;
        }
        return result;
    }

    /// <summary>
    /// Looks up the font name in the form-level font resources first and then in the page's.
    /// Whenever the entry is missing or cannot be built into a font, it falls back to the
    /// document's default font.
    /// </summary>
    private Font2 GetFont(string fontName)
    {
        DocumentPage page = Page as DocumentPage;
        PdfObject fontRef = formNode.FieldList.GetFonts().GetItem(fontName);
        if (fontRef == null)
            fontRef = page.GetMargins().GetFonts().GetItem(fontName);

        NamedObjectTable fontDictionary = writer.WriteObject(fontRef) as NamedObjectTable;
        Font2 result = null;
        if (fontDictionary != null)
            result = FontFactory.CreateFontFromDictionary(fontDictionary, writer);
        if (result == null)
            result = Page.GetDocument().GetDefaultFont();
        return result;
    }

    /// <summary>
    /// A single string is stored as one TextString. A string array becomes a PdfArray of
    /// TextStrings, and currentValue is replaced with that array, so later Value reads return the
    /// PdfArray. Any other type is rejected.
    /// </summary>
    private void SetChoiceValue(object newValue)
    {
        if (newValue == null)
            throw new Exception(StringResolver.Decode(-75901179));

        if (newValue is string)
        {
            TextString text = new TextString(newValue as string);
            fieldDictionary.SetNamed(StringResolver.Decode(-75685825), text);
            return;
        }

        if (newValue is string[])
        {
            PdfArray array = new PdfArray();
            string[] items = newValue as string[];
            for (int index = 0; index < items.Length; index++)
            {
                TextString text = new TextString(items[index]);
                array.AddItem(text);
            }
            fieldDictionary.SetNamed(StringResolver.Decode(-75685825), array);
            currentValue = array;
            return;
        }

        throw new Exception(StringResolver.Decode(-75892413));
    }

    /// <summary>
    /// Works like SetChoiceValue, but writes the default-value entry and the defaultValue cache.
    /// </summary>
    private void SetChoiceDefaultValue(object newValue)
    {
        if (newValue == null)
            throw new Exception(StringResolver.Decode(-75891963));

        if (newValue is string)
        {
            TextString text = new TextString(newValue as string);
            fieldDictionary.SetNamed(StringResolver.Decode(-75564225), text);
            return;
        }

        if (newValue is string[])
        {
            PdfArray array = new PdfArray();
            string[] items = newValue as string[];
            for (int index = 0; index < items.Length; index++)
            {
                TextString text = new TextString(items[index]);
                array.AddItem(text);
            }
            fieldDictionary.SetNamed(StringResolver.Decode(-75564225), array);
            defaultValue = array;
            return;
        }

        throw new Exception(StringResolver.Decode(-75892413));
    }

    private void SetNoValue(object newValue)
    {
    }

    /// <summary>
    /// The same state name is written to both the value entry and the widget's state entry, so the
    /// visible appearance follows the value.
    /// </summary>
    private void SetCheckBoxValue(object newValue)
    {
        if (newValue == null)
            throw new Exception(StringResolver.Decode(-75901179));

        ObjectUri state = ToStateName(newValue);
        fieldDictionary.SetNamed(StringResolver.Decode(-75685825), state);
        fieldDictionary.SetNamed(StringResolver.Decode(-75564402), state);
    }

    private void SetCheckBoxDefaultValue(object newValue)
    {
        if (newValue == null)
            throw new Exception(StringResolver.Decode(-75901179));

        ObjectUri state = ToStateName(newValue);
        fieldDictionary.SetNamed(StringResolver.Decode(-75564225), state);
    }

    /// <summary>
    /// A bool maps to the on-state name found in the appearance (true) or to a fixed off-state name
    /// (false). A string becomes a new name, and a name is used as given. Other types throw.
    /// </summary>
    private ObjectUri ToStateName(object newValue)
    {
        string stateName;
        ObjectUri state;
        if (newValue is bool)
        {
            NamedObjectTable appearance = writer.WriteObject(fieldDictionary.GetItem(StringResolver.Decode(-75574937))) as NamedObjectTable;
            stateName = GetOnStateName(appearance);
            stateName = (bool)newValue ? stateName : StringResolver.Decode(-75576586);
            state = new ObjectUri(stateName);
        }
        else if (newValue is string)
        {
            stateName = newValue.ToString();
            state = new ObjectUri(stateName);
        }
        else if (newValue is ObjectUri)
        {
            state = newValue as ObjectUri;
        }
        else
        {
            throw new Exception(StringResolver.Decode(-75892413));
        }
        return state;
    }

    /// <summary>
    /// Signature values cannot be set through this path. Every call throws NotSupportedException.
    /// </summary>
    private void SetSignatureValue(object newValue)
    {
        throw new NotSupportedException(StringResolver.Decode(-75892393));
    }

    /// <summary>
    /// Scans the keys of the normal appearance dictionary and keeps the last one that differs from
    /// the fixed off-state name. It returns null when no such key exists.
    /// </summary>
    private string GetOnStateName(NamedObjectTable appearance)
    {
        string result = null;
        foreach (FormEntry entry in (writer.WriteObject(appearance.GetItem(StringResolver.Decode(-75685673))) as NamedObjectTable))
        {
            if (entry.GetKey().GetPath() != StringResolver.Decode(-75576586))
                result = entry.GetKey().GetPath();
        }
        return result;
    }

    /// <summary>
    /// Only strings are accepted. The selected state name is stored in the value entry after the
    /// kids are updated.
    /// </summary>
    private void SetRadioValue(object newValue)
    {
        if (newValue == null)
            throw new Exception(StringResolver.Decode(-75901179));
        if (!(newValue is string))
            throw new Exception(StringResolver.Decode(-75892413));

        ObjectUri state = SelectRadioState(newValue);
        fieldDictionary.SetNamed(StringResolver.Decode(-75685825), state);
    }

    private void SetRadioDefaultValue(object newValue)
    {
        if (newValue == null)
            throw new Exception(StringResolver.Decode(-75901179));
        if (!(newValue is string))
            throw new Exception(StringResolver.Decode(-75892413));

        ObjectUri state = SelectRadioState(newValue);
        fieldDictionary.SetNamed(StringResolver.Decode(-75564225), state);
    }

    /// <summary>
    /// Turns on the flag of every kid whose default item path equals the requested name and turns
    /// it off for any other kid that has a name. The requested name is returned even when no kid
    /// matches.
    /// </summary>
    private ObjectUri SelectRadioState(object newValue)
    {
        if (newValue == null)
            throw new Exception(StringResolver.Decode(-75901179));
        if (!(newValue is string))
            throw new Exception(StringResolver.Decode(-75892413));

        string stateName = newValue.ToString();
        foreach (object item in GetKids())
        {
            SettingsBinding binding = (PdfObject)item as SettingsBinding;
            if (binding.GetDefaultItem().GetPath() == stateName)
            {
                binding.ApplyNameFlag(true);
                continue;
            }
            if (binding.HasName())
                binding.ApplyNameFlag(false);
        }
        return new ObjectUri(stateName);
    }

    /// <summary>
    /// Only strings are accepted, and each is stored as a new TextString.
    /// </summary>
    private void SetTextValue(object newValue)
    {
        if (newValue == null)
            throw new Exception(StringResolver.Decode(-75901179));
        if (!(newValue is string))
            throw new Exception(StringResolver.Decode(-75892413));

        fieldDictionary.SetNamed(StringResolver.Decode(-75685825), new TextString(newValue.ToString()));
    }

    private void SetTextDefaultValue(object newValue)
    {
        if (newValue == null)
            throw new Exception(StringResolver.Decode(-75901179));
        if (!(newValue is string))
            throw new Exception(StringResolver.Decode(-75892413));

        fieldDictionary.SetNamed(StringResolver.Decode(-75564225), new TextString(newValue.ToString()));
    }

    private void SetNodeValue(object newValue)
    {
    }

    private object GetNodeValue()
    {
        return null;
    }

    /// <summary>
    /// Falls back to the default-value entry when the value entry is missing, so an unset field
    /// reads as its default.
    /// </summary>
    private object GetStoredValue()
    {
        object stored = writer.WriteObject(fieldDictionary.GetItem(StringResolver.Decode(-75685825)));
        if (stored == null)
            stored = GetStoredDefaultValue();
        return stored;
    }

    private object GetStoredDefaultValue()
    {
        return writer.WriteObject(fieldDictionary.GetItem(StringResolver.Decode(-75564225)));
    }

    /// <summary>
    /// Copies the stored default object into the value entry and marks the field modified. It does
    /// nothing when no default is stored.
    /// </summary>
    private void CommitDefaultValue()
    {
        PdfObject stored = fieldDictionary.GetItem(StringResolver.Decode(-75564225));
        if (stored != null)
        {
            fieldDictionary.SetNamed(StringResolver.Decode(-75685825), stored);
            MarkModified();
        }
    }

    /// <summary>
    /// Removes the resolved entry when present and marks the field modified only in that case.
    /// </summary>
    private void CommitRadio()
    {
        if (fieldDictionary.GetItem(StringResolver.Decode(-75578241)) != null)
        {
            fieldDictionary.RemoveNamed(StringResolver.Decode(-75578241));
            MarkModified();
        }
    }

    private void CommitNothing()
    {
    }

    /// <summary>
    /// Returns early when HasValue is false. Otherwise it extracts the display text, sets
    /// alignment, line mode and the color from the default appearance, and lays the text out with
    /// the page renderer. The 4096 flag bit switches to multi-line mode.
    /// </summary>
    private BufferedPayload CreateTextAppearance()
    {
        string text;
        if (!HasValue())
            return null;

        object raw = GetRawValue();
        if (raw is TextString)
            text = (raw as TextString).GetText();
        else if (raw is string)
            text = raw as string;
        else
            text = raw.ToString();

        TextString appearance = GetDefaultAppearance();
        RectangleF area = GetRectangle(fieldDictionary);
        IGraphicsContext renderer = Page.GetRenderer();
        RenderContext2 context = renderer.GetTransform();
        context.Alignment = GetHorizontalAlign();
        context.Mode = (fieldFlags & 4096) > 0 ? EditMode.MultiLine : EditMode.SingleLine;
        context.TextColor = ParseColor(appearance == null ? null : appearance.GetText());

        // Flips the rectangle's Y so the area uses the same top-down coordinates as GetBounds.
        float top = Page.GetSize().Height - area.Y;
        RectangleF fieldBounds = GetBounds();
        area.Y = top - fieldBounds.Height;

        Font2 textFont = Font == null ? DefaultFont : Font;
        // A font size of 0 means auto-size, which here is 70% of the field height. For example, a
        // height of 20 gives size 14. The area is then made at least as tall as the font.
        if (textFont.Size == 0f)
        {
            fieldBounds = GetBounds();
            textFont.Size = fieldBounds.Height * 0.7f;
        }
        area.Height = Math.Max(area.Height, textFont.Height);

        RectangleF layout = area;
        SizeF textSize = renderer.MeasureStringAs(text, textFont);
        // Single-line text wider than the field gets an effectively unlimited width and left
        // alignment, so it runs past the right edge instead of wrapping.
        if ((fieldFlags & 4096) == 0 && textSize.Width > layout.Width)
        {
            layout.Width = 2.1474836E+09f;
            context.Alignment = HorizontalAlign2.Left;
        }
        ((ITextRenderer2)renderer).MeasureTextInRect(layout, text, textFont, context, area);
        return null;
    }

    /// <summary>
    /// Tokenizes the appearance string and pushes operands on a stack. When one of three color
    /// operators appears, it pops one, three or four operands and builds a gray, RGB or
    /// four-component color. Later color operators override earlier ones, and an empty string gives
    /// black.
    /// </summary>
    private ColorValue ParseColor(string appearance)
    {
        ColorValue color = (ColorValue)Color.Black;
        if (appearance == null || appearance == string.Empty)
        {
            color = (ColorValue)Color.Black;
        }
        else
        {
            StreamTextReader reader = new StreamTextReader(new MemoryStream(Encoding.ASCII.GetBytes(appearance)));
            reader.SetPosition(0L);
            Stack operands = new Stack();
            string token = reader.ReadToken();
            while (token != null && token != string.Empty)
            {
                if (token == StringResolver.Decode(-75684934))
                {
                    string operand = operands.Pop() as string;
                    float gray = ParseFloat(operand);
                    color = new ColorValue(gray);
                }
                else if (token == StringResolver.Decode(-75526122))
                {
                    // Operands are popped in reverse order. For "0 0.5 1", blue is 255, green is
                    // 127 and red is 0 after scaling each value by 255 and truncating to a byte.
                    string operand = operands.Pop() as string;
                    byte blue = (byte)(ParseFloat(operand) * 255f);
                    operand = operands.Pop() as string;
                    byte green = (byte)(ParseFloat(operand) * 255f);
                    operand = operands.Pop() as string;
                    byte red = (byte)(ParseFloat(operand) * 255f);
                    color = new ColorValue(red, green, blue);
                }
                else if (token == StringResolver.Decode(-75685114))
                {
                    string operand = operands.Pop() as string;
                    float black = ParseFloat(operand);
                    operand = operands.Pop() as string;
                    float yellow = ParseFloat(operand);
                    operand = operands.Pop() as string;
                    float magenta = ParseFloat(operand);
                    operand = operands.Pop() as string;
                    float cyan = ParseFloat(operand);
                    color = new ColorValue(cyan, magenta, yellow, black);
                }
                else
                {
                    operands.Push(token);
                }
                token = reader.ReadToken();
            }
        }
        return color;
    }

    /// <summary>
    /// Parses with the invariant culture, so "0.5" works on any locale. Non-numeric text throws.
    /// </summary>
    private float ParseFloat(string text)
    {
        return (float)double.Parse(text, NumberStyles.Float, CultureInfo.InvariantCulture);
    }

    private HorizontalAlign2 GetHorizontalAlign()
    {
        HorizontalAlign2 result;
        switch (GetAlignment())
        {
            case AlignmentMode2.Center:
                result = HorizontalAlign2.Center;
                break;
            case AlignmentMode2.Right:
                result = HorizontalAlign2.Right;
                break;
            case AlignmentMode2.Left:
            default:
                result = HorizontalAlign2.Left;
                break;
        }
        return result;
    }

    private AlignmentMode2 ToAlignmentMode(HorizontalAlign2 value)
    {
        AlignmentMode2 result;
        switch (value)
        {
            case HorizontalAlign2.Center:
                result = AlignmentMode2.Center;
                break;
            case HorizontalAlign2.Right:
                result = AlignmentMode2.Right;
                break;
            case HorizontalAlign2.Left:
            default:
                result = AlignmentMode2.Left;
                break;
        }
        return result;
    }

    /// <summary>
    /// Copies the tokens, separated by spaces. A numeric token of zero placed directly before the
    /// matched operator is replaced with a fixed token. The number check runs only at that
    /// position, where the token must parse as a number. The last token is appended after the loop.
    /// </summary>
    private string NormalizeAppearance(string appearance)
    {
        StringBuilder buffer = new StringBuilder();
        StreamTextReader reader = new StreamTextReader(new MemoryStream(Encoding.ASCII.GetBytes(appearance)));
        reader.SetPosition(0L);
        string current = reader.ReadToken();
        string next = reader.ReadToken();
        while (next != null && next != string.Empty)
        {
            if (next == StringResolver.Decode(-75525749) && double.Parse(current, NumberStyles.Float, CultureInfo.InvariantCulture) == 0d)
                current = StringResolver.Decode(-75510963);
            buffer.Append(current);
            if (!reader.IsLineTerminator(current[0]))
                buffer.Append(' ');
            current = next;
            next = reader.ReadToken();
        }
        buffer.Append(' ');
        buffer.Append(current);
        return buffer.ToString();
    }

    /// <summary>
    /// Builds a list box appearance stream by hand. It normalizes the default appearance and writes
    /// it back into the field, then finds the selected option and scrolls so it is visible. It
    /// paints a highlight bar behind the selection and draws each remaining option one line lower.
    /// Returns null when there are no options.
    /// </summary>
    private BufferedPayload CreateListAppearance()
    {
        NamedObjectTable streamDictionary = new NamedObjectTable();
        StringBuilder builder = new StringBuilder();
        TextString appearance = GetDefaultAppearance();
        appearance.SetText(NormalizeAppearance(appearance.GetText()));

        RectangleF area = GetRectangle(fieldDictionary);
        float fontSize = GetFontSize(appearance.GetText());
        float leading = -fontSize;
        string[] options = GetOptions();
        if (options == null || options.Length == 0)
            return null;

        builder.Append('q');
        builder.Append(StringResolver.Decode(-75751888));
        Transform2D transform = new Transform2D();
        transform.Translate(0f, area.Height);

        // Only the first selected entry is used. A PdfArray contributes its first item, and any
        // other raw type throws.
        int selectedIndex = -1;
        int firstIndex = 0;
        string selected;
        object raw = GetRawValue();
        if (raw == null || raw is string)
            selected = raw as string;
        else if (raw is PdfArray)
            selected = ((raw as PdfArray)[0] as TextString).GetText();
        else if (raw is TextString)
            selected = (raw as TextString).GetText();
        else
            throw new Exception(StringResolver.Decode(-75892597));
        if (selected != null)
            selected = UnquoteValue(selected);

        // Exact string comparison. With duplicate options, the last match wins.
        for (int index = 0, count = options.Length; index < count; index++)
        {
            if (GetExportValue(index) == selected)
                selectedIndex = index;
        }

        if (selectedIndex > -1)
        {
            // Scrolls when the selection lies beyond the visible height. For example, height 50,
            // font size 10 and selectedIndex 7 give 80 > 50, so firstIndex = 7 + 1 - 5 = 3.
            if (fontSize * (selectedIndex + 1) > area.Height)
                firstIndex = selectedIndex + 1 - (int)(area.Height / fontSize);

            // Places the highlight one line height below the selected row's top plus a 20%
            // descent. For example, height 50, font size 10, selection 2 and no scroll give y = 50
            // - 30 - 2 = 18.
            float y = area.Height - (selectedIndex - firstIndex + 1) * fontSize - fontSize * 0.2f;
            float x = 1f;
            float width = area.Width - 2f;
            ColorValue highlight = new ColorValue(SystemColors.ActiveCaption);
            builder.Append(highlight.ToColorString(ColorMode2.RGB, false));
            builder.Append(StringResolver.Decode(-75751888));
            builder.Append(x.ToString(CultureInfo.InvariantCulture));
            builder.Append(' ');
            builder.Append(y.ToString(CultureInfo.InvariantCulture));
            builder.Append(' ');
            builder.Append(width.ToString(CultureInfo.InvariantCulture));
            builder.Append(' ');
            builder.Append(fontSize.ToString(CultureInfo.InvariantCulture));
            builder.Append(' ');
            builder.Append(StringResolver.Decode(-75526144));
            builder.Append(' ');
            builder.Append('f');
            builder.Append(StringResolver.Decode(-75751888));
        }

        builder.Append(StringResolver.Decode(-75525901));
        builder.Append(StringResolver.Decode(-75751888));
        builder.Append(appearance.GetText());
        builder.Append(StringResolver.Decode(-75751888));
        builder.Append(transform.ToString());
        builder.Append(StringResolver.Decode(-75525735));
        builder.Append(StringResolver.Decode(-75751888));

        // Options before firstIndex are not drawn. Each call moves down by leading, which is the
        // negative font size.
        for (int index = firstIndex, count = options.Length; index < count; index++)
            AppendListItem(builder, appearance.GetText(), leading, options[index], index == selectedIndex);

        builder.Append(StringResolver.Decode(-75526050));
        builder.Append(StringResolver.Decode(-75751888));
        builder.Append('Q');
        builder.Append(StringResolver.Decode(-75751888));

        byte[] bytes = Encoding.ASCII.GetBytes(builder.ToString());
        BufferedPayload content = new BufferedPayload(streamDictionary, bytes);
        // The stream is marked for transformation only when the writer's compression level is not
        // zero.
        content.SetTransformed((int)writer.GetContentWriter().GetCompressionLevel() != 0);
        content.SetNamed(StringResolver.Decode(-75527449), new ObjectUri(StringResolver.Decode(-75517593)));
        content.SetNamed(StringResolver.Decode(-75527467), new ObjectUri(StringResolver.Decode(-75759573)));

        // Copies the form-level resources, when present, into a new dictionary before adding the
        // procedure set array, so the shared form resources are not changed.
        NamedObjectTable resources = formNode.FieldList;
        resources = resources == null ? new NamedObjectTable() : new NamedObjectTable(resources);
        PdfArray procedureSets = new PdfArray();
        procedureSets.AddItem(new ObjectUri(StringResolver.Decode(-75622656)));
        procedureSets.AddItem(new ObjectUri(StringResolver.Decode(-75623356)));
        procedureSets.AddItem(new ObjectUri(StringResolver.Decode(-75623234)));
        resources.SetNamed(StringResolver.Decode(-75579662), procedureSets);
        content.SetNamed(StringResolver.Decode(-75517609), resources);
        return content;
    }

    /// <summary>
    /// Strips literal-string parentheses, so "(Apple)" becomes "Apple", and a leading name slash,
    /// so "/Apple" becomes "Apple". Hex-string input throws. Other text is returned as is. The
    /// input must be non-empty because text[0] is read first.
    /// </summary>
    private string UnquoteValue(string text)
    {
        string result;
        if (text[0] == '(')
        {
            int length = text.Length - 2;
            char[] chars = new char[length];
            text.CopyTo(1, chars, 0, length);
            result = new string(chars);
        }
        else
        {
            if (text[0] == '<')
                throw new Exception(StringResolver.Decode(-75892363));

            if (text[0] == '/')
            {
                int length = text.Length - 1;
                char[] chars = new char[length];
                text.CopyTo(1, chars, 0, length);
                result = new string(chars);
            }
            else
            {
                result = text;
            }
        }
        return result;
    }

    /// <summary>
    /// A selected item is drawn in the caption-text system color. Otherwise black is set only when
    /// the appearance string has no color operator of its own. Each item moves one line by leading
    /// and then shows the text with a space before it inside the parentheses.
    /// </summary>
    private void AppendListItem(StringBuilder builder, string appearance, float leading, string text, bool selected)
    {
        ColorValue black = new ColorValue((byte)0, (byte)0, (byte)0);
        ColorValue selectedText = new ColorValue(SystemColors.ActiveCaptionText);
        if (selected)
        {
            builder.Append(selectedText.ToColorString(ColorMode2.RGB, false));
            builder.Append(StringResolver.Decode(-75751888));
        }
        else if (HasNoColor(appearance))
        {
            builder.Append(black.ToColorString(ColorMode2.RGB, false));
            builder.Append(StringResolver.Decode(-75751888));
        }

        builder.Append('0');
        builder.Append(' ');
        builder.Append(leading.ToString(CultureInfo.InvariantCulture));
        builder.Append(' ');
        builder.Append(StringResolver.Decode(-75525646));
        builder.Append(StringResolver.Decode(-75751888));
        builder.Append('(');
        builder.Append(' ');
        builder.Append(text.Replace("\\", "\\\\").Replace("(", "\\(").Replace(")", "\\)"));
        builder.Append(')');
        builder.Append(' ');
        builder.Append(StringResolver.Decode(-75525342));
        builder.Append(StringResolver.Decode(-75751888));
    }

    /// <summary>
    /// Returns false as soon as any of the three color operators appears among the tokens, and true
    /// otherwise.
    /// </summary>
    private bool HasNoColor(string appearance)
    {
        StreamTextReader reader = new StreamTextReader(new MemoryStream(Encoding.ASCII.GetBytes(appearance)));
        reader.SetPosition(0L);
        reader.ReadToken();
        string token = reader.ReadToken();
        while (token != null && token != string.Empty)
        {
            if (token == StringResolver.Decode(-75526122) || (token == StringResolver.Decode(-75685114) || token == StringResolver.Decode(-75684934)))
                return false;
            token = reader.ReadToken();
        }
        return true;
    }

    /// <summary>
    /// Each option is either a string or a pair whose second element is used as the text. Any other
    /// form, or a missing option entry, returns null for the whole list.
    /// </summary>
    private string[] GetOptions()
    {
        PdfObject item = fieldDictionary.GetItem(StringResolver.Decode(-75578241));
        if (item == null)
            return null;

        PdfArray options = writer.WriteObject(item) as PdfArray;
        if (options == null)
            return null;

        string[] result = new string[options.Count];
        for (int index = 0, count = options.Count; index < count; index++)
        {
            item = writer.WriteObject(options[index]);
            if (item is TextString)
                result[index] = (item as TextString).GetText();
            else if (item is PdfArray)
                result[index] = (writer.WriteObject((item as PdfArray)[1]) as TextString).GetText();
            else
                return null;
        }
        return result;
    }

    /// <summary>
    /// Returns the export value of the option at index: the first element of a pair, or the
    /// string itself.
    /// </summary>
    private string GetExportValue(int index)
    {
        PdfArray options = writer.WriteObject(fieldDictionary.GetItem(StringResolver.Decode(-75578241))) as PdfArray;
        PdfObject item = writer.WriteObject(options[index]);
        if (item is PdfArray)
            item = writer.WriteObject((item as PdfArray)[0]);
        return (item as TextString).GetText();
    }

    /// <summary>
    /// Returns the number just before the matched operator. When the operator appears more than
    /// once, the last occurrence wins. It returns 0 when there is none.
    /// </summary>
    private float GetFontSize(string appearance)
    {
        StreamTextReader reader = new StreamTextReader(new MemoryStream(Encoding.ASCII.GetBytes(appearance)));
        reader.SetPosition(0L);
        float size = 0f;
        string previous = reader.ReadToken();
        string token = reader.ReadToken();
        while (token != null && token != string.Empty)
        {
            previous = token;
            token = reader.ReadToken();
            if (token == StringResolver.Decode(-75525749))
                size = (float)double.Parse(previous, NumberStyles.Float, CultureInfo.InvariantCulture);
        }
        return size;
    }

    /// <summary>
    /// Keeps the two tokens before each match, so for the tokens A B and the operator, FontName is
    /// A and FontSize is B. Without the operator it returns the default struct, with a null name
    /// and size 0.
    /// </summary>
    private DefaultAppearance ParseDefaultAppearance(string appearance)
    {
        StreamTextReader reader = new StreamTextReader(new MemoryStream(Encoding.ASCII.GetBytes(appearance)));
        reader.SetPosition(0L);
        float size = 0f;
        string previous = reader.ReadToken();
        string token = reader.ReadToken();
        string fontName = null;
        DefaultAppearance result = default(DefaultAppearance);
        while (token != null && token != string.Empty)
        {
            fontName = previous;
            previous = token;
            token = reader.ReadToken();
            if (token == StringResolver.Decode(-75525749))
            {
                size = (float)double.Parse(previous, NumberStyles.Float, CultureInfo.InvariantCulture);
                result.FontName = fontName;
                result.FontSize = size;
            }
        }
        return result;
    }

    /// <summary>
    /// Null and empty strings count as no value. Every other object counts as a value, including
    /// TextString and PdfArray, whatever their content.
    /// </summary>
    private bool HasValue()
    {
        object raw = GetRawValue();
        if (raw == null)
            return false;
        if (raw is string)
        {
            string text = raw as string;
            if (text == null || text.Length == 0)
                return false;
        }
        return true;
    }

    private BufferedPayload CreateEmptyAppearance()
    {
        return null;
    }

    /// <summary>
    /// One drawing job for Flatten. Widget holds the wrapped appearance stream registered as an
    /// XObject, and Bounds is the widget rectangle. ContentBounds is the stream's box, used for
    /// scaling. WidgetRef is the widget's page entry and identifies the target page.
    /// </summary>
    private struct FieldLayout
    {
        public WrappedSource Widget;
        public RectangleF Bounds;
        public RectangleF ContentBounds;
        public PdfObject WidgetRef;

        public FieldLayout(WrappedSource widget, RectangleF bounds, RectangleF contentBounds, PdfObject widgetRef)
        {
            Widget = widget;
            Bounds = bounds;
            ContentBounds = contentBounds;
            WidgetRef = widgetRef;
        }
    }

    /// <summary>
    /// Result of ParseDefaultAppearance: the token read as the font name and the size that follows
    /// it.
    /// </summary>
    private struct DefaultAppearance
    {
        public string FontName;
        public float FontSize;

        public DefaultAppearance(string fontName, float fontSize)
        {
            FontName = fontName;
            FontSize = fontSize;
        }
    }

    /// <summary>
    /// The commit action chosen in Initialize. It copies or clears stored entries and marks the
    /// field modified when it changes something.
    /// </summary>
    private delegate void CommitDelegate();

    private delegate void ValueSetterDelegate(object value);

    /// <summary>
    /// Builds a generated appearance stream for CreateLayouts. A null result means nothing is
    /// drawn.
    /// </summary>
    private delegate BufferedPayload ContentFactoryDelegate();

    private delegate object ValueGetterDelegate();
}
