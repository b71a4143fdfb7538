/*
 * Builds PDF annotation dictionaries from an XML document and attaches them to the pages of a
 * PdfDocument3. The constructor loads the XML. ImportAnnotations then checks the root tag and
 * walks every element tagged with the lower-cased StringResolver.Decode(-75575491). It hands each
 * child element to ImportPageAnnotation, which picks the page from an attribute, builds the
 * annotation through CreateAnnotation and appends an indirect reference to the page's array. Names
 * and reply-to texts are collected in two fields while pages are read, and replies are linked only
 * after every page is done. Generic stream, dictionary and array elements are rebuilt recursively
 * by ReadEntry and ReadArrayItem.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Text;
using System.Xml;

/// <summary>
/// Holds one loaded XML document and the target PDF. All parsing state except the name and reply
/// collections is local to the methods, and those two collections are emptied at the end of
/// ImportAnnotations.
/// </summary>
internal sealed class AnnotationImporter
{
    #region Variables

    /// <summary>
    /// Target whose page list receives the annotations; the constructor refuses null, so the
    /// methods use it without further checks.
    /// </summary>
    private PdfDocument3 document;

    /// <summary>
    /// Stream passed to the constructor; the XML is read from it once, at construction, and later
    /// methods work only on xmlDocument.
    /// </summary>
    private Stream inputStream;

    /// <summary>
    /// Parsed XML, loaded in the constructor with no resolver and walked by ImportAnnotations.
    /// </summary>
    private XmlDocument xmlDocument;

    /// <summary>
    /// Text placed in front of the inner XML of the child element handled by the
    /// StringResolver.Decode(-75590862) branch of ReadChildElements.
    /// </summary>
    private string contentPrefix = StringResolver.Decode(-75591362);

    /// <summary>
    /// Maps each non-empty annotation name text to the reference registered for it. A later
    /// annotation with the same name replaces the earlier one. ImportAnnotations looks reply-to
    /// texts up here and then clears the map.
    /// </summary>
    private Dictionary<string, ValueReference> namedAnnotations = new Dictionary<string, ValueReference>();

    /// <summary>
    /// Annotations that held both a name and a reply-to text when they were registered; their
    /// reply-to text is rewritten once all pages are read.
    /// </summary>
    private List<PropertyBag3> pendingReplies = new List<PropertyBag3>();

    #endregion

    #region Constructors

    /// <summary>
    /// Checks the document before touching the stream, so a null pdfDocument throws
    /// ArgumentNullException without reading anything. Load parses the whole stream here, so
    /// malformed XML fails in the constructor with the XmlDocument exception, not during import.
    /// </summary>
    internal AnnotationImporter(Stream stream, PdfDocument3 pdfDocument)
    {
        if (pdfDocument != null)
        {
            this.document = pdfDocument;
        }
        else
        {
            throw new ArgumentNullException(StringResolver.Decode(-75591974));
        }
        this.inputStream = stream;
        this.xmlDocument = new XmlDocument();
        // A null XmlResolver keeps Load from fetching external DTDs or entities that the input
        // refers to.
        this.xmlDocument.XmlResolver = null;
        this.xmlDocument.Load(stream);
    }

    #endregion

    #region Methods

    /// <summary>
    /// Runs the whole import. Nothing happens unless a document node and a root element exist.
    /// CheckRootElement throws before any page is changed if the root tag is wrong. Element
    /// children of each page-group element are imported in document order, so annotations reach the
    /// page arrays in XML order.
    /// </summary>
    internal void ImportAnnotations()
    {
        if (this.xmlDocument != null && this.xmlDocument.NodeType == XmlNodeType.Document)
        {
            XmlElement root = this.xmlDocument.DocumentElement;
            TextValue replyName;
            if (root != null && root.NodeType == XmlNodeType.Element)
            {
                this.CheckRootElement(root);
                // GetElementsByTagName searches all descendants, not only direct children of the
                // root, and matches the lower-cased tag exactly because XML names are
                // case-sensitive.
                XmlNodeList pages = root.GetElementsByTagName(StringResolver.Decode(-75575491).ToLower());
                if (pages != null && pages.Count > 0)
                {
                    foreach (XmlNode page in pages)
                    {
                        // Text, comment and whitespace nodes under a page group are skipped; only
                        // elements become annotations.
                        foreach (XmlNode child in page)
                        {
                            if (child.NodeType == XmlNodeType.Element)
                            {
                                this.ImportPageAnnotation(child as XmlElement);
                            }
                        }
                    }
                }
            }
            // Reply linking waits until every page is processed, so a reply can refer to an
            // annotation that appears later in the XML. Example: a reply on page 0 that names an
            // annotation defined on page 3 still finds it in namedAnnotations here.
            if (this.pendingReplies.Count > 0)
            {
                foreach (PropertyBag3 reply in this.pendingReplies)
                {
                    replyName = reply.GetValue(StringResolver.Decode(-75578735)) as TextValue;
                    if (replyName != null && !string.IsNullOrEmpty(replyName.acky()))
                    {
                        // A known name replaces the text value with the ValueReference of the
                        // named annotation. An unknown name removes the entry, so no reply-to
                        // entry is left holding plain text.
                        if (this.namedAnnotations.ContainsKey(replyName.acky()))
                        {
                            reply.SetValue(StringResolver.Decode(-75578735), this.namedAnnotations[replyName.acky()]);
                        }
                        else
                        {
                            reply.Remove(StringResolver.Decode(-75578735));
                        }
                    }
                }
            }
            // Clearing both collections here means names from one import can't resolve replies in
            // a later call.
            this.namedAnnotations.Clear();
            this.pendingReplies.Clear();
        }
    }

    /// <summary>
    /// Imports one annotation element. The page number comes from an attribute and must lie in the
    /// range from 0 up to, but not including, GetPages().mqo(). Elements without the attribute or
    /// outside the range are skipped. The annotation is wrapped in a ValueReference, so the page
    /// array holds an indirect object, and the same reference is the one stored for name lookup.
    /// </summary>
    private void ImportPageAnnotation(XmlElement element)
    {
        int pageIndex = -1;
        if (element != null)
        {
            if (element.HasAttributes && element.HasAttribute(StringResolver.Decode(-75619295).ToLower()))
            {
                XmlAttribute attribute = element.Attributes[StringResolver.Decode(-75619295).ToLower()];
                if (attribute != null && !string.IsNullOrEmpty(attribute.Value))
                {
                    // int.TryParse writes 0 into pageIndex when the text isn't an integer,
                    // replacing the -1 start value, so such text is treated as index 0.
                    int.TryParse(attribute.Value, out pageIndex);
                    if (pageIndex >= 0 && pageIndex < this.document.GetPages().mqo())
                    {
                        PropertyBag3 annotation = this.CreateAnnotation(element, pageIndex);
                        if (annotation.CountEntries() > 0)
                        {
                            ValueReference reference = new ValueReference(annotation);
                            // Only annotations that got a name entry from ReadAttributes are
                            // registered for reply lookup.
                            if (annotation.ContainsKey2(StringResolver.Decode(-75578705)))
                            {
                                this.RegisterNamedAnnotation(reference, annotation);
                            }
                            // Works on the PropertyBag3 returned by hyn() for this page; a null
                            // result skips the append.
                            PropertyBag3 page = this.document.GetPages()[pageIndex].hyn();
                            if (page != null)
                            {
                                // A page with no entry under this key first gets a new empty
                                // array, so the lookup below always finds a value.
                                if (!page.ContainsKey2(StringResolver.Decode(-75575491)))
                                {
                                    page.SetValue(StringResolver.Decode(-75575491), new ObjectArray2());
                                }
                                PdfObject2 value = page.GetValue(StringResolver.Decode(-75575491));
                                // The entry may be stored directly or through a ValueReference,
                                // and the reference is unwrapped so both forms reach the same
                                // ObjectArray2. Any other type leaves annotations null and nothing
                                // is appended.
                                ObjectArray2 annotations = (value is ValueReference ? (object)((ValueReference)value).GetValue() : value) as ObjectArray2;
                                if (annotations != null)
                                {
                                    // The annotation is appended before AddPopup runs, so its
                                    // popup always comes right after it in the page array.
                                    annotations.GetChildren().Add(reference);
                                    this.AddPopup(annotations, reference, annotation);
                                    // Marks the array as changed after both additions.
                                    annotations.MarkDirty();
                                }
                            }
                        }
                    }
                }
            }
        }
    }

    /// <summary>
    /// Builds a stream object from its child elements, each read as a keyed entry by ReadEntry; a
    /// data child fills the stream's bytes. An element with no children gives an empty stream.
    /// </summary>
    private PdfStream2 CreateStream(XmlElement element)
    {
        XmlElement current = null;
        PdfStream2 stream = new PdfStream2();
        if (element.HasChildNodes)
        {
            foreach (XmlElement child in element)
            {
                current = child;
                this.ReadEntry(stream, current);
            }
        }
        return stream;
    }

    /// <summary>
    /// Same walk as CreateStream, but into a plain dictionary. Data children have no effect here
    /// because ReadEntry writes bytes only into a PdfStream2 target.
    /// </summary>
    private PropertyBag3 CreateDictionary(XmlElement element)
    {
        XmlElement current = null;
        PropertyBag3 dictionary = new PropertyBag3();
        if (element.HasChildNodes)
        {
            foreach (XmlElement child in element)
            {
                current = child;
                this.ReadEntry(dictionary, current);
            }
        }
        return dictionary;
    }

    /// <summary>
    /// Builds an array whose items come from ReadArrayItem in child order. Children without a
    /// usable value are left out, so the array can be shorter than the child list.
    /// </summary>
    private ObjectArray2 CreateArray(XmlElement element)
    {
        XmlElement current = null;
        ObjectArray2 array = new ObjectArray2();
        if (element.HasChildNodes)
        {
            foreach (XmlElement child in element)
            {
                current = child;
                this.ReadArrayItem(array, current);
            }
        }
        return array;
    }

    /// <summary>
    /// Reads the value attribute as a float. A missing or unparsable attribute returns null, which
    /// SetNamedEntry and AddItem then drop.
    /// </summary>
    private NumericValue CreateFloat(XmlElement element)
    {
        if (element.HasAttribute(StringResolver.Decode(-75591505)))
        {
            float value;
            if (float.TryParse(element.Attributes[StringResolver.Decode(-75591505)].Value, out value))
            {
                return new NumericValue(value);
            }
        }
        return null;
    }

    /// <summary>
    /// Integer form of CreateFloat with the same null rule; text such as "1.5" fails int.TryParse
    /// and gives null.
    /// </summary>
    private NumericValue CreateInt(XmlElement element)
    {
        if (element.HasAttribute(StringResolver.Decode(-75591505)))
        {
            int value;
            if (int.TryParse(element.Attributes[StringResolver.Decode(-75591505)].Value, out value))
            {
                return new NumericValue(value);
            }
        }
        return null;
    }

    /// <summary>
    /// Wraps the raw value attribute as a name without parsing it. Only a missing attribute gives
    /// null; an empty attribute still gives a name.
    /// </summary>
    private PdfName CreateName(XmlElement element)
    {
        if (element.HasAttribute(StringResolver.Decode(-75591505)))
        {
            return new PdfName(element.Attributes[StringResolver.Decode(-75591505)].Value);
        }
        return null;
    }

    /// <summary>
    /// The lower-cased value is compared with one string. Every other value, including an empty
    /// one, gives false rather than null.
    /// </summary>
    private AnnotationItem CreateBoolean(XmlElement element)
    {
        if (element.HasAttribute(StringResolver.Decode(-75591505)))
        {
            return new AnnotationItem(element.GetAttribute(StringResolver.Decode(-75591505)).ToLower() == StringResolver.Decode(-75673253) ? true : false);
        }
        return null;
    }

    /// <summary>
    /// Returns bytes for a data element only when its inner text is non-empty and both attributes
    /// are present. Two attribute pairs are recognised: one passes the text through
    /// Encoding.Default, which on .NET Framework is the system ANSI code page, and the other hands
    /// it to DecodeData. Any other pair yields null, and the element adds nothing.
    /// </summary>
    private byte[] ReadData(XmlElement element)
    {
        if (!string.IsNullOrEmpty(element.InnerText))
        {
            if (element.HasAttribute(StringResolver.Decode(-75590657)) && element.HasAttribute(StringResolver.Decode(-75591983)))
            {
                string encoding = element.GetAttribute(StringResolver.Decode(-75590657));
                string encodingType = element.GetAttribute(StringResolver.Decode(-75591983));

                if (encoding != null && encodingType != null)
                {
                    if (encoding == StringResolver.Decode(-75591435) && encodingType == StringResolver.Decode(-75591548))
                    {
                        return Encoding.Default.GetBytes(element.InnerText);
                    }
                    else if (encoding == StringResolver.Decode(-75590827) && encodingType == StringResolver.Decode(-75590813))
                    {
                        return this.DecodeData(element.InnerText);
                    }
                }
            }
        }
        return null;
    }

    /// <summary>
    /// Reads one typed child element into target under the key named by its key attribute. The tag
    /// picks the kind: streams and dictionaries are stored as indirect ValueReference objects,
    /// while arrays, numbers, names and booleans are stored directly. CreateStream and
    /// CreateDictionary call back into this method, so nesting depth follows the XML. Returns
    /// target unchanged when the element or its name is null.
    /// </summary>
    private PropertyBag3 ReadEntry(PropertyBag3 target, XmlElement element)
    {
        if (element != null)
        {
            string name = element.Name;
            if (name != null)
            {
                if (name == StringResolver.Decode(-75591441))
                {
                    PdfStream2 stream = this.CreateStream(element);
                    if (stream != null)
                    {
                        ValueReference reference = new ValueReference(stream);
                        this.SetNamedEntry(reference, target, element);
                    }
                }
                else if (name == StringResolver.Decode(-75591462))
                {
                    PropertyBag3 dictionary = this.CreateDictionary(element);
                    if (dictionary != null)
                    {
                        ValueReference reference = new ValueReference(dictionary);
                        this.SetNamedEntry(reference, target, element);
                    }
                }
                else if (name == StringResolver.Decode(-75591596))
                {
                    ObjectArray2 array = this.CreateArray(element);
                    this.SetNamedEntry(array, target, element);
                }
                else if (name == StringResolver.Decode(-75591602))
                {
                    NumericValue floatValue = this.CreateFloat(element);
                    this.SetNamedEntry(floatValue, target, element);
                }
                else if (name == StringResolver.Decode(-75591504))
                {
                    NumericValue intValue = this.CreateInt(element);
                    this.SetNamedEntry(intValue, target, element);
                }
                else if (name == StringResolver.Decode(-75591515))
                {
                    PdfName nameValue = this.CreateName(element);
                    this.SetNamedEntry(nameValue, target, element);
                }
                else if (name == StringResolver.Decode(-75591536))
                {
                    AnnotationItem boolValue = this.CreateBoolean(element);
                    this.SetNamedEntry(boolValue, target, element);
                }
                else if (name == StringResolver.Decode(-75590818))
                {
                    // A data element never adds a key. It fills the bytes of the stream being
                    // built, and it is ignored when target isn't a PdfStream2 or the data is
                    // empty.
                    byte[] data = this.ReadData(element);
                    if (data != null && data.Length > 0)
                    {
                        PdfStream2 stream = target as PdfStream2;
                        if (stream != null)
                        {
                            stream.SetBytes(data);

                            // The stream's entry under StringResolver.Decode(-75527467) decides
                            // the follow-up. A name equal to StringResolver.Decode(-75517583)
                            // leads to SetNew(false); in every other case the two entries below
                            // are removed if present. This runs for each data child, so only
                            // entries read before it are checked or removed.
                            bool isKnownType = false;
                            if (stream.ContainsKey2(StringResolver.Decode(-75527467)))
                            {
                                PdfName type = stream.GetValue(StringResolver.Decode(-75527467)) as PdfName;
                                if (type != null && type.GetName() == StringResolver.Decode(-75517583))
                                {
                                    isKnownType = true;
                                }
                            }

                            if (isKnownType)
                            {
                                stream.SetNew(false);
                            }
                            else
                            {
                                if (stream.ContainsKey2(StringResolver.Decode(-75624396)))
                                {
                                    stream.Remove(StringResolver.Decode(-75624396));
                                }

                                if (stream.ContainsKey2(StringResolver.Decode(-75501114)))
                                {
                                    stream.Remove(StringResolver.Decode(-75501114));
                                }
                            }
                        }
                    }
                }
            }
        }
        return target;
    }

    /// <summary>
    /// Builds a border dictionary from the annotation element's own attributes and attaches it only
    /// if at least one entry was set. A width that parses becomes a float entry. The style
    /// attribute maps six accepted texts to style values; any other text leaves style empty, so
    /// neither style nor dash data is written.
    /// </summary>
    private void ReadBorderStyle(PropertyBag3 annotation, XmlElement element)
    {
        PropertyBag3 border = new PropertyBag3();

        if (element.HasAttribute(StringResolver.Decode(-75600934).ToLower()))
        {
            float width;
            if (float.TryParse(element.Attributes[StringResolver.Decode(-75600934).ToLower()].Value, out width))
            {
                border.SetFloat(StringResolver.Decode(-75685414), width);
            }
        }

        // Stays true for five of the six styles. The last style clears it, which changes both the
        // extra value read (intensity instead of dashes) and the annotation key the dictionary is
        // stored under.
        bool isBorderStyle = true;
        if (element.HasAttribute(StringResolver.Decode(-75563585)))
        {
            string style = string.Empty;
            XmlAttribute attribute = element.Attributes[StringResolver.Decode(-75563585)];
            string attributeValue = attribute.Value;
            if (attributeValue == StringResolver.Decode(-75591225))
            {
                style = StringResolver.Decode(-75684883);
            }
            else if (attributeValue == StringResolver.Decode(-75591185))
            {
                style = StringResolver.Decode(-75685778);
            }
            else if (attributeValue == StringResolver.Decode(-75591173))
            {
                style = StringResolver.Decode(-75685317);
            }
            else if (attributeValue == StringResolver.Decode(-75591286))
            {
                style = StringResolver.Decode(-75685020);
            }
            else if (attributeValue == StringResolver.Decode(-75620864))
            {
                style = StringResolver.Decode(-75685872);
            }
            else if (attributeValue == StringResolver.Decode(-75591214))
            {
                style = StringResolver.Decode(-75684922);
                isBorderStyle = false;
            }

            if (!string.IsNullOrEmpty(style))
            {
                border.SetKeyText(StringResolver.Decode(-75685778), style);

                // Intensity is tried only for the style that cleared isBorderStyle. Dash values
                // from ParseFloats are stored only when at least one number parses; for example, a
                // single "3" gives a one-item array.
                if (!isBorderStyle && element.HasAttribute(StringResolver.Decode(-75591277)))
                {
                    attribute = element.Attributes[StringResolver.Decode(-75591277)];
                    float intensity;
                    if (float.TryParse(attribute.Value, out intensity))
                    {
                        border.SetFloat(StringResolver.Decode(-75685020), intensity);
                    }
                }
                else if (element.HasAttribute(StringResolver.Decode(-75591290)))
                {
                    attribute = element.Attributes[StringResolver.Decode(-75591290)];
                    float[] dashes = this.ParseFloats(attribute.Value);
                    if (dashes != null && dashes.Length > 0)
                    {
                        border.SetEntry(style, new ObjectArray2(dashes));
                    }
                }
            }
        }

        // With no parsed width and no recognised style the dictionary stays empty and is dropped,
        // so the annotation gets no border entry.
        if (border.CountEntries() > 0)
        {
            annotation.SetEntry(isBorderStyle ? StringResolver.Decode(-75575025) : StringResolver.Decode(-75519971), new ValueReference(border));
        }
        else
        {
            border.Clear5();
            border.Enabled(false);
            border = null;
        }
    }

    /// <summary>
    /// Handles the annotation element's child elements: the lower-cased tag picks the branch and
    /// unknown tags are skipped. These entries are written after ReadAttributes, so a child that
    /// writes the same key as an attribute wins. element is the annotation element itself; it is
    /// passed to ReadAttachmentData so attachment details come from its attributes, not from the
    /// child's.
    /// </summary>
    private void ReadChildElements(PropertyBag3 target, XmlElement element, int pageIndex)
    {
        if (element.HasChildNodes)
        {
            foreach (XmlNode child in element.ChildNodes)
            {
                if (child.NodeType != XmlNodeType.Element)
                {
                    continue;
                }
                string name = child.Name.ToLower();
                if (name == null)
                {
                    continue;
                }

                // A nested popup is built with its parent's page index and stored under the popup
                // key; AddPopup later places it in the page array and links it back. A popup child
                // without attributes is ignored.
                if (name == StringResolver.Decode(-75567674))
                {
                    XmlElement popupElement = child as XmlElement;
                    if (popupElement.HasAttributes)
                    {
                        PropertyBag3 popup = this.CreateAnnotation(popupElement, pageIndex);
                        if (popup.CountEntries() > 0)
                        {
                            ValueReference popupReference = new ValueReference(popup);
                            target.SetEntry(StringResolver.Decode(-75575358), popupReference);
                            // Popups can carry a name too, so replies may point at them.
                            if (popup.ContainsKey2(StringResolver.Decode(-75578705)))
                            {
                                this.RegisterNamedAnnotation(popupReference, popup);
                            }
                        }
                    }
                }
                else if (name == StringResolver.Decode(-75591968))
                {
                    // InnerXml keeps markup, so child elements of this tag are stored as text. The
                    // two replacements are the same pair that Unescape applies to attribute
                    // values.
                    string contents = child.InnerXml;
                    if (string.IsNullOrEmpty(contents))
                    {
                        continue;
                    }
                    contents = contents.Replace(StringResolver.Decode(-75627285), StringResolver.Decode(-75684075));
                    contents = contents.Replace(StringResolver.Decode(-75627290), StringResolver.Decode(-75684059));
                    target.SetText(StringResolver.Decode(-75671123), contents);
                }
                else if (name == StringResolver.Decode(-75590862))
                {
                    if (string.IsNullOrEmpty(child.InnerXml))
                    {
                        continue;
                    }
                    // contentPrefix is placed in front of the inner XML; an empty child sets
                    // nothing.
                    target.SetText(StringResolver.Decode(-75578373), this.contentPrefix + child.InnerXml);
                }
                else if (name == StringResolver.Decode(-75590911))
                {
                    this.SetTextValue(target, StringResolver.Decode(-75574993), child.InnerText);
                }
                else if (name == StringResolver.Decode(-75590791))
                {
                    this.SetTextValue(target, StringResolver.Decode(-75519733), child.InnerText);
                }
                else if (name == StringResolver.Decode(-75591949))
                {
                    if (string.IsNullOrEmpty(child.InnerText))
                    {
                        continue;
                    }
                    // Coordinates may be separated by commas or semicolons. Pieces that fail
                    // float.TryParse are dropped, and the list is stored only if its count is
                    // non-zero and even. Example: "10,20;30,40" gives four numbers and is stored,
                    // while "10,20,30" gives three and is discarded.
                    string[] parts = child.InnerText.Split(new char[] { ',', ';' });
                    if (parts == null || parts.Length == 0)
                    {
                        continue;
                    }
                    List<float> vertices = new List<float>();
                    foreach (string part in parts)
                    {
                        this.AddFloat(vertices, part);
                    }

                    if (vertices.Count > 0 && vertices.Count % 2 == 0)
                    {
                        target.SetEntry(StringResolver.Decode(-75574916), new ObjectArray2(vertices.ToArray()));
                    }
                }
                else if (name == StringResolver.Decode(-75591119))
                {
                    // The child's text carries a base64-encoded XML dictionary that
                    // ReadEncodedDictionary unpacks into target.
                    this.ReadEncodedDictionary(child, target);
                }
                else if (name == StringResolver.Decode(-75592062))
                {
                    if (!child.HasChildNodes)
                    {
                        continue;
                    }
                    // Each matching path child becomes one inner array of point numbers, and paths
                    // with an odd or zero count are left out. inkList is set even when no path
                    // survives, so the annotation can get an empty array whenever the child has
                    // child nodes.
                    ObjectArray2 inkList = new ObjectArray2();
                    foreach (XmlNode pathNode in child.ChildNodes)
                    {
                        if (pathNode.NodeType == XmlNodeType.Element)
                        {
                            XmlElement pathElement = pathNode as XmlElement;
                            if (pathElement != null && pathElement.Name.ToLower() == StringResolver.Decode(-75590892)
                                && !string.IsNullOrEmpty(pathElement.InnerText))
                            {
                                string[] pointParts = pathElement.InnerText.Split(new char[] { ',', ';' });
                                if (pointParts != null && pointParts.Length > 0)
                                {
                                    List<float> points = new List<float>();
                                    foreach (string pointPart in pointParts)
                                    {
                                        this.AddFloat(points, pointPart);
                                    }

                                    if (points.Count > 0 && points.Count % 2 == 0)
                                    {
                                        inkList.Add(new ObjectArray2(points.ToArray()));
                                    }
                                    points.Clear();
                                }
                            }
                        }
                    }
                    target.SetEntry(StringResolver.Decode(-75577517), inkList);
                }
                else if (name == StringResolver.Decode(-75664203))
                {
                    // The data is decoded and, depending on the subtype CreateAnnotation already
                    // set, turned into a file or a sound object.
                    this.ReadAttachmentData(child, target, element);
                }
            }
        }
    }

    /// <summary>
    /// Decodes the node text from base64 and parses it as XML with no resolver. The result is used
    /// only if the document has exactly one child node: a dictionary element whose key attribute
    /// equals StringResolver.Decode(-75574937) and that has children. Those children are read with
    /// ReadEntry into a new dictionary stored directly under that key. Convert.FromBase64String
    /// throws FormatException on text that isn't base64, Load throws on malformed XML, and neither
    /// is caught.
    /// </summary>
    private void ReadEncodedDictionary(XmlNode node, PropertyBag3 target)
    {
        if (!string.IsNullOrEmpty(node.InnerText))
        {
            byte[] bytes = Convert.FromBase64String(node.InnerText);
            if (bytes != null && bytes.Length > 0)
            {
                Stream stream = new MemoryStream(bytes);
                XmlDocument document = new XmlDocument();
                document.XmlResolver = null;
                document.Load(stream);
                if (document != null && document.HasChildNodes)
                {
                    XmlNodeList xmlNodeList = document.ChildNodes;
                    // XmlDocument.ChildNodes also counts an XML declaration or a top-level
                    // comment, so input that starts with a declaration has two nodes and is
                    // ignored.
                    if (xmlNodeList.Count == 1)
                    {
                        XmlElement root = xmlNodeList[0] as XmlElement;
                        if (root != null && root.Name == StringResolver.Decode(-75591462)
                            && root.HasAttribute(StringResolver.Decode(-75591471)) && root.Attributes[StringResolver.Decode(-75591471)].Value == StringResolver.Decode(-75574937)
                            && root.HasChildNodes)
                        {
                            PropertyBag3 dictionary = new PropertyBag3();
                            xmlNodeList = root.ChildNodes;
                            foreach (XmlElement xmlElement in xmlNodeList)
                            {
                                this.ReadEntry(dictionary, xmlElement);
                            }
                            // An empty result adds nothing, so any existing entry under the key is
                            // kept.
                            if (dictionary.CountEntries() > 0)
                            {
                                target.SetEntry(StringResolver.Decode(-75574937), dictionary);
                            }
                        }
                    }
                }
            }
        }
    }

    /// <summary>
    /// Decodes the node text with DecodeData and attaches it according to the annotation's subtype
    /// entry, which must already be present. Attributes come from element, the annotation element.
    /// Two subtypes are handled; any other subtype, or none, drops the data.
    /// </summary>
    private void ReadAttachmentData(XmlNode node, PropertyBag3 annotation, XmlElement element)
    {
        if (!string.IsNullOrEmpty(node.InnerText))
        {
            byte[] data = this.DecodeData(node.InnerText);
            if (data != null && data.Length > 0)
            {
                if (annotation.ContainsKey2(StringResolver.Decode(-75527467)))
                {
                    string subtype = (annotation.GetValue(StringResolver.Decode(-75527467)) as PdfName).GetName();
                    if (subtype == StringResolver.Decode(-75576303))
                    {
                        // File case. It builds a specification dictionary that receives the
                        // StringResolver.Decode(-75632535) attribute under two keys, plus an
                        // embedded stream holding the bytes and a parameters dictionary attached
                        // to that stream.
                        PropertyBag3 fileSpecification = new PropertyBag3();
                        fileSpecification.SetKeyText(StringResolver.Decode(-75527449), StringResolver.Decode(-75577735));

                        this.SetTextAttribute(fileSpecification, element, StringResolver.Decode(-75632535), StringResolver.Decode(-75684969));
                        this.SetTextAttribute(fileSpecification, element, StringResolver.Decode(-75632535), StringResolver.Decode(-75576959));

                        PdfStream2 embeddedFile = new PdfStream2();
                        PropertyBag3 parameters = new PropertyBag3();
                        // A size that parses as an int is written both into the parameters
                        // dictionary and onto the stream; a non-numeric size writes neither.
                        if (element.HasAttribute(StringResolver.Decode(-75527534).ToLower()))
                        {
                            int size;
                            if (int.TryParse(element.GetAttribute(StringResolver.Decode(-75527534).ToLower()), out size))
                            {
                                parameters.SetInt(StringResolver.Decode(-75527534), size);
                                embeddedFile.SetInt(StringResolver.Decode(-75592036), size);
                            }
                        }

                        this.SetTextAttribute(parameters, element, StringResolver.Decode(-75590743), StringResolver.Decode(-75526568));
                        this.SetTextAttribute(parameters, element, StringResolver.Decode(-75590754), StringResolver.Decode(-75526475));
                        embeddedFile.SetEntry(StringResolver.Decode(-75527551), parameters);

                        this.SetTextAttribute(embeddedFile, element, StringResolver.Decode(-75592043), StringResolver.Decode(-75527467));

                        embeddedFile.SetBytes(data);

                        // The file stream always gets this filter name, whereas the sound stream
                        // below gets it only when a matching attribute exists.
                        embeddedFile.SetFilterName(StringResolver.Decode(-75501101));
                        PropertyBag3 files = new PropertyBag3();
                        // The stream is linked indirectly from the files dictionary. That
                        // dictionary sits directly in the specification, and the specification is
                        // linked indirectly from the annotation.
                        files.SetEntry(StringResolver.Decode(-75684969), new ValueReference(embeddedFile));
                        fileSpecification.SetEntry(StringResolver.Decode(-75520332), files);
                        annotation.SetEntry(StringResolver.Decode(-75576724), new ValueReference(fileSpecification));
                        // Returning here keeps the sound branch from also running.
                        return;
                    }
                    if (subtype == StringResolver.Decode(-75576315))
                    {
                        // Sound case. Three integer attributes become stream entries when they
                        // parse, a fourth attribute is stored as a name when non-empty, and the
                        // bytes are set before the optional filter.
                        PdfStream2 sound = new PdfStream2();
                        sound.SetKeyText(StringResolver.Decode(-75527449), StringResolver.Decode(-75576315));

                        this.SetIntAttribute(sound, element, StringResolver.Decode(-75590714), StringResolver.Decode(-75685317));

                        this.SetIntAttribute(sound, element, StringResolver.Decode(-75516800), StringResolver.Decode(-75685821));

                        this.SetIntAttribute(sound, element, StringResolver.Decode(-75590691), StringResolver.Decode(-75684922));

                        if (element.HasAttribute(StringResolver.Decode(-75528045).ToLower()))
                        {
                            string value = element.GetAttribute(StringResolver.Decode(-75528045).ToLower());
                            if (!string.IsNullOrEmpty(value))
                            {
                                sound.SetKeyText(StringResolver.Decode(-75684984), value);
                            }
                        }

                        sound.SetBytes(data);
                        // Only the presence of this attribute is checked; its value is never read.
                        if (element.HasAttribute(StringResolver.Decode(-75501114).ToLower()))
                        {
                            sound.SetFilterName(StringResolver.Decode(-75501101));
                        }

                        annotation.SetEntry(StringResolver.Decode(-75576315), new ValueReference(sound));
                    }
                }
            }
        }
    }

    /// <summary>
    /// Copies an attribute into target as an int; an absent or unparsable attribute leaves target
    /// unchanged.
    /// </summary>
    private void SetIntAttribute(PropertyBag3 target, XmlElement element, string attributeName, string key)
    {
        if (element.HasAttribute(attributeName))
        {
            this.SetIntValue(target, key, element.GetAttribute(attributeName));
        }
    }

    /// <summary>
    /// Copies an attribute into target as text; an absent or empty attribute leaves target
    /// unchanged.
    /// </summary>
    private void SetTextAttribute(PropertyBag3 target, XmlElement element, string attributeName, string key)
    {
        if (element.HasAttribute(attributeName))
        {
            this.SetTextValue(target, key, element.GetAttribute(attributeName));
        }
    }

    /// <summary>
    /// Stores value under the key given by the element's key attribute. A null value, or an element
    /// without that attribute, is dropped silently, so unkeyed children of a dictionary or stream
    /// are built and then discarded.
    /// </summary>
    private void SetNamedEntry(PdfObject2 value, PropertyBag3 target, XmlElement element)
    {
        if (value != null)
        {
            if (element.HasAttribute(StringResolver.Decode(-75591471)))
            {
                target.SetEntry(element.GetAttribute(StringResolver.Decode(-75591471)), value);
            }
        }
    }

    /// <summary>
    /// Records reference under the annotation's name text. A missing or empty name registers
    /// nothing. A repeated name overwrites the earlier reference, so replies resolve to the last
    /// annotation with that name. Annotations that also carry a reply-to text are queued so
    /// ImportAnnotations can resolve them once every name is known.
    /// </summary>
    private void RegisterNamedAnnotation(ValueReference reference, PropertyBag3 annotation)
    {
        TextValue annotationName = annotation.GetValue(StringResolver.Decode(-75578705)) as TextValue;
        if (annotationName != null)
        {
            if (!string.IsNullOrEmpty(annotationName.acky()))
            {
                if (this.namedAnnotations.ContainsKey(annotationName.acky()))
                {
                    this.namedAnnotations[annotationName.acky()] = reference;
                }
                else
                {
                    this.namedAnnotations.Add(annotationName.acky(), reference);
                }
                if (annotation.ContainsKey2(StringResolver.Decode(-75578735)))
                {
                    this.pendingReplies.Add(annotation);
                }
            }
        }
    }

    /// <summary>
    /// Reads the start and end line-ending attributes through ParseLineEnding. If both are present,
    /// a two-name array of start then end is stored. If only one is present, that single value is
    /// stored as key text under the same key. If neither is present, nothing is written.
    /// </summary>
    private void ReadLineEndings(XmlElement element, PropertyBag3 annotation)
    {
        string start = string.Empty;
        if (element.HasAttribute(StringResolver.Decode(-75516987)))
        {
            XmlAttribute startAttribute = element.Attributes[StringResolver.Decode(-75516987)];
            // Unmatched text still yields LineEndingStyle.None, and its ToString text is
            // non-empty, so the attribute counts as present below.
            start = this.ParseLineEnding(startAttribute.Value).ToString();
        }
        string end = string.Empty;
        if (element.HasAttribute(StringResolver.Decode(-75591224)))
        {
            XmlAttribute endAttribute = element.Attributes[StringResolver.Decode(-75591224)];
            end = this.ParseLineEnding(endAttribute.Value).ToString();
        }
        if (!string.IsNullOrEmpty(start))
        {
            if (!string.IsNullOrEmpty(end))
            {
                ObjectArray2 endings = new ObjectArray2();
                endings.Add(new PdfName(start));
                endings.Add(new PdfName(end));
                annotation.SetEntry(StringResolver.Decode(-75577386), endings);
            }
            else
            {
                annotation.SetKeyText(StringResolver.Decode(-75577386), start);
            }
        }
        else if (!string.IsNullOrEmpty(end))
        {
            annotation.SetKeyText(StringResolver.Decode(-75577386), end);
        }
    }

    /// <summary>
    /// Order matters: border first, then attributes, then child elements. Later steps overwrite
    /// earlier ones on shared keys, and child readers see entries that were set before them.
    /// </summary>
    private void ReadAnnotationContent(PropertyBag3 annotation, XmlElement element, int pageIndex)
    {
        this.ReadBorderStyle(annotation, element);

        this.ReadAttributes(annotation, element.Attributes);

        this.ReadChildElements(annotation, element, pageIndex);
    }

    /// <summary>
    /// Appends the numbers of a comma-split text to list, but only when the text contains the
    /// StringResolver.Decode(-75670775) string. Unlike ParseFloats, a single number with no
    /// separator adds nothing. Pieces that fail float.TryParse are skipped.
    /// </summary>
    private void AddFloats(List<float> list, string text)
    {
        if (list != null && !string.IsNullOrEmpty(text) && text.Contains(StringResolver.Decode(-75670775)))
        {
            string[] numbers = text.Split(new char[] { ',' });
            foreach (string number in numbers)
            {
                float value;
                if (float.TryParse(number, out value))
                {
                    list.Add(value);
                }
            }
        }
    }

    /// <summary>
    /// Returns the parsed numbers, or null when none parse. Text containing the
    /// StringResolver.Decode(-75670775) string is split on commas and each piece is tried; other
    /// text is tried as one number. Example: four pieces of which one fails give three values, so
    /// the rectangle check in ReadAttributes, which needs exactly four, rejects them.
    /// </summary>
    private float[] ParseFloats(string text)
    {
        List<float> list = new List<float>();
        if (!string.IsNullOrEmpty(text))
        {
            if (text.Contains(StringResolver.Decode(-75670775)))
            {
                string[] array = text.Split(new char[] { ',' });
                foreach (string part in array)
                {
                    float value;
                    if (float.TryParse(part, out value))
                    {
                        list.Add(value);
                    }
                }
            }
            else
            {
                float number;
                if (float.TryParse(text, out number))
                {
                    list.Add(number);
                }
            }
        }
        if (list.Count > 0)
        {
            return list.ToArray();
        }
        return null;
    }

    /// <summary>
    /// Applies two fixed replacements in order; null or empty text is returned as is.
    /// </summary>
    private string Unescape(string text)
    {
        if (!string.IsNullOrEmpty(text))
        {
            text = text.Replace(StringResolver.Decode(-75627285), StringResolver.Decode(-75684075));
            text = text.Replace(StringResolver.Decode(-75627290), StringResolver.Decode(-75684059));
        }
        return text;
    }

    /// <summary>
    /// If the annotation holds a popup reference, the popup dictionary gets an entry pointing back
    /// to parent. The popup itself is then appended to the page array right after its parent. A
    /// popup value that isn't a ValueReference is left alone and not added.
    /// </summary>
    private void AddPopup(ObjectArray2 annotations, ValueReference parent, PropertyBag3 annotation)
    {
        if (annotation.ContainsKey2(StringResolver.Decode(-75575358)))
        {
            ValueReference popup = annotation.GetValue(StringResolver.Decode(-75575358)) as ValueReference;
            if (popup != null)
            {
                (popup.GetValue() as PropertyBag3).SetEntry(StringResolver.Decode(-75609455), parent);
                annotations.Add(popup);
            }
        }
    }

    /// <summary>
    /// Throws a plain Exception when the root's lower-cased tag doesn't match; it is called before
    /// any page is touched.
    /// </summary>
    private void CheckRootElement(XmlElement element)
    {
        if (element.Name.ToLower() != StringResolver.Decode(-75591078))
        {
            throw new Exception(StringResolver.Decode(-75592028));
        }
    }

    /// <summary>
    /// Array counterpart of ReadEntry. The same tags make the same kinds of items, but items need
    /// no key attribute, and data elements aren't handled, so they add nothing to an array. Streams
    /// and dictionaries are added as indirect references, other values directly, and AddItem skips
    /// nulls.
    /// </summary>
    private void ReadArrayItem(ObjectArray2 array, XmlElement element)
    {
        if (element != null)
        {
            string name = element.Name;
            if (name != null)
            {
                if (name == StringResolver.Decode(-75591441))
                {
                    PdfStream2 stream = this.CreateStream(element);
                    if (stream == null)
                    {
                        return;
                    }
                    this.AddItem(array, new ValueReference(stream));
                }
                else if (name == StringResolver.Decode(-75591462))
                {
                    PropertyBag3 dictionary = this.CreateDictionary(element);
                    if (dictionary == null)
                    {
                        return;
                    }
                    this.AddItem(array, new ValueReference(dictionary));
                }
                else if (name == StringResolver.Decode(-75591596))
                {
                    ObjectArray2 innerArray = this.CreateArray(element);
                    this.AddItem(array, innerArray);
                }
                else if (name == StringResolver.Decode(-75591602))
                {
                    NumericValue floatValue = this.CreateFloat(element);
                    this.AddItem(array, floatValue);
                }
                else if (name == StringResolver.Decode(-75591504))
                {
                    NumericValue intValue = this.CreateInt(element);
                    this.AddItem(array, intValue);
                }
                else if (name == StringResolver.Decode(-75591515))
                {
                    PdfName nameValue = this.CreateName(element);
                    this.AddItem(array, nameValue);
                }
                else if (name == StringResolver.Decode(-75591536))
                {
                    AnnotationItem boolValue = this.CreateBoolean(element);
                    this.AddItem(array, boolValue);
                }
            }
        }
    }

    /// <summary>
    /// Maps each attribute of the annotation element, by lower-cased name, to one annotation entry;
    /// unknown names are ignored. Text goes through SetTextValue, sometimes after Unescape, and
    /// numbers through TryParse, so empty or unparsable values leave the entry unset. The two
    /// colour attributes differ, because ColorTranslator.FromHtml throws on text it can't read.
    /// </summary>
    private void ReadAttributes(PropertyBag3 target, XmlAttributeCollection attributes)
    {
        foreach (XmlAttribute attribute in attributes)
        {
            string value = attribute.Value;
            string name = attribute.Name.ToLower();
            if (name == null)
            {
                continue;
            }

            if (name == StringResolver.Decode(-75591657))
            {
                this.SetTextValue(target, StringResolver.Decode(-75685696), value);
            }
            else if (name == StringResolver.Decode(-75591646))
            {
                if (!string.IsNullOrEmpty(value))
                {
                    target.SetKeyText(StringResolver.Decode(-75528125), value);
                }
            }
            else if (name == StringResolver.Decode(-75667581))
            {
                // This name entry is what ImportPageAnnotation and ReadChildElements check before
                // calling RegisterNamedAnnotation.
                this.SetTextValue(target, StringResolver.Decode(-75578705), value);
            }
            else if (name == StringResolver.Decode(-75592184))
            {
                if (!string.IsNullOrEmpty(value) && target != null)
                {
                    // True for either of two accepted texts, compared without lower-casing; any
                    // other non-empty value stores false.
                    target.SetBool(StringResolver.Decode(-75685308), value == StringResolver.Decode(-75673253) || value == StringResolver.Decode(-75591392));
                }
            }
            else if (name == StringResolver.Decode(-75592067))
            {
                float[] rectangle = this.ParseFloats(value);
                // Only exactly four numbers form the rectangle; three or five parsed values leave
                // it unset.
                if (rectangle != null && rectangle.Length == 4)
                {
                    target.SetEntry(StringResolver.Decode(-75575781), new ObjectArray2(rectangle));
                }
            }
            else if (name == StringResolver.Decode(-75626721))
            {
                // FromHtml accepts forms such as "#FF0000" or known colour names. DeviceColor
                // turns the result into the RGB component array stored on the annotation.
                Color color = ColorTranslator.FromHtml(value);
                DeviceColor deviceColor = new DeviceColor(color);
                target.SetEntry(StringResolver.Decode(-75684922), deviceColor.ToRgbComponents());
            }
            else if (name == StringResolver.Decode(-75592133))
            {
                if (!string.IsNullOrEmpty(value))
                {
                    // Separated flag words are combined with bitwise OR: the first is assigned and
                    // the rest are added, so words w1, w2, w3 give ParseFlag(w1) | ParseFlag(w2) |
                    // ParseFlag(w3). Unknown words yield AnnotationFlags.Default. A value without
                    // the separator string is parsed as one word.
                    AnnotationFlags result = AnnotationFlags.Default;
                    if (value.Contains(StringResolver.Decode(-75670775)))
                    {
                        string[] flagsArray = value.Split(new char[] { ',' });
                        for (int index = 0; index < flagsArray.Length; index++)
                        {
                            AnnotationFlags flag = this.ParseFlag(flagsArray[index]);
                            if (index == 0)
                            {
                                result = flag;
                            }
                            else
                            {
                                result |= flag;
                            }
                        }
                    }
                    else
                    {
                        result = this.ParseFlag(value);
                    }
                    target.SetInt(StringResolver.Decode(-75684969), (int)result);
                }
            }
            else if (name == StringResolver.Decode(-75592185))
            {
                this.SetTextValue(target, StringResolver.Decode(-75579202), value);
            }
            else if (name == StringResolver.Decode(-75592145))
            {
                // Unescape applies the same two replacements used for content child text.
                this.SetTextValue(target, StringResolver.Decode(-75685771), this.Unescape(value));
            }
            else if (name == StringResolver.Decode(-75592137))
            {
                // Only one exact value sets this entry; all other values are ignored.
                if (value == StringResolver.Decode(-75591870))
                {
                    target.SetKeyText(StringResolver.Decode(-75575535), StringResolver.Decode(-75623279));
                }
            }
            else if (name == StringResolver.Decode(-75591135))
            {
                // Stored as plain text at first; ImportAnnotations later swaps it for a reference
                // or removes it.
                this.SetTextValue(target, StringResolver.Decode(-75578735), value);
            }
            else if (name == StringResolver.Decode(-75591794))
            {
                float limit;
                if (float.TryParse(value, out limit))
                {
                    target.SetFloat(StringResolver.Decode(-75578127), limit);
                }
            }
            else if (name == StringResolver.Decode(-75591685))
            {
                this.SetFloatValue(target, StringResolver.Decode(-75748744), value);
            }
            else if (name == StringResolver.Decode(-75591724))
            {
                this.SetTextValue(target, StringResolver.Decode(-75526475), value);
            }
            else if (name == StringResolver.Decode(-75591402))
            {
                float number;
                if (float.TryParse(value, out number))
                {
                    target.SetFloat(StringResolver.Decode(-75519493), number);
                }
            }
            else if (name == StringResolver.Decode(-75591779))
            {
                this.SetTextValue(target, StringResolver.Decode(-75575612), this.Unescape(value));
            }
            else if (name == StringResolver.Decode(-75591420))
            {
                this.SetFloatArray(target, this.ParseFloats(value), StringResolver.Decode(-75577359));
            }
            else if (name == StringResolver.Decode(-75591322))
            {
                if (!string.IsNullOrEmpty(value))
                {
                    // The value is lower-cased before the comparison, so case doesn't matter here,
                    // unlike the boolean attribute above.
                    target.SetBool(StringResolver.Decode(-75578236), value.ToLower() == StringResolver.Decode(-75591392) ? true : false);
                }
            }
            else if (name == StringResolver.Decode(-75591752))
            {
                this.SetFloatArray(target, this.ParseFloats(value), StringResolver.Decode(-75574190));
            }
            else if (name == StringResolver.Decode(-75591761))
            {
                this.SetFloatArray(target, this.ParseFloats(value), StringResolver.Decode(-75563757));
            }
            else if (name == StringResolver.Decode(-75591261))
            {
                this.SetFloatArray(target, this.ParseFloats(value), StringResolver.Decode(-75575528));
            }
            else if (name == StringResolver.Decode(-75591737))
            {
                this.SetTextValue(target, StringResolver.Decode(-75579318), value);
            }
            else if (name == StringResolver.Decode(-75591678))
            {
                // Second colour attribute, read with the same FromHtml and DeviceColor steps as
                // the first.
                Color interiorColor = ColorTranslator.FromHtml(value);
                DeviceColor interiorDeviceColor = new DeviceColor(interiorColor);
                target.SetEntry(StringResolver.Decode(-75574636), interiorDeviceColor.ToRgbComponents());
            }
            else if (name == StringResolver.Decode(-75591623))
            {
                this.SetIntValue(target, StringResolver.Decode(-75609468), value);
            }
            else if (name == StringResolver.Decode(-75591755))
            {
                if (!string.IsNullOrEmpty(value))
                {
                    target.SetKeyText(StringResolver.Decode(-75575562), value);
                }
            }
            else if (name == StringResolver.Decode(-75591312))
            {
                if (!string.IsNullOrEmpty(value))
                {
                    target.SetKeyText(StringResolver.Decode(-75578225), value);
                }
            }
        }
    }

    /// <summary>
    /// Creates one annotation dictionary. The type entry is always set, the lower-cased tag picks
    /// the subtype, and four subtypes also read line endings. Only recognised tags go on to
    /// ReadAnnotationContent, so an unrecognised tag returns a dictionary that holds just the type
    /// entry.
    /// </summary>
    private PropertyBag3 CreateAnnotation(XmlElement element, int pageIndex)
    {
        PropertyBag3 annotation = new PropertyBag3();
        annotation.SetKeyText(StringResolver.Decode(-75527449), StringResolver.Decode(-75573006));

        bool isKnown = true;
        XmlAttributeCollection attributes = element.Attributes;

        string name = element.Name.ToLower();
        if (name == StringResolver.Decode(-75731133))
        {
            annotation.SetKeyText(StringResolver.Decode(-75527467), StringResolver.Decode(-75575299));
            // Both point attributes must exist. Each is read with AddFloats, and together they
            // must give exactly four numbers. Example: two pairs of two numbers give four and are
            // stored. If one attribute holds a single number with no separator, AddFloats adds
            // nothing for it, the count is 2, and nothing is stored.
            if (element.HasAttribute(StringResolver.Decode(-75650184)) && element.HasAttribute(StringResolver.Decode(-75588729)))
            {
                List<float> list = new List<float>();
                XmlAttribute pointAttribute = attributes[StringResolver.Decode(-75650184)];
                this.AddFloats(list, pointAttribute.Value);
                pointAttribute = attributes[StringResolver.Decode(-75588729)];
                this.AddFloats(list, pointAttribute.Value);
                if (list.Count == 4)
                {
                    annotation.SetEntry(StringResolver.Decode(-75685083), new ObjectArray2(list.ToArray()));
                }
                list.Clear();
                list = null;
            }
            this.ReadLineEndings(element, annotation);
        }
        else if (name == StringResolver.Decode(-75700961))
        {
            annotation.SetKeyText(StringResolver.Decode(-75527467), StringResolver.Decode(-75575328));
        }
        else if (name == StringResolver.Decode(-75567730))
        {
            annotation.SetKeyText(StringResolver.Decode(-75527467), StringResolver.Decode(-75575337));
        }
        else if (name == StringResolver.Decode(-75567706))
        {
            annotation.SetKeyText(StringResolver.Decode(-75527467), StringResolver.Decode(-75574956));
            this.ReadLineEndings(element, annotation);
        }
        else if (name == StringResolver.Decode(-75567724))
        {
            annotation.SetKeyText(StringResolver.Decode(-75527467), StringResolver.Decode(-75575416));
            this.ReadLineEndings(element, annotation);
        }
        else if (name == StringResolver.Decode(-75567773))
        {
            annotation.SetKeyText(StringResolver.Decode(-75527467), StringResolver.Decode(-75575398));
        }
        else if (name == StringResolver.Decode(-75567674))
        {
            annotation.SetKeyText(StringResolver.Decode(-75527467), StringResolver.Decode(-75575358));
        }
        else if (name == StringResolver.Decode(-75665529))
        {
            annotation.SetKeyText(StringResolver.Decode(-75527467), StringResolver.Decode(-75623356));
        }
        else if (name == StringResolver.Decode(-75567808))
        {
            annotation.SetKeyText(StringResolver.Decode(-75527467), StringResolver.Decode(-75575408));
            this.ReadLineEndings(element, annotation);
        }
        else if (name == StringResolver.Decode(-75567662))
        {
            annotation.SetKeyText(StringResolver.Decode(-75527467), StringResolver.Decode(-75575469));
        }
        else if (name == StringResolver.Decode(-75567789))
        {
            annotation.SetKeyText(StringResolver.Decode(-75527467), StringResolver.Decode(-75575389));
        }
        else if (name == StringResolver.Decode(-75567695))
        {
            annotation.SetKeyText(StringResolver.Decode(-75527467), StringResolver.Decode(-75575441));
        }
        else if (name == StringResolver.Decode(-75620864))
        {
            annotation.SetKeyText(StringResolver.Decode(-75527467), StringResolver.Decode(-75575373));
        }
        else if (name == StringResolver.Decode(-75563653))
        {
            annotation.SetKeyText(StringResolver.Decode(-75527467), StringResolver.Decode(-75575485));
        }
        else if (name == StringResolver.Decode(-75567643))
        {
            annotation.SetKeyText(StringResolver.Decode(-75527467), StringResolver.Decode(-75576303));
        }
        else if (name == StringResolver.Decode(-75567670))
        {
            annotation.SetKeyText(StringResolver.Decode(-75527467), StringResolver.Decode(-75576315));
        }
        else
        {
            isKnown = false;
        }

        // The subtype is set before ReadAnnotationContent runs, so ReadAttachmentData can read it.
        if (isKnown)
        {
            this.ReadAnnotationContent(annotation, element, pageIndex);
        }
        return annotation;
    }

    /// <summary>
    /// Case-insensitive match against nine known texts; anything else, including empty text,
    /// returns LineEndingStyle.None.
    /// </summary>
    private LineEndingStyle ParseLineEnding(string text)
    {
        string value = text.ToLower();
        if (value == StringResolver.Decode(-75591842))
        {
            return LineEndingStyle.Butt;
        }
        if (value == StringResolver.Decode(-75700961))
        {
            return LineEndingStyle.Circle;
        }
        if (value == StringResolver.Decode(-75591851))
        {
            return LineEndingStyle.ClosedArrow;
        }
        if (value == StringResolver.Decode(-75720946))
        {
            return LineEndingStyle.Diamond;
        }
        if (value == StringResolver.Decode(-75591813))
        {
            return LineEndingStyle.OpenArrow;
        }
        if (value == StringResolver.Decode(-75591925))
        {
            return LineEndingStyle.RClosedArrow;
        }
        if (value == StringResolver.Decode(-75591906))
        {
            return LineEndingStyle.ROpenArrow;
        }
        if (value == StringResolver.Decode(-75561303))
        {
            return LineEndingStyle.Slash;
        }
        if (value == StringResolver.Decode(-75567730))
        {
            return LineEndingStyle.Square;
        }
        return LineEndingStyle.None;
    }

    /// <summary>
    /// Case-insensitive match against nine flag words. An unknown word returns
    /// AnnotationFlags.Default, which ReadAttributes ORs in like any other flag.
    /// </summary>
    private AnnotationFlags ParseFlag(string text)
    {
        string value = text.ToLower();
        if (value == StringResolver.Decode(-75632809))
        {
            return AnnotationFlags.Hidden;
        }
        if (value == StringResolver.Decode(-75592506))
        {
            return AnnotationFlags.Invisible;
        }
        if (value == StringResolver.Decode(-75591889))
        {
            return AnnotationFlags.Locked;
        }
        if (value == StringResolver.Decode(-75592490))
        {
            return AnnotationFlags.NoRotate;
        }
        if (value == StringResolver.Decode(-75591880))
        {
            return AnnotationFlags.NoView;
        }
        if (value == StringResolver.Decode(-75591883))
        {
            return AnnotationFlags.NoZoom;
        }
        if (value == StringResolver.Decode(-75729789))
        {
            return AnnotationFlags.Print;
        }
        if (value == StringResolver.Decode(-75633752))
        {
            return AnnotationFlags.ReadOnly;
        }
        if (value == StringResolver.Decode(-75592479))
        {
            return AnnotationFlags.ToggleNoView;
        }
        return AnnotationFlags.Default;
    }

    /// <summary>
    /// Skips null or empty arrays; ParseFloats returns null when nothing parses.
    /// </summary>
    private void SetFloatArray(PropertyBag3 target, float[] values, string key)
    {
        if (values != null && values.Length != 0)
        {
            target.SetEntry(key, new ObjectArray2(values));
        }
    }

    /// <summary>
    /// Appends only values that float.TryParse accepts; failures are dropped silently.
    /// </summary>
    private void AddFloat(List<float> list, string text)
    {
        float value;
        if (float.TryParse(text, out value))
        {
            list.Add(value);
        }
    }

    /// <summary>
    /// Sets a float entry only when text parses; null text simply fails TryParse.
    /// </summary>
    private void SetFloatValue(PropertyBag3 target, string key, string text)
    {
        float value;
        if (float.TryParse(text, out value))
        {
            target.SetFloat(key, value);
        }
    }

    /// <summary>
    /// Sets an int entry only when text parses as a whole integer.
    /// </summary>
    private void SetIntValue(PropertyBag3 target, string key, string text)
    {
        int value;
        if (int.TryParse(text, out value))
        {
            target.SetInt(key, value);
        }
    }

    /// <summary>
    /// Null or empty text leaves any existing entry under key unchanged.
    /// </summary>
    private void SetTextValue(PropertyBag3 target, string key, string text)
    {
        if (!string.IsNullOrEmpty(text))
        {
            target.SetText(key, text);
        }
    }

    /// <summary>
    /// Delegates to aclc on a fresh TextValue; used for encoded data elements and attachment
    /// payloads.
    /// </summary>
    private byte[] DecodeData(string text)
    {
        TextValue textValue = new TextValue();
        return textValue.aclc(text);
    }

    /// <summary>
    /// Null items, from failed parses or missing attributes, are left out of the array.
    /// </summary>
    private void AddItem(ObjectArray2 array, PdfObject2 item)
    {
        if (item != null)
        {
            array.Add(item);
        }
    }

    #endregion
}
