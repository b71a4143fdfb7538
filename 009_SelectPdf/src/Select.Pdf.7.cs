/*
 * Collects a form's fields from its nested field arrays, keeps flags that drive appearance
 * refresh, and writes or reads field values in several formats. Building with a form dictionary
 * runs LoadForm, which stores that dictionary and then has CollectFields walk the field tree into
 * pendingObjects. The overriding setters for current target, refresh flag and symbol table raise
 * the refreshing flag and copy the value into the form dictionary under the same keys that
 * LoadForm reads back. HandleStateChanged is hooked to the document-level dictionary from apoe();
 * it writes the refresh flag back, drops fields that allow saving, and empties the form dictionary
 * once no fields remain. Exports walk GetFields in order and skip fields whose IsEnabled is false,
 * while imports parse names and values first and then apply each value to the field found by name.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;
using System.Xml;

/// <summary>
/// Keeps the fields of a document's form and exports or imports their values.
/// </summary>
public sealed partial class FormDataManager : ScriptSession
{
    #region (fields)

    /// <summary>
    /// Created only by GetFields; code that reads this field directly, such as the end of
    /// HandleStateChanged, runs after a GetFields call.
    /// </summary>
    private FormFieldCollection fields;
    /// <summary>
    /// Every stored entry passes through this writer's WriteObject before it is cast to a
    /// dictionary, array, name or number; GetDocument returns this same instance.
    /// </summary>
    private DocumentWriter2 writer;
    /// <summary>
    /// Set to true by the overriding setters for current target, refresh flag and symbol table;
    /// only SetRefreshing changes it otherwise.
    /// </summary>
    private bool refreshing;
    /// <summary>
    /// Turned on by LoadForm when the form dictionary has a certain key; while on, the first
    /// SetChanged(true) loads settings from the document-level dictionary.
    /// </summary>
    private bool useSettings;
    /// <summary>
    /// Set only by CheckRequiresRefresh and never cleared in this class.
    /// </summary>
    internal bool requiresRefresh;
    private ReportItem settings;
    internal Dictionary<string, List<PropertyBag3>> entriesByKey;
    /// <summary>
    /// Becomes true as soon as CollectFields descends into any kids array; AttachField then
    /// detaches a field through its parent link instead of scanning every top-level entry.
    /// </summary>
    private bool locked;
    /// <summary>
    /// Receives the field dictionaries that CollectFields treats as leaves, in the order the walk
    /// meets them.
    /// </summary>
    private List<PropertyBag3> pendingObjects = new List<PropertyBag3>();

    #endregion

    #region (constructors)

    /// <summary>
    /// The writer-only constructor runs first, so the refresh flag write and the handler
    /// registration happen before LoadForm replaces the properties with form.
    /// </summary>
    internal FormDataManager(PropertyBag3 form, DocumentWriter2 documentWriter)
        : this(documentWriter)
    {
        LoadForm(form, documentWriter);
    }

    /// <summary>
    /// Stores the writer, writes the current refresh flag into the properties under a key,
    /// registers HandleStateChanged for changes to the document-level dictionary from apoe() and
    /// marks that dictionary dirty; CheckRequiresRefresh runs only when that dictionary has a given
    /// key.
    /// </summary>
    internal FormDataManager(DocumentWriter2 documentWriter)
    {
        writer = documentWriter;
        GetProperties().SetBool(StringResolver.Decode(-75619328), GetShouldRefresh());
        GetDocument().GetDocument().apoe().AddChangingHandler(new FrameHandler(HandleStateChanged));
        GetDocument().GetDocument().apoe().MarkDirty();
        if (documentWriter.GetDocument().apoe().ContainsKey2(StringResolver.Decode(-75619217)))
        {
            CheckRequiresRefresh(documentWriter.GetDocument().apoe());
        }
    }

    #endregion

    #region (properties)

    /// <summary>
    /// Gets the settings, creating them on first use.
    /// </summary>
    public ReportItem GetSettings()
    {
        if (settings == null)
        {
            settings = new ReportItem();
        }
        return settings;
    }

    public void SetSettings(ReportItem value)
    {
        settings = value;
    }

    /// <summary>
    /// Gets the collection of the form's fields.
    /// </summary>
    public FormFieldCollection GetFields()
    {
        if (fields == null)
            fields = new FormFieldCollection(this);
        return fields;
    }

    public bool IsChanged()
    {
        return isEnabled;
    }

    /// <summary>
    /// Stores the flag in the inherited isEnabled field, which IsChanged returns.
    /// </summary>
    public void SetChanged(bool value)
    {
        isEnabled = value;

        if (value)
        {
            // Settings are loaded from the document-level dictionary only the first time, when
            // none exist yet and useSettings is on; once an instance exists, later calls leave it
            // as it is.
            if (settings == null && useSettings)
            {
                settings = GetSettings();
                settings.LoadFrom(GetDocument().GetDocument().apoe());
                SetSettings(settings);
            }
        }
    }

    public override bool IsLoaded()
    {
        return base.IsLoaded();
    }

    /// <summary>
    /// Copies the loaded state onto every field as its read-only state, so a loaded form makes all
    /// its fields read-only and clearing it clears them.
    /// </summary>
    public override void SetIsLoaded(bool value)
    {
        base.SetIsLoaded(value);
        foreach (PropertyNode field in GetFields())
            field.SetReadOnly(value);
    }

    internal override FieldKind2 GetCurrentTarget()
    {
        return base.GetCurrentTarget();
    }

    /// <summary>
    /// Stores the target in the base class, raises refreshing and writes the enum's integer value
    /// under the key that LoadForm reads back with IntValue.
    /// </summary>
    internal override void SetCurrentTarget(FieldKind2 value)
    {
        base.SetCurrentTarget(value);

        SetRefreshing(true);
        GetProperties().SetInt(StringResolver.Decode(-75577840), (int)value);
    }

    internal override bool GetShouldRefresh()
    {
        return base.GetShouldRefresh();
    }

    /// <summary>
    /// Unlike the other setters, this one writes nothing to the form dictionary; HandleStateChanged
    /// and the constructor copy the flag there.
    /// </summary>
    internal override void SetShouldRefresh(bool value)
    {
        base.SetShouldRefresh(value);

        SetRefreshing(true);
    }

    internal override ImageResourceCache GetSymbolTable()
    {
        return base.GetSymbolTable();
    }

    /// <summary>
    /// Stores the cache in the base class, raises refreshing and writes the cache itself under the
    /// key that LoadForm wraps back into an ImageResourceCache.
    /// </summary>
    internal override void SetSymbolTable(ImageResourceCache value)
    {
        base.SetSymbolTable(value);

        SetRefreshing(true);
        GetProperties().SetEntry(StringResolver.Decode(-75577821), (PdfObject2)value);
    }

    internal bool IsRefreshing()
    {
        return refreshing;
    }

    internal void SetRefreshing(bool value)
    {
        refreshing = value;
    }

    internal DocumentWriter2 GetDocument()
    {
        return writer;
    }

    internal List<PropertyBag3> GetPendingObjects()
    {
        return pendingObjects;
    }

    internal void SetPendingObjects(List<PropertyBag3> value)
    {
        pendingObjects = value;
    }

    public bool GetUseSettings()
    {
        return useSettings;
    }

    public void SetUseSettings(bool value)
    {
        useSettings = value;
    }

    internal bool IsLocked()
    {
        return locked;
    }

    internal void SetLocked(bool value)
    {
        locked = value;
    }

    #endregion

    #region (Get Field)

    /// <summary>
    /// Gets the field with the specified name.
    /// </summary>
    /// <param name="name">The field name.</param>
    /// <returns>The field, or null reference (Nothing in Visual Basic) if it is not found.</returns>
    internal PropertyNode FindFieldByName(string name)
    {
        // Each stored name has every occurrence of a fixed substring removed before an exact,
        // case-sensitive comparison, so a stored name that holds that substring still matches the
        // requested name without it; the first match wins and null means no field matched.
        foreach (PropertyNode field in GetFields())
        {
            if (field.GetName().Replace(StringResolver.Decode(-75673235), string.Empty) == name)
                return field;
        }
        return null;
    }

    #endregion

    #region (Load)

    /// <summary>
    /// The entry may be stored inline as a dictionary or as a reference that GetValue resolves;
    /// requiresRefresh is set when the resolved dictionary holds a second key.
    /// </summary>
    private void CheckRequiresRefresh(AnnotationObject source)
    {
        PropertyBag3 entry = null;
        if (source.GetValue(StringResolver.Decode(-75619217)) is PropertyBag3)
        {
            entry = source.GetValue(StringResolver.Decode(-75619217)) as PropertyBag3;
        }
        else if (source.GetValue(StringResolver.Decode(-75619217)) is ValueReference)
        {
            entry = (source.GetValue(StringResolver.Decode(-75619217)) as ValueReference).GetValue() as PropertyBag3;
        }
        if (entry.ContainsKey2(StringResolver.Decode(-75619205)))
        {
            requiresRefresh = true;
        }
    }

    /// <summary>
    /// Both arguments are checked before anything is stored, so a null argument leaves the instance
    /// unchanged.
    /// </summary>
    private void LoadForm(PropertyBag3 form, DocumentWriter2 documentWriter)
    {
        if (form == null)
            throw new ArgumentNullException(StringResolver.Decode(-75570008));
        if (documentWriter == null)
            throw new ArgumentNullException(StringResolver.Decode(-75569991));

        // The properties must be set before CollectFields, which reads the top-level field array
        // from them.
        SetProperties(form);
        if (GetProperties().ContainsKey2(StringResolver.Decode(-75569468)))
        {
            useSettings = true;
        }
        CollectFields();

        if (GetProperties().ContainsKey2(StringResolver.Decode(-75619328)))
        {
            // The stored entry is resolved to an AnnotationItem and its IsHidden value becomes the
            // refresh flag through the base setter, so refreshing is not raised and nothing is
            // written back; IsInitialized records whether the key was present, and
            // HandleStateChanged writes the flag back only in that case.
            AnnotationItem item = writer.WriteObject(GetProperties().GetValue(StringResolver.Decode(-75619328))) as AnnotationItem;
            base.SetShouldRefresh(item.IsHidden());
            SetIsInitialized(true);
        }
        else
        {
            SetIsInitialized(false);
        }

        if (GetProperties().ContainsKey2(StringResolver.Decode(-75577840)))
        {
            // The base setter is used here as well, so loading a stored target neither raises
            // refreshing nor rewrites the key.
            NumericValue target = writer.WriteObject(GetProperties().GetValue(StringResolver.Decode(-75577840))) as NumericValue;
            base.SetCurrentTarget((FieldKind2)target.IntValue());
        }
        if (GetProperties().ContainsKey2(StringResolver.Decode(-75577821)))
        {
            // Unlike the two entries above, the symbol table goes through the overriding setter,
            // which also raises refreshing and writes the cache back under the same key before the
            // base setter stores it again.
            ImageResourceCache symbols = new ImageResourceCache(writer.WriteObject(GetProperties().GetValue(StringResolver.Decode(-75577821))) as PropertyBag3);
            SetSymbolTable(symbols);
            base.SetSymbolTable(symbols);
        }
    }

    /// <summary>
    /// Walks the top-level field array and every nested kids array depth-first, with a stack of
    /// (array, index) cursors in place of recursion. An entry with no kids is a leaf and is added
    /// once; an entry with kids that lacks the type key, or whose first kid passes HasChildFields,
    /// is descended into; any other entry with kids is added as a whole. Example: top-level [A, B],
    /// where A lacks the type key and has kids [A1, A2] that are leaves: A is pushed, A1 and A2 are
    /// added, the cursor is popped at index 1 and B is added, giving A1, A2, B.
    /// </summary>
    private void CollectFields()
    {
        ObjectArray2 current = null;
        if (GetProperties().ContainsKey2(StringResolver.Decode(-75577849)))
        {
            current = writer.WriteObject(GetProperties().GetValue(StringResolver.Decode(-75577849))) as ObjectArray2;
        }

        int index = 0;
        Stack<ArrayCursor> stack = new Stack<ArrayCursor>();
        while (current != null)
        {
            while (index < current.GetCount())
            {
                PropertyBag3 field = writer.WriteObject(current[index]) as PropertyBag3;
                ObjectArray2 kids = null;
                if (field != null && field.ContainsKey2(StringResolver.Decode(-75619268)))
                {
                    kids = writer.WriteObject(field.GetValue(StringResolver.Decode(-75619268))) as ObjectArray2;
                }

                if (kids == null)
                {
                    if (field != null && !pendingObjects.Contains(field))
                        pendingObjects.Add(field);
                }
                else if (!field.ContainsKey2(StringResolver.Decode(-75618882)) || HasChildFields(kids))
                {
                    // Remembers where to resume in the parent array once the kids are done.
                    stack.Push(new ArrayCursor(current, index));
                    SetLocked(true);
                    // Set to -1 because the index++ below runs before the next pass, so the walk
                    // of the kids starts at element 0.
                    index = -1;
                    current = kids;
                }
                else
                {
                    pendingObjects.Add(field);
                }
                index++;
            }

            // An empty stack means the top-level array is finished.
            if (stack.Count == 0)
                break;

            ArrayCursor cursor = stack.Pop();
            current = cursor.mhg();
            // Resumes at the element after the one whose kids were just walked.
            index = cursor.mhh() + 1;
        }
    }

    /// <summary>
    /// Looks only at the first kid: the result is true when that kid has a certain key whose name
    /// value differs from a fixed name; an empty kids array, or a first kid without the key, gives
    /// false.
    /// </summary>
    private bool HasChildFields(ObjectArray2 kids)
    {
        bool result = false;
        if (kids.GetCount() >= 1)
        {
            PropertyBag3 first = writer.WriteObject(kids[0]) as PropertyBag3;
            if (first.ContainsKey2(StringResolver.Decode(-75527467)))
            {
                if ((writer.WriteObject(first.GetValue(StringResolver.Decode(-75527467))) as PdfName).GetName() != StringResolver.Decode(-75578022))
                    result = true;
            }
        }
        return result;
    }

    #endregion

    #region (Export)

    /// <summary>
    /// Exports the fields values to the specified file with the specified format.
    /// </summary>
    public void ExportToFile(string path, ExportFormat2 format, string fileName)
    {
        // FileMode.Create makes a new file or truncates an existing one, FileShare.None keeps
        // others out while writing, and the using block closes the file even when an exporter
        // throws.
        using (FileStream stream = new FileStream(path, FileMode.Create, FileAccess.Write, FileShare.None))
        {
            ExportToStream(stream, format, fileName);
        }
    }

    /// <summary>
    /// Exports the fields values to the specified stream with the specified format.
    /// </summary>
    public void ExportToStream(Stream stream, ExportFormat2 format, string fileName)
    {
        // The checks are independent ifs, but each format matches only one of them; any other
        // value writes nothing. Xml gives the element tree from WriteXfdf, XFdf goes through
        // DocumentExporter, and fileName is used only by Fdf and XFdf.
        if (format == ExportFormat2.Xml)
            WriteXfdf(stream);
        if (format == ExportFormat2.Fdf)
            WriteFdf(stream, fileName);
        if (format == ExportFormat2.XFdf)
            WriteXfdfDocument(stream, fileName);
        if (format == ExportFormat2.Json)
            WriteJson(stream);
    }

    /// <summary>
    /// For each enabled field the type name is looked up through FindAttributeOrFallback with the
    /// field's Resolver, and one of three branches chooses how the value is exported; fields of any
    /// other type, or with no usable value, are left out of the document.
    /// </summary>
    private void WriteXfdfDocument(Stream stream, string fileName)
    {
        DocumentExporter exporter = new DocumentExporter(fileName);
        for (int i = 0; i < GetFields().GetCount(); i++)
        {
            DocumentNode2 field = (DocumentNode2)GetFields()[i];
            if (!field.IsEnabled())
                continue;

            string type = (DocumentNode2.FindAttributeOrFallback(field.GetProperties(), field.Resolver(), StringResolver.Decode(-75618882), true) as PdfName).GetName();
            if (type == StringResolver.Decode(-75525652))
            {
                TextValue text = DocumentNode2.FindAttributeOrFallback(field.GetProperties(), field.Resolver(), StringResolver.Decode(-75685825), true) as TextValue;
                if (text != null)
                    exporter.AddProperty(field.GetName(), text.acky());
            }
            else if (type == StringResolver.Decode(-75578323))
            {
                // The exact-type test matches ContainerItem itself and not subclasses; such a
                // field may hold an array of values, which is exported whole, and otherwise falls
                // back to a single text value.
                if (field.GetType() == typeof(ContainerItem))
                {
                    ObjectArray2 values = DocumentNode2.FindAttributeOrFallback(field.GetProperties(), field.Resolver(), StringResolver.Decode(-75685825), true) as ObjectArray2;
                    if (values != null)
                    {
                        exporter.AddProperty(field.GetName(), values);
                    }
                    else
                    {
                        TextValue text = DocumentNode2.FindAttributeOrFallback(field.GetProperties(), field.Resolver(), StringResolver.Decode(-75685825), true) as TextValue;
                        if (text != null)
                            exporter.AddProperty(field.GetName(), text.acky());
                    }
                }
                else
                {
                    // Other fields of this type export a name value as its bare name, falling back
                    // to a text value when the value is not a name.
                    PdfName name = DocumentNode2.FindAttributeOrFallback(field.GetProperties(), field.Resolver(), StringResolver.Decode(-75685825), true) as PdfName;
                    if (name != (PdfName)null)
                    {
                        exporter.AddProperty(field.GetName(), name.GetName());
                    }
                    else
                    {
                        TextValue text = DocumentNode2.FindAttributeOrFallback(field.GetProperties(), field.Resolver(), StringResolver.Decode(-75685825), true) as TextValue;
                        if (text != null)
                            exporter.AddProperty(field.GetName(), text.acky());
                    }
                }
            }
            else if (type == StringResolver.Decode(-75577211))
            {
                // A stored value is exported through GetDisplayText; an empty display text still
                // produces a fixed placeholder for ChoiceField and ListBinding but nothing for
                // other fields. With no value, a ChoiceField exports its fallback text and any
                // other field exports the state name from the dictionary returned by ResolveNode,
                // if it has one.
                PdfObject2 value = DocumentNode2.FindAttributeOrFallback(field.GetProperties(), field.Resolver(), StringResolver.Decode(-75685825), true);
                if (value != null)
                {
                    string display = field.GetDisplayText(field, value);
                    if (!string.IsNullOrEmpty(display))
                        exporter.AddProperty(field.GetName(), display);
                    else if (field is ChoiceField || field is ListBinding)
                        exporter.AddProperty(field.GetName(), StringResolver.Decode(-75576586));
                }
                else if (field is ChoiceField)
                {
                    exporter.AddProperty(field.GetName(), field.GetFallbackText(field));
                }
                else
                {
                    PropertyBag3 resolved = field.ResolveNode(field.GetProperties(), field.Resolver());
                    if (resolved != null)
                    {
                        PdfName state = resolved.GetValue(StringResolver.Decode(-75564402)) as PdfName;
                        if (state != (PdfName)null)
                            exporter.AddProperty(field.GetName(), state.GetName());
                    }
                }
            }
        }
        // The exporter gathers every property first and writes the whole document to the stream in
        // one call at the end.
        exporter.WriteDocument(stream);
    }

    internal ItemNode2 FindSettingsEntry(string path)
    {
        // GetSettings creates the settings on first use, so this lookup never runs on a null
        // instance.
        return GetSettings().FindByPathOrDefault(path);
    }

    /// <summary>
    /// Writes a fixed header, then lets each enabled field write its own objects, then a trailer.
    /// The trailer is assembled from format strings filled with the final object number, the file
    /// name bytes, the ReferenceId of each enabled field that has one, and the final number plus
    /// one, so it can only be built after the field loop. Every piece passes through TextValue with
    /// ASCII set and the same named encoding before its bytes are written.
    /// </summary>
    private void WriteFdf(Stream stream, string fileName)
    {
        TextValue header = new TextValue(StringResolver.Decode(-75569996));
        header.ackz(TextValue.TextEncoding.ASCII);
        byte[] bytes = Encoding.GetEncoding(StringResolver.Decode(-75627760)).GetBytes(header.acky());
        stream.Write(bytes, 0, bytes.Length);

        //Fields section
        int objectNumber = 1;
        for (int i = 0; i < GetFields().GetCount(); i++)
        {
            DocumentNode2 field = (DocumentNode2)GetFields()[i];
            if (field.IsEnabled())
            {
                // objectNumber is passed by ref so each field carries on from where the previous
                // one stopped; example: if the fields leave it at 4, the trailer formats receive 4
                // and 5.
                field.WriteBinary(stream, ref objectNumber);
            }
        }

        StringBuilder trailer = new StringBuilder();
        TextValue name = new TextValue(fileName);
        name.ackz(TextValue.TextEncoding.ASCII);
        bytes = Encoding.GetEncoding(StringResolver.Decode(-75627760)).GetBytes(name.acky());
        trailer.AppendFormat(StringResolver.Decode(-75570108), objectNumber, TextValue.acla(bytes));
        for (int j = 0; j < GetFields().GetCount(); j++)
        {
            DocumentNode2 field = (DocumentNode2)GetFields()[j];
            // A ReferenceId of zero leaves the field out of the trailer's list even though its
            // objects were written above.
            if (field.IsEnabled() && field.ReferenceId != 0)
            {
                trailer.AppendFormat(StringResolver.Decode(-75577995), field.ReferenceId);
            }
        }

        trailer.Append(StringResolver.Decode(-75578108));
        trailer.AppendFormat(StringResolver.Decode(-75570055), objectNumber + 1, objectNumber);
        trailer.AppendFormat(StringResolver.Decode(-75570142), objectNumber + 1);

        TextValue trailerText = new TextValue(trailer.ToString());
        trailerText.ackz(TextValue.TextEncoding.ASCII);
        bytes = Encoding.GetEncoding(StringResolver.Decode(-75627760)).GetBytes(trailerText.acky());
        stream.Write(bytes, 0, bytes.Length);

        stream.Flush();
    }

    //xml
    internal void WriteXfdf(Stream stream)
    {
        // new UTF8Encoding() writes no byte order mark; the root element takes its name from the
        // same key that holds the top-level field array, and each enabled field writes its own
        // elements inside it.
        XmlTextWriter textWriter = new XmlTextWriter(stream, new UTF8Encoding());
        textWriter.Formatting = Formatting.Indented;
        textWriter.WriteStartDocument();
        textWriter.WriteStartElement(StringResolver.Decode(-75577849), string.Empty);
        for (int i = 0; i < GetFields().GetCount(); i++)
        {
            DocumentNode2 field = (DocumentNode2)GetFields()[i];
            if (field.IsEnabled())
            {
                field.WriteXml(textWriter);
            }
        }
        textWriter.WriteEndElement();
        // Flush pushes the buffered XML into the stream, which is left open for the caller because
        // the writer is never closed.
        textWriter.Flush();
    }

    /// <summary>
    /// Chooses values with the same type branches as WriteXfdfDocument, without the ContainerItem
    /// array case, and skips fields with no type name. Dictionary.Add throws ArgumentException if
    /// two enabled fields share a name. The values are then written as a delimited list of key and
    /// value pairs that ReadFdfStream parses back.
    /// </summary>
    internal void WriteJson(Stream stream)
    {
        Dictionary<string, string> values = new Dictionary<string, string>();
        for (int i = 0; i < GetFields().GetCount(); i++)
        {
            DocumentNode2 field = (DocumentNode2)GetFields()[i];
            if (!field.IsEnabled())
                continue;

            PdfName typeName = DocumentNode2.FindAttributeOrFallback(field.GetProperties(), field.Resolver(), StringResolver.Decode(-75618882), true) as PdfName;
            if (!(typeName != (PdfName)null))
                continue;

            string type = typeName.GetName();
            if (type == StringResolver.Decode(-75525652))
            {
                TextValue text = DocumentNode2.FindAttributeOrFallback(field.GetProperties(), field.Resolver(), StringResolver.Decode(-75685825), true) as TextValue;
                if (text != null)
                    values.Add(field.GetName(), text.acky());
            }
            else if (type == StringResolver.Decode(-75578323))
            {
                if (field.GetType() == typeof(ContainerItem))
                {
                    TextValue text = DocumentNode2.FindAttributeOrFallback(field.GetProperties(), field.Resolver(), StringResolver.Decode(-75685825), true) as TextValue;
                    if (text != null)
                        values.Add(field.GetName(), text.acky());
                }
                else
                {
                    PdfName name = DocumentNode2.FindAttributeOrFallback(field.GetProperties(), field.Resolver(), StringResolver.Decode(-75685825), true) as PdfName;
                    if (name != (PdfName)null)
                    {
                        values.Add(field.GetName(), name.GetName());
                    }
                    else
                    {
                        TextValue text = DocumentNode2.FindAttributeOrFallback(field.GetProperties(), field.Resolver(), StringResolver.Decode(-75685825), true) as TextValue;
                        if (text != null)
                            values.Add(field.GetName(), text.acky());
                    }
                }
            }
            else if (type == StringResolver.Decode(-75577211))
            {
                PdfObject2 value = DocumentNode2.FindAttributeOrFallback(field.GetProperties(), field.Resolver(), StringResolver.Decode(-75685825), true);
                if (value != null)
                {
                    string display = field.GetDisplayText(field, value);
                    if (!string.IsNullOrEmpty(display))
                        values.Add(field.GetName(), display);
                    else if (field is ChoiceField || field is ListBinding)
                        values.Add(field.GetName(), StringResolver.Decode(-75576586));
                }
                else if (field is ChoiceField)
                {
                    values.Add(field.GetName(), field.GetFallbackText(field));
                }
                else
                {
                    PropertyBag3 resolved = field.ResolveNode(field.GetProperties(), field.Resolver());
                    if (resolved != null)
                    {
                        PdfName state = resolved.GetValue(StringResolver.Decode(-75564402)) as PdfName;
                        if (state != (PdfName)null)
                            values.Add(field.GetName(), state.GetName());
                    }
                }
            }
        }

        // An opening token comes first; each pair then has its key and value passed through
        // XmlConvert.EncodeName, which turns characters not allowed in XML names into _xHHHH_
        // escapes, so a space becomes _x0020_ and ReadFdfStream reverses this with DecodeName.
        byte[] bytes = Encoding.GetEncoding(StringResolver.Decode(-75569725)).GetBytes(StringResolver.Decode(-75684643));
        stream.Write(bytes, 0, bytes.Length);

        int count = 0;
        foreach (KeyValuePair<string, string> item in values)
        {
            string line = string.Concat(new string[]
            {
                StringResolver.Decode(-75673161),
                XmlConvert.EncodeName(Convert.ToString(item.Key)),
                StringResolver.Decode(-75569697),
                XmlConvert.EncodeName(Convert.ToString(item.Value)),
                StringResolver.Decode(-75673161)
            });
            // Every pair after the first is prefixed with a separator, so there is none before the
            // first pair or after the last.
            if (count > 0)
                line = string.Concat(StringResolver.Decode(-75670775), line);
            bytes = Encoding.GetEncoding(StringResolver.Decode(-75569725)).GetBytes(line);
            stream.Write(bytes, 0, bytes.Length);
            count++;
        }

        // The closing token is written last, in the same named encoding; the stream is neither
        // flushed nor closed here.
        bytes = Encoding.GetEncoding(StringResolver.Decode(-75569725)).GetBytes(StringResolver.Decode(-75684635));
        stream.Write(bytes, 0, bytes.Length);
    }

    /// <summary>
    /// Checks the format of the specified name.
    /// </summary>
    internal void ValidateFieldName(string name)
    {
        // Throws a plain Exception when the name starts with either of two prefixes or its first
        // character is neither a letter nor a digit; an empty name throws IndexOutOfRangeException
        // at name[0] and null throws NullReferenceException.
        if (name.StartsWith(StringResolver.Decode(-75624386)))
            throw new Exception(StringResolver.Decode(-75569707));
        if (name.StartsWith(StringResolver.Decode(-75684051)))
            throw new Exception(StringResolver.Decode(-75569787));
        if (!char.IsLetter(name[0]) && !char.IsNumber(name[0]))
            throw new Exception(StringResolver.Decode(-75569787));
    }

    #endregion

    #region (State)

    /// <summary>
    /// Runs when the document-level dictionary reports a change. If a current target is set, an
    /// inactive state clears the refresh flag and the flag is copied into the properties when the
    /// key exists there. Each field is then either removed, reloaded or has its read-only state
    /// updated, and an empty field list clears the whole form dictionary.
    /// </summary>
    internal override void HandleStateChanged(object sender, ContextEventArgs2 args)
    {
        if (base.GetCurrentTarget() != default(FieldKind2))
        {
            if (!GetIsActive())
                SetShouldRefresh(false);
            if (GetProperties().ContainsKey2(StringResolver.Decode(-75619328)))
                GetProperties().SetBool(StringResolver.Decode(-75619328), GetShouldRefresh());
        }

        for (int i = 0; i < GetFields().GetCount(); i++)
        {
            DocumentNode2 widget = GetFields()[i] as DocumentNode2;

            // A widget that allows loading and still carries a certain key has that key removed
            // and is reloaded through OnLoaded.
            if (widget != null && widget.GetAllowsLoad() && widget.GetProperties().ContainsKey2(StringResolver.Decode(-75519770)))
            {
                widget.GetProperties().Remove(StringResolver.Decode(-75519770));
                widget.OnLoaded();
            }

            if (widget != null)
            {
                // flags stays 0 when the widget has no flags entry, so only an explicit stored
                // value of 6 keeps a widget that allows saving in the list.
                int flags = 0;
                PropertyBag3 properties = widget.GetProperties();
                if (properties.ContainsKey2(StringResolver.Decode(-75684969)))
                {
                    flags = (properties.GetValue(StringResolver.Decode(-75684969)) as NumericValue).IntValue();
                }
                if (widget.GetProperties().ContainsKey2(StringResolver.Decode(-75619268)))
                {
                    GetDocument().WriteObject(widget.GetProperties().GetValue(StringResolver.Decode(-75619268)));
                }

                // Removing at i and then decrementing keeps the loop from skipping the next field;
                // example: with [X, Y, Z], removing X at i = 0 sets i to -1, the loop moves it to
                // 0, and Y, now at index 0, is handled next.
                if (widget.GetAllowsSave() && flags != 6)
                {
                    widget.Initialize();
                    GetFields().Remove3(widget);
                    i--;
                }
                else if (widget.IsDirty3())
                {
                    widget.OnLoaded();
                }
            }
            else
            {
                // Fields that are not DocumentNode2 are either removed, when they allow saving, or
                // have their read-only state updated; the same i-- rule applies after removal.
                PropertyNode field = GetFields()[i];
                if (field.GetAllowsSave())
                {
                    GetFields().Remove3(field);
                    field.Initialize();
                    i--;
                }
                else
                {
                    field.UpdateReadOnly();
                }
            }
        }

        // With no fields left, the form dictionary is cleared and the refresh flag is not written
        // back.
        if (fields.GetCount() == 0)
        {
            GetProperties().Clear5();
            return;
        }
        // The flag is written only when the loaded form had the key, as recorded by LoadForm
        // through IsInitialized.
        if (GetIsInitialized())
            GetProperties().SetBool(StringResolver.Decode(-75619328), GetShouldRefresh());
    }

    /// <summary>
    /// Empties the field list, the inherited akws list, the pending objects and the form
    /// dictionary; the null checks cover the lazily created field list.
    /// </summary>
    internal override void ResetState()
    {
        if (fields != null)
            fields.Clear3();
        if (akws != null)
            akws.Clear();
        if (pendingObjects != null)
            pendingObjects.Clear();
        GetProperties().Clear5();
    }

    /// <summary>
    /// Removes a reference to the field's dictionary from the form's top-level array, then from its
    /// parent's kids: through the parent link when CollectFields found nesting, otherwise by
    /// scanning the kids of every top-level entry. The array is stored back under the same key, and
    /// a DocumentNode2 then has its widgets taken off their pages and its kids emptied.
    /// </summary>
    internal void AttachField(PropertyNode field)
    {
        if (fields != null && fields.GetCount() > 0)
        {
            //remove the field from the form's list
            PdfName key = new PdfName(StringResolver.Decode(-75577849));
            ObjectArray2 list = writer.WriteObject(GetProperties()[key]) as ObjectArray2;
            // A new ValueReference wrapping the field's dictionary is the item passed to every
            // Remove call below.
            ValueReference reference = new ValueReference((PdfObject2)field.GetProperties());
            list.Remove((PdfObject2)reference);
            list.MarkDirty();

            if (IsLocked() && field.GetProperties().GetEntries().ContainsKey(new PdfName(StringResolver.Decode(-75609455))))
            {
                ObjectArray2 kids = ((field.GetProperties().GetValue(StringResolver.Decode(-75609455)) as ValueReference).GetValue() as PropertyBag3)
                    .GetEntries()[new PdfName(StringResolver.Decode(-75619268))] as ObjectArray2;
                for (int j = 0; j < kids.GetCount(); j++)
                {
                    if ((kids[j] as ValueReference).Equals(reference))
                        kids.Remove((PdfObject2)reference);
                }
            }
            else
            {
                for (int i = 0; i < list.GetCount(); i++)
                {
                    PropertyBag3 item = GetDocument().WriteObject(list[i]) as PropertyBag3;
                    PdfName kidsKey = new PdfName(StringResolver.Decode(-75619268));
                    if (item.ContainsKey3(kidsKey))
                        (GetDocument().WriteObject(item[kidsKey]) as ObjectArray2).Remove((PdfObject2)reference);
                }
            }
            GetProperties().SetEntry(key, (PdfObject2)list);
        }

        if (field is DocumentNode2)
        {
            // LinkFieldToParents reads the field's kids, so it must run before ResetKids empties
            // them.
            LinkFieldToParents(field);
            ResetKids(field);
        }
    }

    /// <summary>
    /// Takes a field's widget annotations off their pages' annotation arrays. With kids, each kid
    /// is a widget whose page comes from the widget, then the field, then the object returned by
    /// hyn(). Without kids the field is itself the widget and is found through its own page entry.
    /// Pages that do not resolve to a dictionary, or that have no annotation array, are skipped;
    /// changed arrays are marked dirty and stored back.
    /// </summary>
    internal void LinkFieldToParents(PropertyNode field)
    {
        PropertyBag3 properties = field.GetProperties();
        PdfName kidsKey = new PdfName(StringResolver.Decode(-75619268));
        PdfName annotsKey = new PdfName(StringResolver.Decode(-75575491));
        PdfName pageKey = new PdfName(StringResolver.Decode(-75685735));

        if (properties.ContainsKey3(kidsKey))
        {
            ObjectArray2 kids = GetDocument().WriteObject(properties[kidsKey]) as ObjectArray2;
            int count = kids.GetCount();
            for (int i = 0; i < count; i++)
            {
                ValueReference kid = kids[i] as ValueReference;
                PropertyBag3 widget = GetDocument().WriteObject((PdfObject2)kid) as PropertyBag3;
                IKey page = null;
                if (widget.ContainsKey3(pageKey))
                    page = GetDocument().GetReference(widget[pageKey]);
                else if (properties.ContainsKey3(pageKey))
                    page = GetDocument().GetReference(properties[pageKey]);
                else if (field.__nbd3c38190abe05eacd06bcb7() != null)
                    page = GetDocument().GetReference((PdfObject2)field.__nbd3c38190abe05eacd06bcb7().hyn());

                PropertyBag3 pageObject = GetDocument().WriteObject((PdfObject2)page) as PropertyBag3;
                if (pageObject != null && pageObject.ContainsKey3(annotsKey))
                {
                    ObjectArray2 annots = GetDocument().WriteObject(pageObject[annotsKey]) as ObjectArray2;
                    annots.Remove((PdfObject2)kid);
                    annots.MarkDirty();
                    pageObject.SetEntry(annotsKey, (PdfObject2)annots);
                }
            }
            return;
        }

        IKey fieldPage = null;
        if (properties.ContainsKey3(pageKey))
            fieldPage = GetDocument().GetReference(properties[pageKey]);
        else if (field.__nbd3c38190abe05eacd06bcb7() != null)
            fieldPage = GetDocument().GetReference((PdfObject2)field.__nbd3c38190abe05eacd06bcb7().hyn());

        PropertyBag3 fieldPageObject = GetDocument().WriteObject((PdfObject2)fieldPage) as PropertyBag3;
        if (fieldPageObject != null && fieldPageObject.ContainsKey3(annotsKey))
        {
            ObjectArray2 annots = GetDocument().WriteObject(fieldPageObject[annotsKey]) as ObjectArray2;
            annots.Remove((PdfObject2)new ValueReference((PdfObject2)properties));
            annots.MarkDirty();
            fieldPageObject.SetEntry(annotsKey, (PdfObject2)annots);
        }
    }

    /// <summary>
    /// The kids array is emptied in place and stored again, so the field keeps an empty kids entry
    /// instead of losing the key.
    /// </summary>
    internal void ResetKids(PropertyNode field)
    {
        PropertyBag3 properties = field.GetProperties();
        PdfName kidsKey = new PdfName(StringResolver.Decode(-75619268));
        if (properties.ContainsKey3(kidsKey))
        {
            ObjectArray2 kids = writer.WriteObject(properties[kidsKey]) as ObjectArray2;
            kids.Clear();
            properties.SetEntry(kidsKey, (PdfObject2)kids);
        }
    }

    /// <summary>
    /// Appends a counter to the requested name until the result matches no field name exactly and
    /// case-sensitively. Example: with Text and Text0 taken, Text1 is returned. The counter is
    /// always appended to the original name, so names do not grow as Text01.
    /// </summary>
    internal override string MakeUniqueName(string name)
    {
        List<string> names = new List<string>();
        for (int i = 0; i < GetFields().GetCount(); i++)
        {
            names.Add(GetFields()[i].GetName());
        }
        string result = name;

        int counter = 0;
        while (names.IndexOf(result) != -1)
        {
            result = string.Concat(name, counter.ToString());
            counter++;
        }

        return result;
    }

    #endregion

    #region Load/Export methods

    /// <summary>
    /// Reads values from the file at path through LoadFile and applies them, stopping at the first
    /// error; the result of LoadFile is discarded.
    /// </summary>
    public void ExportToPath(string path, ExportFormat2 format)
    {
        LoadFile(path, format, false);
    }

    /// <summary>
    /// Wraps the bytes in a MemoryStream that is disposed afterwards and applies them through
    /// LoadStream with continueOnError false.
    /// </summary>
    public void ExportToBytes(byte[] bytes, ExportFormat2 format)
    {
        if (bytes == null)
            throw new ArgumentNullException(StringResolver.Decode(-75569851));
        using (MemoryStream stream = new MemoryStream(bytes))
        {
            LoadStream(stream, format, false);
        }
    }

    /// <summary>
    /// Loads the fields values from the specified file with the specified format.
    /// </summary>
    public FailureInfo[] ImportFile(string path, ExportFormat2 format, bool continueOnError)
    {
        // Only Xml and Fdf are read; any other format returns null without touching the file's
        // contents.
        return LoadFile(path, format, continueOnError);
    }

    /// <summary>
    /// Loads the fields values from the specified array of bytes with the specified format.
    /// </summary>
    public FailureInfo[] ImportBytes(byte[] bytes, ExportFormat2 format, bool continueOnError)
    {
        if (bytes == null)
            throw new ArgumentNullException(StringResolver.Decode(-75569840));
        // The result is whatever LoadStream returns: failure details for Xml when continueOnError
        // is true and something failed, null otherwise.
        MemoryStream stream = new MemoryStream(bytes);
        return LoadStream(stream, format, continueOnError);
    }

    private FailureInfo[] LoadFile(string path, ExportFormat2 format, bool continueOnError)
    {
        // The file is opened for reading with shared read access and closed by the using block
        // after parsing.
        using (FileStream stream = new FileStream(path, FileMode.Open, FileAccess.Read, FileShare.Read))
        {
            return LoadStream(stream, format, continueOnError);
        }
    }

    /// <summary>
    /// Xml goes to ImportXml and Fdf to ParseFdfStream; XFdf, Json and any other value return null
    /// without reading the stream.
    /// </summary>
    private FailureInfo[] LoadStream(Stream stream, ExportFormat2 format, bool continueOnError)
    {
        if (format == ExportFormat2.Xml)
            return ImportXml(stream, continueOnError);
        if (format == ExportFormat2.Fdf)
            return ParseFdfStream(stream, continueOnError);
        return null;
    }

    #endregion

    #region (Import)

    public void LoadFdfFile(string path)
    {
        // ReadFdfStream disposes the stream once it has applied the values, which closes the file.
        FileStream stream = new FileStream(path, FileMode.Open, FileAccess.Read, FileShare.Read);
        ReadFdfStream(stream);
    }

    public void ReadFdfBytes(byte[] bytes)
    {
        if (bytes == null)
            throw new ArgumentNullException(StringResolver.Decode(-75569809));
        MemoryStream stream = new MemoryStream(bytes);
        ReadFdfStream(stream);
    }

    /// <summary>
    /// Parses the key and value list that WriteJson writes. The four tokens WriteJson uses as
    /// punctuation are skipped; any other token is taken as a name, the reader then moves past a
    /// separator and a delimiter, and the next token is the value. All pairs are collected before
    /// any is applied, so a failure while parsing leaves every field unchanged. A null stream does
    /// nothing.
    /// </summary>
    public void ReadFdfStream(Stream stream)
    {
        if (stream != null)
        {
            string name = null, value = null;
            Dictionary<string, string> values = new Dictionary<string, string>();

            SeekableStreamReader reader = new SeekableStreamReader(stream);
            // The first token is read only to test whether the stream has any content, then the
            // position is reset so the loop reads from the start.
            string token = reader.ReadSpecialToken();
            reader.SetPosition(0L);

            while (token != null && token != string.Empty)
            {
                if (token != StringResolver.Decode(-75684643) && token != StringResolver.Decode(-75684635) &&
                    token != StringResolver.Decode(-75673161) && token != StringResolver.Decode(-75670775))
                {
                    name = token;
                    do
                    {
                        token = reader.ReadSpecialToken();
                    } while (token != StringResolver.Decode(-75686886));
                    do
                    {
                        token = reader.ReadSpecialToken();
                    } while (token != StringResolver.Decode(-75673161));
                    token = reader.ReadSpecialToken();
                    value = token;
                }
                if (name != null && value != null)
                {
                    // DecodeName reverses the EncodeName escapes from WriteJson; Dictionary.Add
                    // throws if the same name appears twice.
                    values.Add(XmlConvert.DecodeName(name), XmlConvert.DecodeName(value));
                    name = null; value = null;
                }
                token = reader.ReadSpecialToken();
            }

            foreach (KeyValuePair<string, string> item in values)
            {
                ((DocumentNode2)GetFields().GetFieldByName(item.Key)).ApplyValue(item.Value);
            }
            // The stream is disposed here even when the caller supplied it.
            stream.Dispose();
        }
    }

    public void LoadFdfStream(Stream stream)
    {
        ParseFdfStream(stream, false);
    }

    public void ParseFdfBytes(byte[] bytes)
    {
        if (bytes == null)
            throw new ArgumentNullException(StringResolver.Decode(-75569798));
        MemoryStream stream = new MemoryStream(bytes);
        ParseFdfStream(stream, false);
    }

    /// <summary>
    /// Checks an optional header first: if the first token starts with one prefix, the next must
    /// start with another or an Exception is thrown. Tokens are then matched case-insensitively
    /// against a name key and a value key, filling a Hashtable whose values are strings or string
    /// arrays. After parsing, each value goes to the field of that name and names with no matching
    /// field are skipped. With continueOnError false the first error from ApplyValue is rethrown,
    /// otherwise it is skipped; the method returns null.
    /// </summary>
    public FailureInfo[] ParseFdfStream(Stream stream, bool continueOnError)
    {
        SeekableStreamReader reader = new SeekableStreamReader(stream);
        reader.SetPosition(0L);
        string token = reader.ReadToken();
        if (token.StartsWith(StringResolver.Decode(-75684130)))
        {
            token = reader.ReadToken();
            if (!token.StartsWith(StringResolver.Decode(-75569807)))
                throw new Exception(StringResolver.Decode(-75569908));
        }

        Hashtable values = new Hashtable();
        string name = string.Empty;
        token = reader.ReadToken();
        while (token != null && token != string.Empty)
        {
            if (token.ToUpper() == StringResolver.Decode(-75685771))
                name = ReadFieldName(reader, out token);
            // name keeps its last value until the next name key, so a value with no preceding name
            // key is stored under the previous name, or under the empty string at the start.
            if (token.ToUpper() == StringResolver.Decode(-75685825))
                ReadFieldValue(reader, token, name, values);
            token = reader.ReadToken();
        }

        DocumentNode2 field = null;
        foreach (DictionaryEntry item in values)
        {
            try
            {
                string key = item.Key.ToString();
                field = (DocumentNode2)GetFields().GetFieldByName(key);
                if (field != null)
                    field.ApplyValue(item.Value);
            }
            catch
            {
                if (!continueOnError)
                    throw;
            }
        }
        return null;
    }

    /// <summary>
    /// Reads the token after the name key. If it opens a string, the following token, unless it is
    /// the closing token, is decoded through aclc and acky and becomes the name. Otherwise the
    /// token after that one starts the name, and later tokens up to a terminator token are
    /// appended, each preceded by a fixed separator; token is then left holding the terminator.
    /// </summary>
    private string ReadFieldName(SeekableStreamReader reader, out string token)
    {
        string result = string.Empty;
        token = reader.ReadToken();
        if (!string.IsNullOrEmpty(token))
        {
            if (token == StringResolver.Decode(-75684075))
            {
                token = reader.ReadToken();
                if (!string.IsNullOrEmpty(token) && token != StringResolver.Decode(-75684059))
                {
                    TextValue text = new TextValue();
                    byte[] bytes = text.aclc(token);
                    token = TextValue.acky(bytes);
                    result = token;
                }
            }
            else
            {
                token = reader.ReadToken();
                if (!string.IsNullOrEmpty(token))
                {
                    string part = StringResolver.Decode(-75665965);
                    while (part != StringResolver.Decode(-75670783))
                    {
                        part = reader.ReadToken();
                        if (!string.IsNullOrEmpty(part) && part != StringResolver.Decode(-75670783))
                            token = token + StringResolver.Decode(-75665965) + part;
                    }
                    result = token;
                    token = part;
                }
            }
        }
        return result;
    }

    /// <summary>
    /// Reads the token after the value key. An array-opening token leads to repeated ReadValue
    /// calls until the array-closing token, and the items are stored as a string array only when
    /// the name has no value yet and at least one item was read; any other token is read as a
    /// single value.
    /// </summary>
    private void ReadFieldValue(SeekableStreamReader reader, string token, string name, Hashtable values)
    {
        token = reader.ReadToken();
        if (!string.IsNullOrEmpty(token))
        {
            if (token == StringResolver.Decode(-75684667))
            {
                token = reader.ReadToken();
                if (!string.IsNullOrEmpty(token))
                {
                    List<string> items = new List<string>();
                    while (token != StringResolver.Decode(-75684651))
                    {
                        token = ReadValue(reader, token, true, values, name, items);
                    }
                    if (!values.ContainsKey(name) && items.Count > 0)
                    {
                        // Because both this check and ReadValue skip names that already hold a
                        // value, the first value read for a name wins and later ones are dropped.
                        values.Add(name, items.ToArray());
                    }
                }
            }
            else
            {
                ReadValue(reader, token, false, values, name, null);
            }
        }
    }

    /// <summary>
    /// Returns the last token it read, so the array loop in ReadFieldValue can test it for the
    /// closing token. A string-opening token yields one decoded value; any other start joins
    /// consecutive tokens with the fixed separator until a closing or terminator token, into items
    /// for arrays or directly into values otherwise.
    /// </summary>
    private string ReadValue(SeekableStreamReader reader, string token, bool isArray, Hashtable values, string name, List<string> items)
    {
        if (token == StringResolver.Decode(-75684075))
        {
            token = reader.ReadToken();
            if (!string.IsNullOrEmpty(token) && token != StringResolver.Decode(-75684059))
            {
                TextValue text = new TextValue();
                token = TextValue.acky(text.aclc(token));
                if (isArray)
                    items.Add(token);
                else if (!values.ContainsKey(name))
                    values.Add(name, token);
            }
        }
        else if (isArray)
        {
            while (token != StringResolver.Decode(-75684059) && token != StringResolver.Decode(-75670783) && token != StringResolver.Decode(-75684651))
            {
                if (!string.IsNullOrEmpty(token))
                {
                    if (token == StringResolver.Decode(-75671065) || token != StringResolver.Decode(-75670783))
                    {
                        token = reader.ReadToken();
                        if (!string.IsNullOrEmpty(token))
                        {
                            if (token != StringResolver.Decode(-75684059) && token != StringResolver.Decode(-75670783))
                            {
                                string part = StringResolver.Decode(-75665965);
                                while (part != StringResolver.Decode(-75670783) && part != StringResolver.Decode(-75684059))
                                {
                                    part = reader.ReadToken();
                                    if (!string.IsNullOrEmpty(part))
                                    {
                                        if (part != StringResolver.Decode(-75684059) && part != StringResolver.Decode(-75670783) && part != StringResolver.Decode(-75671065))
                                            token = token + StringResolver.Decode(-75665965) + part;
                                    }
                                }
                                items.Add(token);
                            }
                        }
                    }
                }
                token = reader.ReadToken();
            }
        }
        else
        {
            while (token != StringResolver.Decode(-75684059) && token != StringResolver.Decode(-75670783))
            {
                if (!string.IsNullOrEmpty(token))
                {
                    if (token == StringResolver.Decode(-75671065) || token != StringResolver.Decode(-75670783))
                    {
                        token = reader.ReadToken();
                        if (!string.IsNullOrEmpty(token) && token != StringResolver.Decode(-75684059) && token != StringResolver.Decode(-75670783))
                        {
                            string part = StringResolver.Decode(-75665965);
                            while (part != StringResolver.Decode(-75670783) && part != StringResolver.Decode(-75684059))
                            {
                                part = reader.ReadToken();
                                if (!string.IsNullOrEmpty(part) && part != StringResolver.Decode(-75684059) && part != StringResolver.Decode(-75670783) && part != StringResolver.Decode(-75671065))
                                    token = token + StringResolver.Decode(-75665965) + part;
                            }
                            if (!values.ContainsKey(name))
                                values.Add(name, token);
                        }
                    }
                }
                token = reader.ReadToken();
            }
        }
        return token;
    }

    /// <summary>
    /// Builds a new dictionary with two fixed name entries and one of two fixed text entries chosen
    /// by value, stores it in the document-level dictionary under a key, replacing any earlier
    /// entry, and marks that dictionary dirty.
    /// </summary>
    public void BuildSampleEntry(bool value)
    {
        PropertyBag3 entry = new PropertyBag3();
        entry[StringResolver.Decode(-75527449)] = (PdfObject2)new PdfName(StringResolver.Decode(-75574825));
        entry[StringResolver.Decode(-75685778)] = (PdfObject2)new PdfName(StringResolver.Decode(-75577487));
        if (value)
            entry[StringResolver.Decode(-75577480)] = (PdfObject2)new TextValue(StringResolver.Decode(-75570465));
        else
            entry[StringResolver.Decode(-75577480)] = (PdfObject2)new TextValue(StringResolver.Decode(-75570446));
        GetDocument().GetDocument().apoe()[StringResolver.Decode(-75577292)] = (PdfObject2)entry;
        GetDocument().GetDocument().apoe().MarkDirty();
    }

    public bool IsValidName(string name)
    {
        // Regex.IsMatch throws ArgumentNullException for a null name; the pattern is a fixed
        // string.
        return Regex.IsMatch(name, StringResolver.Decode(-75570538));
    }

    //xml
    private FailureInfo[] ImportXml(Stream stream, bool continueOnError)
    {
        // Setting XmlResolver to null keeps the loader from fetching any external resource the
        // document refers to.
        XmlDocument document = new XmlDocument();
        document.XmlResolver = null;
        document.Load(stream);

        // The root element's local name is compared case-insensitively with a fixed name, and any
        // other root gives ArgumentException before any field is changed.
        if (document.DocumentElement.LocalName.ToUpper() != StringResolver.Decode(-75570499).ToUpper())
            throw new ArgumentException(StringResolver.Decode(-75570610));

        ArrayList failures = new ArrayList();
        ImportNodes(document.DocumentElement.ChildNodes, continueOnError, failures);
        // Failures are recorded only when continueOnError is true; if none were recorded the
        // result is null, not an empty array.
        if (failures.Count == 0)
            return null;
        return (FailureInfo[])failures.ToArray(typeof(FailureInfo));
    }

    /// <summary>
    /// Visits every node recursively. Each text node's field path is built by climbing its
    /// ancestors up to the first one named like the root and joining their local names with a
    /// separator, outermost first. Example: root, then person, then name, holding the text Ann,
    /// gives person, separator, name. The path is passed through DecodeName, and a path that
    /// matches no field is ignored.
    /// </summary>
    private void ImportNodes(XmlNodeList nodes, bool continueOnError, ArrayList failures)
    {
        for (int i = 0; i < nodes.Count; i++)
        {
            XmlText text = nodes[i] as XmlText;
            if (text != null)
            {
                string value = text.Data;
                XmlNode parent = text.ParentNode;
                string path = string.Empty;
                // The climb ends because the document element's name was already checked in
                // ImportXml, so every text node has such an ancestor.
                while (parent.LocalName.ToUpper() != StringResolver.Decode(-75570499).ToUpper())
                {
                    if (path.Length > 0)
                        path = string.Concat(StringResolver.Decode(-75678977), path);
                    path = string.Concat(parent.LocalName, path);
                    parent = parent.ParentNode;
                }

                DocumentNode2 field = null;
                try
                {
                    path = XmlConvert.DecodeName(path);
                    field = (DocumentNode2)GetFields().GetFieldByName(path);
                    if (field != null)
                        field.ApplyValue(value);
                }
                catch (Exception ex)
                {
                    if (!continueOnError)
                        throw;
                    // field is still null here when the lookup itself threw, so the recorded
                    // failure may carry no field.
                    failures.Add(new FailureInfo(field, ex));
                }
            }
            // Recursion covers every node; text nodes have no children, so the call returns at
            // once for them.
            if (nodes[i].ChildNodes != null)
                ImportNodes(nodes[i].ChildNodes, continueOnError, failures);
        }
    }

    //xfdf
    public void ReadXfdfFile(string path)
    {
        // Pairs the n-th name element with the n-th value element in document order; the name
        // comes from an attribute of the name element and the value from the value element's inner
        // text. The file stream is disposed after all values are applied.
        Stream stream = new FileStream(path, FileMode.Open);
        XmlDocument document = new XmlDocument();
        document.XmlResolver = null;
        document.Load(stream);

        XmlNodeList names = document.GetElementsByTagName(StringResolver.Decode(-75570566));
        XmlNodeList values = document.GetElementsByTagName(StringResolver.Decode(-75634055));

        string[] fieldNames = new string[names.Count];
        string[] fieldValues = new string[values.Count];

        for (int i = 0; i < names.Count; i++)
        {
            fieldNames[i] = names[i].Attributes[StringResolver.Decode(-75667581)].Value;
            DocumentNode2 field = (DocumentNode2)GetFields().GetFieldByName(fieldNames[i]);
            fieldValues[i] = values[i].InnerText;
            field.ApplyValue(fieldValues[i]);
        }
        stream.Dispose();
    }

    public void ReadXfdfBytes(byte[] bytes)
    {
        if (bytes == null)
            throw new ArgumentNullException(StringResolver.Decode(-75570570));
        MemoryStream stream = new MemoryStream(bytes);
        ReadXfdfStream(stream);
    }

    /// <summary>
    /// Works like ReadXfdfFile on a stream supplied by the caller, which is disposed at the end; a
    /// null stream does nothing.
    /// </summary>
    public void ReadXfdfStream(Stream stream)
    {
        if (stream != null)
        {
            XmlDocument document = new XmlDocument();
            document.XmlResolver = null;
            document.Load(stream);

            XmlNodeList names = document.GetElementsByTagName(StringResolver.Decode(-75570566));
            XmlNodeList values = document.GetElementsByTagName(StringResolver.Decode(-75634055));

            string[] fieldNames = new string[names.Count];
            string[] fieldValues = new string[values.Count];

            for (int i = 0; i < names.Count; i++)
            {
                fieldNames[i] = names[i].Attributes[StringResolver.Decode(-75667581)].Value;
                DocumentNode2 field = (DocumentNode2)GetFields().GetFieldByName(fieldNames[i]);
                fieldValues[i] = values[i].InnerText;
                field.ApplyValue(fieldValues[i]);
            }
            stream.Dispose();
        }
    }

    #endregion

    private sealed partial class ArrayCursor
    {
        /// <summary>
        /// Holds the array that CollectFields left and the index of the entry whose kids it
        /// descended into; on pop the walk resumes at index + 1.
        /// </summary>
        private int index;
        private ObjectArray2 array;

        internal ArrayCursor(ObjectArray2 array, int index)
        {
            this.array = array;
            this.index = index;
        }
    }
}
