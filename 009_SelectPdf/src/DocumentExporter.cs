/*
 * Writes an indented UTF-8 XML tree to a caller's stream, built either from the PropertyBag3
 * dictionaries of a PdfDocument3's serializable content elements or, when not grouped, from a
 * loose key/value property list. WriteDocumentFrom stores the document and calls WriteDocument,
 * which picks the elements and passes each to WriteElement. WriteDictionaryContent then turns
 * dictionary entries into attributes through WriteAttribute and ObjectToString, and turns selected
 * entries into child elements. Embedded dictionaries and streams become a separate inner XML
 * document, built by CreateContentsStream, WriteEntries, WriteNamedObject, WriteObject and
 * WriteStreamData, and stored base64-encoded. The document field is shared state that the grouped
 * branch and every stream copy read, so it must be set before those paths run.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Text;
using System.Xml;

/// <summary>
/// Configuration lives in fields set by SetIsGrouped, SetItems, AddProperty and WriteDocumentFrom;
/// WriteDocument only reads them, so one instance can be written again with the same settings.
/// </summary>
internal sealed class DocumentExporter
{
    /// <summary>
    /// Selects the body that WriteDocument emits: element data from the document when true, the
    /// properties list when false, which is the default.
    /// </summary>
    private bool isGrouped;
    /// <summary>
    /// Set only by WriteDocumentFrom. While it is null, grouped output has an empty body, and the
    /// stream-copy code in WriteNamedObject and WriteObject dereferences it.
    /// </summary>
    private PdfDocument3 document;
    /// <summary>
    /// Optional subset of elements. When it holds at least one entry, grouped export walks only
    /// these elements instead of every page.
    /// </summary>
    private ChildCollection items;

    /// <summary>
    /// Key/value pairs written in the ungrouped body, in the dictionary's enumeration order.
    /// Dictionary.Add throws ArgumentException on a duplicate key.
    /// </summary>
    private Dictionary<object, object> properties = new Dictionary<object, object>();
    /// <summary>
    /// Written as the only attribute of the trailing element that WriteDocument appends after the
    /// body.
    /// </summary>
    private string exporterName = string.Empty;
    private Dictionary<string, object> extraValues = new Dictionary<string, object>();

    public DocumentExporter(string name)
    {
        exporterName = name;
    }

    internal bool GetIsGrouped()
    {
        return isGrouped;
    }
    internal void SetIsGrouped(bool grouped)
    {
        isGrouped = grouped;
    }

    internal ChildCollection GetItems()
    {
        return items;
    }
    internal void SetItems(ChildCollection collection)
    {
        items = collection;
    }

    /// <summary>
    /// Values are stringified with ToString later. A value whose exact type is ObjectArray2 must
    /// hold only TextValue items, because the foreach casts each item; each item becomes its own
    /// child element.
    /// </summary>
    internal void AddProperty(object key, object value)
    {
        properties.Add(key, value);
    }

    /// <summary>
    /// Output order is the XML declaration, a root element with two fixed attributes, one body
    /// element chosen by isGrouped, then a trailing element carrying exporterName; finally the root
    /// is closed and the writer flushed. The writer is never closed or disposed here, so the
    /// caller's stream stays open.
    /// </summary>
    internal void WriteDocument(Stream xmlTreeStream)
    {
        // UTF8Encoding built with no arguments emits no byte order mark, so the stream starts
        // directly with the XML declaration.
        var xmlWriter = new XmlTextWriter(xmlTreeStream, new UTF8Encoding());
        xmlWriter.Formatting = Formatting.Indented;
        xmlWriter.WriteStartDocument();
        xmlWriter.WriteStartElement(StringResolver.Decode(-75591078).ToLower());
        xmlWriter.WriteAttributeString(StringResolver.Decode(-75591087), null, null, StringResolver.Decode(-75591059));
        xmlWriter.WriteAttributeString(StringResolver.Decode(-75591155), StringResolver.Decode(-75561101), null, StringResolver.Decode(-75591141));

        if (isGrouped)
        {
            xmlWriter.WriteStartElement(StringResolver.Decode(-75575491).ToLower());

            if (document != null)
            {
                // Explicit items take priority over the pages. A null or empty collection falls
                // back to walking the pages by index.
                if (items != null && items.GetCount() > 0)
                {
                    foreach (ContentElement element in items)
                    {
                        // Elements that are not SerializableNode are skipped silently.
                        var node = element as SerializableNode;
                        if (node == null) continue;

                        // The page index written with each element is the position of the
                        // element's parent layout in the document's page list. The explicit cast
                        // throws InvalidCastException when the parent is not a DocumentCanvas.
                        PageElement page = element.ParentLayout();
                        int pageIndex = document.GetPages().IndexOf((DocumentCanvas)page);
                        WriteElement(node, pageIndex, xmlWriter);
                    }
                }
                else
                {
                    // The loop bound is document.GetPdfaValidationCount(). Each index is used both
                    // to fetch a page and as the page index recorded for that page's elements.
                    for (int i = 0; i < document.GetPdfaValidationCount(); i++)
                    {
                        // Every SerializableNode produced by the page renderer's enumeration is
                        // written, in enumeration order.
                        foreach (ContentElement child in (document.GetPages()[i] as PageElement).GetRenderer())
                        {
                            var node = child as SerializableNode;
                            if (node != null)
                            {
                                WriteElement(node, i, xmlWriter);
                            }
                        }
                    }
                }
            }
        }
        else
        {
            // Ungrouped body: WriteProperties adds one child element per stored property.
            xmlWriter.WriteStartElement(StringResolver.Decode(-75577849).ToLower());
            WriteProperties(xmlWriter);
        }
        // Closes whichever body element was opened, even when it received no children.
        xmlWriter.WriteEndElement();

        xmlWriter.WriteStartElement(StringResolver.Decode(-75684961));
        xmlWriter.WriteAttributeString(StringResolver.Decode(-75591126), exporterName);
        xmlWriter.WriteEndElement();

        xmlWriter.WriteEndElement();
        xmlWriter.WriteEndDocument();
        xmlWriter.Flush();
    }

    /// <summary>
    /// The document is stored first because WriteDocument and the stream-copy paths both read the
    /// field. It stays stored afterwards and is reused by later WriteDocument calls.
    /// </summary>
    internal void WriteDocumentFrom(Stream xmlTreeStream, PdfDocument3 pdfDocument)
    {
        document = pdfDocument;
        WriteDocument(xmlTreeStream);
    }

    /// <summary>
    /// Each pair becomes an element whose lowercased name attribute holds Key.ToString(). Its
    /// children are one value element per text item of an ObjectArray2, or a single value element
    /// otherwise. WriteString escapes the text, unlike the WriteRaw paths elsewhere.
    /// </summary>
    private void WriteProperties(XmlTextWriter xmlWriter)
    {
        foreach (KeyValuePair<object, object> pair in properties)
        {
            xmlWriter.WriteStartElement(StringResolver.Decode(-75570566));
            xmlWriter.WriteAttributeString(StringResolver.Decode(-75528125).ToLower(), pair.Key.ToString());
            // This is an exact type test, so a subclass of ObjectArray2 takes the ToString branch
            // instead.
            if (pair.Value.GetType() == typeof(ObjectArray2))
            {
                foreach (TextValue text in pair.Value as ObjectArray2)
                {
                    xmlWriter.WriteStartElement(StringResolver.Decode(-75634055));
                    xmlWriter.WriteString(text.GetText().ToString());
                    xmlWriter.WriteEndElement();
                }
            }
            else
            {
                xmlWriter.WriteStartElement(StringResolver.Decode(-75634055));
                xmlWriter.WriteString(pair.Value.ToString());
                xmlWriter.WriteEndElement();
            }
            xmlWriter.WriteEndElement();
        }
    }

    private void WriteElement(SerializableNode node, int pageIndex, XmlTextWriter xmlWriter)
    {
        // Nodes of the four listed types, and nodes without a property bag, produce no output.
        if (node.GetProperties() != null && !(node is LineDashStyle) && !(node is ContextBinding3) && !(node is DestinationAnnotation) && !(node is BoundTextField))
        {
            WriteElement(node, pageIndex, xmlWriter, node.GetProperties());
        }
    }

    /// <summary>
    /// Writes one element per dictionary whose type name from GetTypeName is non-empty. Otherwise
    /// nothing is written, including any nested popup. The element name is the lowercased type
    /// name, and its first attribute is the page index.
    /// </summary>
    private void WriteElement(SerializableNode node, int pageIndex, XmlTextWriter xmlWriter, PropertyBag3 dictionary)
    {
        bool withContents = false;
        var key = GetTypeName(dictionary);
        if (!String.IsNullOrEmpty(key))
        {
            xmlWriter.WriteStartElement(key.ToLower());
            xmlWriter.WriteAttributeString(StringResolver.Decode(-75668731), pageIndex.ToString());
            // For this type name the node must be an ArrowAnnotation whose DashArray holds at
            // least four ints. They become two attributes, each joining two values with a
            // StringResolver separator; for example {1,2,3,4} gives 1 sep 2 and 3 sep 4.
            if (key == StringResolver.Decode(-75575299))
            {
                int[] bounds = (node as ArrowAnnotation).DashArray();
                xmlWriter.WriteAttributeString(StringResolver.Decode(-75650184), bounds[0].ToString() + StringResolver.Decode(-75670775) + bounds[1].ToString());
                xmlWriter.WriteAttributeString(StringResolver.Decode(-75588729), bounds[2].ToString() + StringResolver.Decode(-75670775) + bounds[3].ToString());
            }
            else if (key == StringResolver.Decode(-75575469))
            {
                // Only this type name keeps the contents entry, which is then rendered as an
                // embedded inner document after the attribute loop.
                withContents = true;
            }
            WriteDictionaryContent(dictionary, pageIndex, xmlWriter, withContents);
            xmlWriter.WriteEndElement();
        }
    }

    /// <summary>
    /// Works in two phases. The loop first writes entries as attributes on the open element,
    /// because XmlTextWriter accepts attributes only until child content starts. The keyed sections
    /// after the loop then add child elements.
    /// </summary>
    private void WriteDictionaryContent(PropertyBag3 dictionary, int pageIndex, XmlTextWriter xmlWriter, bool withContents)
    {
        foreach (KeyValuePair<PdfName, PdfObject2> pair in dictionary.GetEntries())
        {
            var key = pair.Key.GetName();
            // Without withContents this entry is dropped here. With it set, the entry goes through
            // the normal handling below and is also rendered as an inner document after the loop.
            if (!withContents && key == StringResolver.Decode(-75574937))
            {
                continue;
            }
            // These two keys never produce output from this loop.
            if (key == StringResolver.Decode(-75685735) || key == StringResolver.Decode(-75609455))
            {
                continue;
            }
            var value = pair.Value;
            // Indirect values are followed one level. A target that is not a PropertyBag3 is
            // dropped, and a reference under any key other than the three below writes nothing.
            if (value is ValueReference)
            {
                var sub = (value as ValueReference).GetValue() as PropertyBag3;
                if (sub == null)
                {
                    continue;
                }
                if (key == StringResolver.Decode(-75575025))
                {
                    // For this key and the next, the referenced dictionary's entries are merged
                    // into the current element as if they were its own. withContents is off, so
                    // the nested contents entry is skipped.
                    WriteDictionaryContent(sub, pageIndex, xmlWriter, false);
                }
                else if (key == StringResolver.Decode(-75519971))
                {
                    WriteDictionaryContent(sub, pageIndex, xmlWriter, false);
                }
                else if (key == StringResolver.Decode(-75578735))
                {
                    // For this key only one nested entry of the referenced dictionary is copied,
                    // as a single attribute.
                    if (sub.ContainsKey2(StringResolver.Decode(-75578705)))
                    {
                        xmlWriter.WriteAttributeString(StringResolver.Decode(-75591135), ObjectToString(sub.GetValue(StringResolver.Decode(-75578705))));
                    }
                }
                continue;
            }
            if (value is PropertyBag3)
            {
                // Direct (non-reference) dictionaries are always flattened into the current
                // element.
                WriteDictionaryContent(value as PropertyBag3, pageIndex, xmlWriter, false);
                continue;
            }
            // Remaining values go through WriteAttribute, which maps the key to an attribute name.
            WriteAttribute(xmlWriter, key, pair.Value);
        }

        if (withContents && dictionary.ContainsKey2(StringResolver.Decode(-75574937)))
        {
            // The contents entry is serialized into a standalone inner XML document in memory and
            // embedded base64-encoded, so its markup does not mix with this tree.
            MemoryStream contents = CreateContentsStream(dictionary.GetValue(StringResolver.Decode(-75574937)));
            if (contents != null)
            {
                if (contents.Length > 0L && contents.CanRead && contents.CanSeek)
                {
                    xmlWriter.WriteStartElement(StringResolver.Decode(-75591119));
                    // ToArray copies the whole buffer regardless of the position the inner writer
                    // left the stream at.
                    xmlWriter.WriteBase64(contents.ToArray(), 0, (int)contents.Length);
                    xmlWriter.WriteEndElement();
                }
            }
        }

        // Only one of the two blocks below runs; the first key wins when both are present.
        if (dictionary.ContainsKey2(StringResolver.Decode(-75576315)))
        {
            PdfObject2 entry = dictionary.GetValue(StringResolver.Decode(-75576315));
            // Accepts the stream directly or through one reference; any other value type skips the
            // block.
            var stream = (entry is ValueReference ? (entry as ValueReference).GetValue() : entry) as PdfStream2;
            if (stream != null)
            {
                if (stream.ContainsKey2(StringResolver.Decode(-75685317)))
                {
                    xmlWriter.WriteAttributeString(StringResolver.Decode(-75590714), ObjectToString(stream.GetValue(StringResolver.Decode(-75685317))));
                }
                if (stream.ContainsKey2(StringResolver.Decode(-75684922)))
                {
                    xmlWriter.WriteAttributeString(StringResolver.Decode(-75590691), ObjectToString(stream.GetValue(StringResolver.Decode(-75684922))));
                }
                if (stream.ContainsKey2(StringResolver.Decode(-75684984)))
                {
                    xmlWriter.WriteAttributeString(StringResolver.Decode(-75590676), ObjectToString(stream.GetValue(StringResolver.Decode(-75684984))));
                }
                if (stream.ContainsKey2(StringResolver.Decode(-75685821)))
                {
                    xmlWriter.WriteAttributeString(StringResolver.Decode(-75516800), ObjectToString(stream.GetValue(StringResolver.Decode(-75685821))));
                }
                // Raw bytes are decoded with TextValue.DecodeText. Non-empty text is escaped with
                // EscapeText and emitted by WriteRaw, and that escaping keeps &, < and > from
                // breaking the tree.
                if (stream.GetBytes().Length != 0)
                {
                    var str = TextValue.DecodeText(stream.GetBytes());
                    if (!String.IsNullOrEmpty(str))
                    {
                        xmlWriter.WriteStartElement(StringResolver.Decode(-75664203));
                        xmlWriter.WriteAttributeString(StringResolver.Decode(-75590657), StringResolver.Decode(-75590774));
                        xmlWriter.WriteAttributeString(StringResolver.Decode(-75528045).ToLower(), StringResolver.Decode(-75590784));
                        if (stream.ContainsKey2(StringResolver.Decode(-75624396)))
                        {
                            xmlWriter.WriteAttributeString(StringResolver.Decode(-75624396).ToLower(), ObjectToString(stream.GetValue(StringResolver.Decode(-75624396))));
                        }
                        if (stream.ContainsKey2(StringResolver.Decode(-75501114)))
                        {
                            xmlWriter.WriteAttributeString(StringResolver.Decode(-75501114).ToLower(), ObjectToString(stream.GetValue(StringResolver.Decode(-75501114))));
                        }
                        xmlWriter.WriteRaw(EscapeText(str));
                        xmlWriter.WriteEndElement();
                    }
                }
            }
        }
        else if (dictionary.ContainsKey2(StringResolver.Decode(-75576724)))
        {
            // Walks a chain of hops: this dictionary, a sub-dictionary under one key, a stream
            // under another, then that stream's resource dictionary. Selected values are copied
            // into attributes at each level. Each hop accepts a direct value or one reference, and
            // a missing or wrong-typed hop ends the walk at that point.
            PdfObject2 entry = dictionary.GetValue(StringResolver.Decode(-75576724));
            var appearance = (entry is ValueReference ? (entry as ValueReference).GetValue() : entry) as PropertyBag3;
            if (appearance != null)
            {
                if (appearance.ContainsKey2(StringResolver.Decode(-75684969)))
                {
                    xmlWriter.WriteAttributeString(StringResolver.Decode(-75632535), ObjectToString(appearance.GetValue(StringResolver.Decode(-75684969))));
                }
                if (appearance.ContainsKey2(StringResolver.Decode(-75520332)))
                {
                    entry = appearance.GetValue(StringResolver.Decode(-75520332));
                    var states = (entry is ValueReference ? (entry as ValueReference).GetValue() : entry) as PropertyBag3;
                    if (states != null && states.ContainsKey2(StringResolver.Decode(-75684969)))
                    {
                        entry = states.GetValue(StringResolver.Decode(-75684969));
                        var stateStream = (entry is ValueReference ? (entry as ValueReference).GetValue() : entry) as PdfStream2;
                        if (stateStream != null)
                        {
                            if (stateStream.ContainsKey2(StringResolver.Decode(-75527551)))
                            {
                                entry = stateStream.GetValue(StringResolver.Decode(-75527551));
                                var resources = (entry is ValueReference ? (entry as ValueReference).GetValue() : entry) as PropertyBag3;
                                if (resources != null)
                                {
                                    if (resources.ContainsKey2(StringResolver.Decode(-75526475)))
                                    {
                                        xmlWriter.WriteAttributeString(StringResolver.Decode(-75590754), ObjectToString(resources.GetValue(StringResolver.Decode(-75526475))));
                                    }
                                    if (resources.ContainsKey2(StringResolver.Decode(-75526568)))
                                    {
                                        xmlWriter.WriteAttributeString(StringResolver.Decode(-75590743), ObjectToString(resources.GetValue(StringResolver.Decode(-75526568))));
                                    }
                                    if (resources.ContainsKey2(StringResolver.Decode(-75527534)))
                                    {
                                        xmlWriter.WriteAttributeString(StringResolver.Decode(-75527534).ToLower(), ObjectToString(resources.GetValue(StringResolver.Decode(-75527534))));
                                    }
                                    if (resources.ContainsKey2(StringResolver.Decode(-75590724)))
                                    {
                                        // BitConverter.ToString renders each byte as two uppercase
                                        // hex digits separated by dashes; for example bytes
                                        // 0x41,0x42 give "41-42". Every occurrence of a
                                        // StringResolver string is then removed. The bytes come
                                        // from Encoding.Default, whose code page differs between
                                        // .NET Framework and .NET Core.
                                        string hex = BitConverter.ToString(Encoding.Default.GetBytes(ObjectToString(resources.GetValue(StringResolver.Decode(-75590724))))).Replace(StringResolver.Decode(-75688555), string.Empty);
                                        xmlWriter.WriteAttributeString(StringResolver.Decode(-75590833), hex);
                                    }
                                }
                            }
                            // The stream's text is written even when the resource hop failed, as
                            // long as the stream itself was found.
                            var str = TextValue.DecodeText(stateStream.GetBytes());
                            if (!String.IsNullOrEmpty(str))
                            {
                                xmlWriter.WriteStartElement(StringResolver.Decode(-75590818).ToLower());
                                xmlWriter.WriteAttributeString(StringResolver.Decode(-75590657), StringResolver.Decode(-75590827).ToLower());
                                xmlWriter.WriteAttributeString(StringResolver.Decode(-75528045).ToLower(), StringResolver.Decode(-75590813).ToLower());
                                if (stateStream.ContainsKey2(StringResolver.Decode(-75624396)))
                                {
                                    xmlWriter.WriteAttributeString(StringResolver.Decode(-75624396).ToLower(), ObjectToString(stateStream.GetValue(StringResolver.Decode(-75624396))));
                                }
                                if (stateStream.ContainsKey2(StringResolver.Decode(-75501114)))
                                {
                                    xmlWriter.WriteAttributeString(StringResolver.Decode(-75501114).ToLower(), ObjectToString(stateStream.GetValue(StringResolver.Decode(-75501114))));
                                }
                                xmlWriter.WriteRaw(EscapeText(str));
                                xmlWriter.WriteEndElement();
                            }
                        }
                    }
                }
            }
        }

        // The child element is always emitted when the key exists. It gets content only for a
        // non-empty array of even length.
        if (dictionary.ContainsKey2(StringResolver.Decode(-75574916)))
        {
            xmlWriter.WriteStartElement(StringResolver.Decode(-75574916).ToLower());
            var vertices = dictionary.GetValue(StringResolver.Decode(-75574916)) as ObjectArray2;
            if (vertices != null && vertices.GetCount() > 0)
            {
                int count = vertices.GetCount();
                if (count % 2 == 0)
                {
                    string coordinates = string.Empty;
                    NumericValue number;
                    // Values are joined with a separator chosen by index parity, and the last
                    // value is appended with none. For four numbers a,b,c,d the text is a even-sep
                    // b odd-sep c even-sep d. A non-numeric entry is skipped together with its
                    // separator.
                    for (int i = 0; i < count - 1; i++)
                    {
                        number = vertices.GetChildren()[i] as NumericValue;
                        if (number != null)
                        {
                            coordinates = string.Concat(coordinates, ObjectToString(number), i % 2 != 0 ? StringResolver.Decode(-75684091) : StringResolver.Decode(-75670775));
                        }
                    }
                    number = vertices.GetChildren()[count - 1] as NumericValue;
                    if (number != null)
                    {
                        coordinates += ObjectToString(number);
                    }
                    if (!String.IsNullOrEmpty(coordinates))
                    {
                        xmlWriter.WriteRaw(coordinates);
                    }
                }
            }
            xmlWriter.WriteEndElement();
        }

        if (dictionary.ContainsKey2(StringResolver.Decode(-75575358)))
        {
            // The popup entry is expected to be a reference. Its target is written as a nested
            // element with a null node, so it gets its own type-named element and the same page
            // index.
            var popup = (dictionary.GetValue(StringResolver.Decode(-75575358)) as ValueReference).GetValue() as PropertyBag3;
            if (popup != null)
            {
                WriteElement(null, pageIndex, xmlWriter, popup);
            }
        }

        if (dictionary.ContainsKey2(StringResolver.Decode(-75519733)))
        {
            var text = dictionary.GetValue(StringResolver.Decode(-75519733)) as TextValue;
            if (text != null)
            {
                // The text is escaped before the raw write. WriteRawElement omits the element when
                // the escaped text is empty.
                WriteRawElement(xmlWriter, StringResolver.Decode(-75590791), EscapeText(text.GetText()));
            }
        }

        if (dictionary.ContainsKey2(StringResolver.Decode(-75574993)))
        {
            var text = dictionary.GetValue(StringResolver.Decode(-75574993)) as TextValue;
            if (text != null)
            {
                WriteRawElement(xmlWriter, StringResolver.Decode(-75590911), EscapeText(text.GetText()));
            }
        }

        if (dictionary.ContainsKey2(StringResolver.Decode(-75577517)))
        {
            var array = dictionary.GetValue(StringResolver.Decode(-75577517)) as ObjectArray2;
            if (array != null && array.GetCount() > 0)
            {
                xmlWriter.WriteStartElement(StringResolver.Decode(-75577517).ToLower());
                xmlWriter.WriteElementString(StringResolver.Decode(-75590892), ObjectToString(array));
                xmlWriter.WriteEndElement();
            }
        }

        if (dictionary.ContainsKey2(StringResolver.Decode(-75578373)) && dictionary.GetValue(StringResolver.Decode(-75578373)) is TextValue)
        {
            // Rich text is written raw with no escaping, so it is inserted as markup. If a
            // StringResolver marker occurs after position 0, everything before it is cut; for
            // example a marker at index 5 drops the first five characters. A marker at 0, or no
            // marker, keeps the text whole.
            string richText = (dictionary.GetValue(StringResolver.Decode(-75578373)) as TextValue).GetText();
            int start = richText.IndexOf(StringResolver.Decode(-75590874));
            if (start > 0)
            {
                richText = richText.Substring(start);
            }
            WriteRawElement(xmlWriter, StringResolver.Decode(-75590862), richText);
        }

        if (dictionary.ContainsKey2(StringResolver.Decode(-75671123)))
        {
            var text = dictionary.GetValue(StringResolver.Decode(-75671123)) as TextValue;
            if (text != null)
            {
                // After escaping, every occurrence of one StringResolver string is replaced by
                // another before the raw write.
                string style = EscapeText(text.GetText()).Replace(StringResolver.Decode(-75684075), StringResolver.Decode(-75627285));
                if (!String.IsNullOrEmpty(style))
                {
                    WriteRawElement(xmlWriter, StringResolver.Decode(-75671123).ToLower(), style);
                }
            }
        }
    }

    /// <summary>
    /// Builds an inner XML fragment with no declaration: a root element whose name attribute is the
    /// contents key, followed by the target dictionary's entries. The writer is flushed but not
    /// closed, so the returned MemoryStream stays readable. A value that is not a dictionary,
    /// directly or via one reference, yields a root with no children.
    /// </summary>
    private MemoryStream CreateContentsStream(PdfObject2 value)
    {
        var stream = new MemoryStream();
        var xmlWriter = new XmlTextWriter(stream, new UTF8Encoding());
        xmlWriter.Formatting = Formatting.Indented;
        xmlWriter.WriteStartElement(StringResolver.Decode(-75591462));
        xmlWriter.WriteAttributeString(StringResolver.Decode(-75591471), StringResolver.Decode(-75574937));
        PdfObject2 target = value is ValueReference ? (value as ValueReference).GetValue() : value;
        var dictionary = target as PropertyBag3;
        if (dictionary != null)
        {
            WriteEntries(xmlWriter, dictionary);
        }
        xmlWriter.WriteEndElement();
        xmlWriter.Flush();
        return stream;
    }

    /// <summary>
    /// Null or empty dictionaries write nothing. Otherwise each entry goes through WriteNamedObject
    /// in enumeration order.
    /// </summary>
    private void WriteEntries(XmlTextWriter xmlWriter, PropertyBag3 dictionary)
    {
        if (dictionary != null && dictionary.CountEntries() > 0)
        {
            foreach (KeyValuePair<PdfName, PdfObject2> pair in dictionary.GetEntries())
            {
                WriteNamedObject(xmlWriter, pair.Key.GetName(), pair.Value);
            }
        }
    }

    /// <summary>
    /// Every branch compares exact runtime types, so a subclass of a listed type, or any unlisted
    /// type, writes nothing. Each element it writes carries the entry key in the same name
    /// attribute. Null values are skipped, and references are followed recursively until a
    /// non-reference value is reached.
    /// </summary>
    private void WriteNamedObject(XmlTextWriter xmlWriter, string key, PdfObject2 value)
    {
        if (value != null)
        {
            var tp = value.GetType();
            if (tp == typeof(ValueReference))
            {
                WriteNamedObject(xmlWriter, key, (value as ValueReference).GetValue());
            }
            else if (tp == typeof(PropertyBag3))
            {
                xmlWriter.WriteStartElement(StringResolver.Decode(-75591462));
                xmlWriter.WriteAttributeString(StringResolver.Decode(-75591471), key);
                WriteEntries(xmlWriter, value as PropertyBag3);
                xmlWriter.WriteEndElement();
            }
            else if (tp == typeof(PdfStream2))
            {
                // The stream is copied with the document's copy context before it is read, so
                // document must be set. A copy with empty raw bytes produces no element, not even
                // its key. The stream's own entries are written before its data element.
                var stream = (value as PdfStream2).CreateCopy(document.GetCopyContext()) as PdfStream2;
                if (stream.GetBytes().Length == 0)
                {
                    return;
                }
                xmlWriter.WriteStartElement(StringResolver.Decode(-75591441));
                xmlWriter.WriteAttributeString(StringResolver.Decode(-75591471), key);
                xmlWriter.WriteAttributeString(StringResolver.Decode(-75591432), string.Empty);
                WriteEntries(xmlWriter, stream);
                WriteStreamData(xmlWriter, stream);
                xmlWriter.WriteEndElement();
            }
            else if (tp == typeof(AnnotationItem))
            {
                var flag = value as AnnotationItem;
                xmlWriter.WriteStartElement(StringResolver.Decode(-75591536));
                xmlWriter.WriteAttributeString(StringResolver.Decode(-75591471), key);
                // The hidden flag chooses between two fixed values.
                xmlWriter.WriteAttributeString(StringResolver.Decode(-75591505), flag.IsHidden() ? StringResolver.Decode(-75673253) : StringResolver.Decode(-75673265));
                xmlWriter.WriteEndElement();
            }
            else if (tp == typeof(PdfName))
            {
                var name = value as PdfName;
                xmlWriter.WriteStartElement(StringResolver.Decode(-75591515));
                xmlWriter.WriteAttributeString(StringResolver.Decode(-75591471), key);
                xmlWriter.WriteAttributeString(StringResolver.Decode(-75591505), name.GetName());
                xmlWriter.WriteEndElement();
            }
            else if (tp == typeof(TextValue))
            {
                var text = value as TextValue;
                xmlWriter.WriteStartElement(StringResolver.Decode(-75608694));
                xmlWriter.WriteAttributeString(StringResolver.Decode(-75591471), key);
                xmlWriter.WriteAttributeString(StringResolver.Decode(-75591505), text.GetText());
                xmlWriter.WriteEndElement();
            }
            else if (tp == typeof(NumericValue))
            {
                var number = value as NumericValue;
                // Numbers that fit an int or a long are written as integer text; the rest use the
                // float formatting below.
                if (number.IsIntValue())
                {
                    xmlWriter.WriteStartElement(StringResolver.Decode(-75591504));
                    xmlWriter.WriteAttributeString(StringResolver.Decode(-75591471), key);
                    xmlWriter.WriteAttributeString(StringResolver.Decode(-75591505), number.IntValue().ToString());
                }
                else if (number.IsLongValue())
                {
                    xmlWriter.WriteStartElement(StringResolver.Decode(-75591504));
                    xmlWriter.WriteAttributeString(StringResolver.Decode(-75591471), key);
                    xmlWriter.WriteAttributeString(StringResolver.Decode(-75591505), number.LongValue().ToString());
                }
                else
                {
                    xmlWriter.WriteStartElement(StringResolver.Decode(-75591602));
                    xmlWriter.WriteAttributeString(StringResolver.Decode(-75591471), key);
                    // Math.Round widens the float to double and keeps six decimals, so 0.1f prints
                    // as 0.1 instead of 0.100000001490116. Formatting is invariant, and a
                    // StringResolver suffix is appended when the text lacks a given substring.
                    string sss = Math.Round(number.FloatValue(), 6).ToString(CultureInfo.InvariantCulture);
                    if (!sss.Contains(StringResolver.Decode(-75678977)))
                    {
                        sss = sss + StringResolver.Decode(-75591590);
                    }
                    xmlWriter.WriteAttributeString(StringResolver.Decode(-75591505), sss);
                }
                xmlWriter.WriteEndElement();
            }
            else if (tp == typeof(ParameterSlot))
            {
                // ParameterSlot becomes an empty element that carries only the key.
                xmlWriter.WriteStartElement(StringResolver.Decode(-75589499));
                xmlWriter.WriteAttributeString(StringResolver.Decode(-75591471), key);
                xmlWriter.WriteEndElement();
            }
            else if (tp == typeof(ObjectArray2))
            {
                xmlWriter.WriteStartElement(StringResolver.Decode(-75591596));
                xmlWriter.WriteAttributeString(StringResolver.Decode(-75591471), key);
                // Array items are written without names by WriteArrayItems.
                WriteArrayItems(xmlWriter, value as ObjectArray2);
                xmlWriter.WriteEndElement();
            }
        }
    }

    /// <summary>
    /// One stream entry is compared with a fixed value. On a match, the raw still-encoded bytes are
    /// written as hex with the separator removed. Otherwise the GetDecodedBytes output is read as
    /// Encoding.Default text, escaped, and its line breaks replaced. Both forms use WriteRaw, and
    /// the element is written even when no data follows.
    /// </summary>
    private void WriteStreamData(XmlTextWriter xmlWriter, PdfStream2 stream)
    {
        xmlWriter.WriteStartElement(StringResolver.Decode(-75590818));
        if (stream.ContainsKey2(StringResolver.Decode(-75527467)) && StringResolver.Decode(-75517583) == ObjectToString(stream.GetValue(StringResolver.Decode(-75527467))))
        {
            xmlWriter.WriteAttributeString(StringResolver.Decode(-75590657), StringResolver.Decode(-75590827));
            xmlWriter.WriteAttributeString(StringResolver.Decode(-75528045).ToUpper(), StringResolver.Decode(-75590813));
            string hex = BitConverter.ToString(stream.GetBytes()).Replace(StringResolver.Decode(-75688555), string.Empty);
            if (!String.IsNullOrEmpty(hex))
            {
                xmlWriter.WriteRaw(hex);
            }
        }
        else
        {
            xmlWriter.WriteAttributeString(StringResolver.Decode(-75590657), StringResolver.Decode(-75591435));
            xmlWriter.WriteAttributeString(StringResolver.Decode(-75528045).ToUpper(), StringResolver.Decode(-75591548));
            byte[] bytes = stream.GetDecodedBytes();
            var str = Encoding.Default.GetString(bytes);
            if (!String.IsNullOrEmpty(str))
            {
                xmlWriter.WriteRaw(EscapeLineBreaks(EscapeText(str)));
            }
        }
        xmlWriter.WriteEndElement();
    }

    /// <summary>
    /// Items are written in array order with no key attribute.
    /// </summary>
    private void WriteArrayItems(XmlTextWriter xmlWriter, ObjectArray2 array)
    {
        foreach (PdfObject2 item in array.GetChildren())
        {
            WriteObject(xmlWriter, item);
        }
    }

    /// <summary>
    /// Unnamed counterpart of WriteNamedObject for array items, with the same exact-type dispatch.
    /// ParameterSlot and unlisted types write nothing here, and a reference with a null target is
    /// skipped. Stream items follow the same copy-then-skip-if-empty rule and also need document
    /// set.
    /// </summary>
    private void WriteObject(XmlTextWriter xmlWriter, PdfObject2 value)
    {
        var tp = value.GetType();
        if (tp == typeof(ObjectArray2))
        {
            xmlWriter.WriteStartElement(StringResolver.Decode(-75591596));
            WriteArrayItems(xmlWriter, value as ObjectArray2);
            xmlWriter.WriteEndElement();
        }
        else if (tp == typeof(PdfName))
        {
            var name = value as PdfName;
            xmlWriter.WriteStartElement(StringResolver.Decode(-75591515));
            xmlWriter.WriteAttributeString(StringResolver.Decode(-75591505), name.GetName());
            xmlWriter.WriteEndElement();
        }
        else if (tp == typeof(TextValue))
        {
            var text = value as TextValue;
            xmlWriter.WriteStartElement(StringResolver.Decode(-75608694));
            xmlWriter.WriteAttributeString(StringResolver.Decode(-75591505), text.GetText());
            xmlWriter.WriteEndElement();
        }
        else if (tp == typeof(NumericValue))
        {
            var number = value as NumericValue;
            if (number.IsIntValue())
            {
                xmlWriter.WriteStartElement(StringResolver.Decode(-75591504));
                xmlWriter.WriteAttributeString(StringResolver.Decode(-75591505), number.IntValue().ToString());
            }
            else if (number.IsLongValue())
            {
                xmlWriter.WriteStartElement(StringResolver.Decode(-75591504));
                xmlWriter.WriteAttributeString(StringResolver.Decode(-75591505), number.LongValue().ToString());
            }
            else
            {
                xmlWriter.WriteStartElement(StringResolver.Decode(-75591602));
                string sss = Math.Round(number.FloatValue(), 6).ToString(CultureInfo.InvariantCulture);
                if (!sss.Contains(StringResolver.Decode(-75678977)))
                {
                    sss = sss + StringResolver.Decode(-75591590);
                }
                xmlWriter.WriteAttributeString(StringResolver.Decode(-75591505), sss);
            }
            xmlWriter.WriteEndElement();
        }
        else if (tp == typeof(AnnotationItem))
        {
            var flag = value as AnnotationItem;
            xmlWriter.WriteStartElement(StringResolver.Decode(-75591536));
            xmlWriter.WriteAttributeString(StringResolver.Decode(-75591505), flag.IsHidden() ? StringResolver.Decode(-75673253) : StringResolver.Decode(-75673265));
            xmlWriter.WriteEndElement();
        }
        else if (tp == typeof(PropertyBag3))
        {
            xmlWriter.WriteStartElement(StringResolver.Decode(-75591462));
            WriteEntries(xmlWriter, value as PropertyBag3);
            xmlWriter.WriteEndElement();
        }
        else if (tp == typeof(PdfStream2))
        {
            var stream = (value as PdfStream2).CreateCopy(document.GetCopyContext()) as PdfStream2;
            if (stream.GetBytes().Length != 0)
            {
                xmlWriter.WriteStartElement(StringResolver.Decode(-75591441));
                xmlWriter.WriteAttributeString(StringResolver.Decode(-75591432), string.Empty);
                WriteEntries(xmlWriter, stream);
                WriteStreamData(xmlWriter, stream);
                xmlWriter.WriteEndElement();
            }
        }
        else if (tp == typeof(ValueReference))
        {
            var reference = value as ValueReference;
            if (reference.GetValue() != null)
            {
                WriteObject(xmlWriter, reference.GetValue());
            }
        }
    }

    /// <summary>
    /// Maps a dictionary key to an attribute. The first matching test wins and returns, so each key
    /// takes one branch. Keys that match no test and are not in the skip list are written under
    /// their own lowercased name.
    /// </summary>
    private void WriteAttribute(XmlTextWriter xmlWriter, string key, PdfObject2 value)
    {
        // "C", and one other key further down, go through ColorToHex. An empty result, from
        // anything that is not an array of at least three items, omits the attribute.
        if (key == "C")
        {
            string color = ColorToHex(value);
            if (!string.IsNullOrEmpty(color))
            {
                xmlWriter.WriteAttributeString(StringResolver.Decode(-75626721), color);
            }
            return;
        }
        if (key == "D")
        {
            xmlWriter.WriteAttributeString(StringResolver.Decode(-75591290), ObjectToString(value));
            return;
        }
        // "F" is read as an int and cast to AnnotationFlags. Enum.ToString gives the member names,
        // or the number when no name matches; the text is lowercased and a StringResolver
        // substring is stripped. A non-numeric value writes nothing.
        if (key == "F")
        {
            var flags = value as NumericValue;
            if (flags == null) return;
            string text = ((AnnotationFlags)flags.IntValue()).ToString().ToLower();
            text = text.Replace(StringResolver.Decode(-75665965), string.Empty);
            xmlWriter.WriteAttributeString(StringResolver.Decode(-75605507).ToLower(), text);
            return;
        }
        if (key == "I")
        {
            xmlWriter.WriteAttributeString(StringResolver.Decode(-75591277), ObjectToString(value));
            return;
        }
        // "L" and "P" are dropped entirely.
        if (key == "L" || key == "P")
        {
            return;
        }
        if (key == "M")
        {
            xmlWriter.WriteAttributeString(StringResolver.Decode(-75591657), ObjectToString(value));
            return;
        }
        // "S" values are translated through a fixed table of six names; any other value writes no
        // attribute.
        if (key == "S")
        {
            string style = ObjectToString(value);
            if (style == StringResolver.Decode(-75684883))
            {
                xmlWriter.WriteAttributeString(StringResolver.Decode(-75563585), StringResolver.Decode(-75591225));
            }
            else if (style == StringResolver.Decode(-75684922))
            {
                xmlWriter.WriteAttributeString(StringResolver.Decode(-75563585), StringResolver.Decode(-75591214));
            }
            else if (style == StringResolver.Decode(-75685778))
            {
                xmlWriter.WriteAttributeString(StringResolver.Decode(-75563585), StringResolver.Decode(-75591185));
            }
            else if (style == StringResolver.Decode(-75685317))
            {
                xmlWriter.WriteAttributeString(StringResolver.Decode(-75563585), StringResolver.Decode(-75591173));
            }
            else if (style == StringResolver.Decode(-75685020))
            {
                xmlWriter.WriteAttributeString(StringResolver.Decode(-75563585), StringResolver.Decode(-75591286));
            }
            else if (style == StringResolver.Decode(-75685872))
            {
                xmlWriter.WriteAttributeString(StringResolver.Decode(-75563585), StringResolver.Decode(-75620864));
            }
            return;
        }
        if (key == "T")
        {
            xmlWriter.WriteAttributeString(StringResolver.Decode(-75526413).ToLower(), ObjectToString(value));
            return;
        }
        if (key == "W")
        {
            xmlWriter.WriteAttributeString(StringResolver.Decode(-75600934).ToLower(), ObjectToString(value));
            return;
        }
        if (key == StringResolver.Decode(-75519493))
        {
            xmlWriter.WriteAttributeString(StringResolver.Decode(-75591402), ObjectToString(value));
            return;
        }
        if (key == StringResolver.Decode(-75574636))
        {
            string color = ColorToHex(value);
            if (!string.IsNullOrEmpty(color))
            {
                xmlWriter.WriteAttributeString(StringResolver.Decode(-75591678), color);
            }
            return;
        }
        if (key == StringResolver.Decode(-75575528))
        {
            xmlWriter.WriteAttributeString(StringResolver.Decode(-75591261), ObjectToString(value));
            return;
        }
        // An array must have exactly two items to become two attributes. A single name fills only
        // the first attribute, and any other shape writes nothing.
        if (key == StringResolver.Decode(-75577386))
        {
            if (value is ObjectArray2)
            {
                var endings = value as ObjectArray2;
                if (endings.GetCount() != 2) return;
                xmlWriter.WriteAttributeString(StringResolver.Decode(-75516987), ObjectToString(endings.GetChildren()[0]));
                xmlWriter.WriteAttributeString(StringResolver.Decode(-75591224), ObjectToString(endings.GetChildren()[1]));
                return;
            }
            if (!(value is PdfName)) return;
            xmlWriter.WriteAttributeString(StringResolver.Decode(-75516987), ObjectToString(value));
            return;
        }
        if (key == StringResolver.Decode(-75748744))
        {
            xmlWriter.WriteAttributeString(StringResolver.Decode(-75591348), ObjectToString(value));
            return;
        }
        if (key == StringResolver.Decode(-75577359))
        {
            xmlWriter.WriteAttributeString(StringResolver.Decode(-75591420), ObjectToString(value));
            return;
        }
        if (key == StringResolver.Decode(-75578705))
        {
            xmlWriter.WriteAttributeString(StringResolver.Decode(-75528125).ToLower(), ObjectToString(value));
            return;
        }
        if (key == StringResolver.Decode(-75578225))
        {
            xmlWriter.WriteAttributeString(StringResolver.Decode(-75591312), ObjectToString(value));
            return;
        }
        if (key == StringResolver.Decode(-75575562))
        {
            // This key keeps its exact case as the attribute name, whereas the two keys at the
            // next shared branch are lowercased.
            xmlWriter.WriteAttributeString(key, ObjectToString(value));
            return;
        }
        if (key == StringResolver.Decode(-75575535))
        {
            xmlWriter.WriteAttributeString(StringResolver.Decode(-75591236), ObjectToString(value).ToLower());
            return;
        }
        if (key == StringResolver.Decode(-75528125))
        {
            xmlWriter.WriteAttributeString(StringResolver.Decode(-75591646), ObjectToString(value));
            return;
        }
        if (key == StringResolver.Decode(-75575612))
        {
            xmlWriter.WriteAttributeString(StringResolver.Decode(-75526513).ToLower(), ObjectToString(value));
            return;
        }
        if (key == StringResolver.Decode(-75575781) || key == StringResolver.Decode(-75526475))
        {
            xmlWriter.WriteAttributeString(key.ToLower(), ObjectToString(value));
            return;
        }
        if (key == StringResolver.Decode(-75609468))
        {
            xmlWriter.WriteAttributeString(StringResolver.Decode(-75591623), ObjectToString(value));
            return;
        }
        if (key == StringResolver.Decode(-75578127))
        {
            xmlWriter.WriteAttributeString(StringResolver.Decode(-75591341), ObjectToString(value));
            return;
        }
        if (key == StringResolver.Decode(-75578236))
        {
            xmlWriter.WriteAttributeString(StringResolver.Decode(-75591322), ObjectToString(value));
            return;
        }
        if (key == StringResolver.Decode(-75563757))
        {
            xmlWriter.WriteAttributeString(StringResolver.Decode(-75624848).ToLower(), ObjectToString(value));
            return;
        }
        // Most of these keys are the ones WriteDictionaryContent emits as child elements or
        // GetTypeName uses for the element name. Writing them as attributes too would duplicate
        // them.
        if (key == StringResolver.Decode(-75519733)
            || key == StringResolver.Decode(-75578373)
            || key == StringResolver.Decode(-75574993)
            || key == StringResolver.Decode(-75576724)
            || key == StringResolver.Decode(-75591584)
            || key == StringResolver.Decode(-75527449)
            || key == StringResolver.Decode(-75591553)
            || key == StringResolver.Decode(-75609455)
            || key == StringResolver.Decode(-75671123)
            || key == StringResolver.Decode(-75574916)
            || key == StringResolver.Decode(-75527467)
            || key == StringResolver.Decode(-75575036))
        {
            return;
        }
        // Fallback: the lowercased key with its string form. Any type ObjectToString does not
        // handle yields an empty attribute value.
        xmlWriter.WriteAttributeString(key.ToLower(), ObjectToString(value));
    }

    /// <summary>
    /// Skips null or empty values. The value is emitted unescaped, so callers escape it first where
    /// needed.
    /// </summary>
    private void WriteRawElement(XmlTextWriter xmlWriter, string key, string value)
    {
        var val = value;
        if (!String.IsNullOrEmpty(val))
        {
            xmlWriter.WriteStartElement(key);
            xmlWriter.WriteRaw(val);
            xmlWriter.WriteEndElement();
        }
    }

    /// <summary>
    /// Reads the first three array items as NumericValue and scales each by 255. Convert.ToInt32
    /// rounds half to even, so 0.5 gives 127.5, then 128. Each channel is formatted with a
    /// StringResolver format string, one-character results are left-padded with a fixed prefix, and
    /// everything follows a fixed leading string. Items past the third are ignored.
    /// </summary>
    private string ColorToHex(PdfObject2 value)
    {
        string color = string.Empty;
        if (value != null)
        {
            var components = value as ObjectArray2;
            if (components == null || components.GetCount() < 3)
            {
                return color;
            }
            int channel = Convert.ToInt32((components.GetChildren()[0] as NumericValue).FloatValue() * 255f);
            string red = channel.ToString(StringResolver.Decode(-75685407));
            channel = Convert.ToInt32((components.GetChildren()[1] as NumericValue).FloatValue() * 255f);
            string green = channel.ToString(StringResolver.Decode(-75685407));
            channel = Convert.ToInt32((components.GetChildren()[2] as NumericValue).FloatValue() * 255f);
            string blue = channel.ToString(StringResolver.Decode(-75685407));
            color = StringResolver.Decode(-75684154)
                + (red.Length == 1 ? StringResolver.Decode(-75684773) + red : red)
                + (green.Length == 1 ? StringResolver.Decode(-75684773) + green : green)
                + (blue.Length == 1 ? StringResolver.Decode(-75684773) + blue : blue);
        }
        return color;
    }

    /// <summary>
    /// Renders names, hidden flags, text, arrays and numbers; every other type, a reference
    /// included, yields an empty string. Arrays are joined recursively with a separator, e.g. [1 2
    /// 3] gives 1 sep 2 sep 3. Numbers always go through FloatValue with invariant formatting, so
    /// 0.5 never prints with a comma.
    /// </summary>
    private string ObjectToString(PdfObject2 value)
    {
        string text = string.Empty;
        if (value is PdfName)
        {
            text = (value as PdfName).GetName();
        }
        else if (value is AnnotationItem)
        {
            text = (value as AnnotationItem).IsHidden() ? StringResolver.Decode(-75591392) : StringResolver.Decode(-75570038);
        }
        else if (value is TextValue)
        {
            text = (value as TextValue).GetText();
        }
        else if (value is ObjectArray2)
        {
            var array = value as ObjectArray2;
            if (array.GetChildren().Count > 0)
            {
                text = ObjectToString(array.GetChildren()[0]);
                for (int i = 1; i < array.GetChildren().Count; i++)
                {
                    text = text + StringResolver.Decode(-75670775) + ObjectToString(array.GetChildren()[i]);
                }
            }
        }
        else if (value is NumericValue)
        {
            text = (value as NumericValue).FloatValue().ToString(CultureInfo.InvariantCulture);
        }
        return text;
    }

    /// <summary>
    /// Returns the name stored under one key, or an empty string when the key is missing or its
    /// value is not a PdfName. WriteElement treats an empty result as a signal to write nothing.
    /// </summary>
    private string GetTypeName(PropertyBag3 dictionary)
    {
        string typeName = string.Empty;
        if (dictionary.ContainsKey2(StringResolver.Decode(-75527467)))
        {
            var name = dictionary.GetValue(StringResolver.Decode(-75527467)) as PdfName;
            if (name != null)
            {
                typeName = name.GetName();
            }
        }
        return typeName;
    }

    /// <summary>
    /// Escapes only &amp;, &lt; and &gt;, doing &amp; first so the entities it creates are not
    /// escaped again; for example "a&lt;b&amp;c" becomes "a&amp;lt;b&amp;amp;c". Quotes are left as
    /// is, which is enough for element content. Null and empty input is returned unchanged.
    /// </summary>
    private static string EscapeText(string str)
    {
        if (String.IsNullOrEmpty(str))
        {
            return str;
        }
        return str.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;");
    }

    /// <summary>
    /// Applies two ordered substitutions of StringResolver strings. The input must be non-null.
    /// </summary>
    private string EscapeLineBreaks(string str)
    {
        str = str.Replace(StringResolver.Decode(-75684075), StringResolver.Decode(-75627285));
        str = str.Replace(StringResolver.Decode(-75684059), StringResolver.Decode(-75627290));
        return str;
    }
}
