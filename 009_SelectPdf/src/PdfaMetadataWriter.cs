/*
 * Builds an XMP packet as an XmlDocument and serializes it into a PdfStream2, which
 * ISource.Provide hands out. One constructor builds a fresh packet from DocumentSettings2 through
 * Init, whose steps must run in a fixed order: stream setup, opening processing instruction,
 * packet element, descriptions, closing processing instruction. The other constructor adopts an
 * existing XmlDocument and only registers the prefixes it already uses. Every qualified node is
 * created through ResolvePrefix and one shared XmlNamespaceManager, so the first URI registered
 * for a prefix wins. Which descriptions appear depends on the settings' isEnabled flag and the
 * static PdfDocument2.conformance level, and the per-schema writers are created lazily once
 * GetRootDescription can find a root description.
 */
using System;
using System.Xml;

/// <summary>
/// Holds the XMP packet of a document and writes it into a metadata stream.
/// </summary>
public sealed class PdfaMetadataWriter : ISource
{
    private XmlDocument _doc;
    private XmlNamespaceManager _nsManager;
    /// <summary>
    /// Cached schema writers: each getter creates its writer on the first request that finds a root
    /// description, then reuses it.
    /// </summary>
    private XmpSchemaBase _extensionWriter;
    private PagedTextNode _dublinCoreWriter;
    private JobTicketSchema2 _pdfInfoWriter;
    private UserSettings _xmpSchemaWriter;
    private RightsManagementInfo _pdfaIdentityWriter;
    private FontMetadataProvider _rdfTypeWriter;
    private ConfigurationItem _documentInfoWriter;
    /// <summary>
    /// The metadata stream the packet is serialized into; it is the object ISource.Provide returns.
    /// </summary>
    private PdfStream2 _stream;
    internal bool useLegacyFlag;
    /// <summary>
    /// Set only by the DocumentSettings2 constructor, so an instance built from an XmlDocument has
    /// no options and GetOptions returns null.
    /// </summary>
    private DocumentSettings2 _options;
    /// <summary>
    /// Set to true by RegisterNamespaces as soon as it scans the attributes of any child element
    /// with more than one attribute; nothing in this class resets it.
    /// </summary>
    internal bool attributeNamespacesSeen;

    /// <summary>
    /// Initializes a new instance of the PdfaMetadataWriter class from the document settings.
    /// </summary>
    public PdfaMetadataWriter(DocumentSettings2 info)
    {
        // Init builds the whole packet at once, so every setting is read a single time and must
        // already hold its final value.
        Init(info);
    }

    /// <summary>
    /// Initializes a new instance of the PdfaMetadataWriter class with the specified XmlDocument.
    /// </summary>
    /// <param name="doc">The XML content.</param>
    public PdfaMetadataWriter(XmlDocument doc)
    {
        if (doc == null)
            throw new ArgumentNullException(StringResolver.Decode(-75941361));

        // Wires the same two stream handlers as InitStream, but sets no stream entries and leaves
        // _options null.
        _stream = new PdfStream2();
        _stream.AddChangingHandler(new FrameHandler(SaveToStream));
        _stream.AddChangedHandler(new FrameHandler(ClearStream));
        // Adopts doc as it stands and registers the prefixes it already uses; no descriptions are
        // added.
        SetDocument(doc);
    }

    /// <summary>
    /// Gets the XmlDocument that represents the document.
    /// </summary>
    public XmlDocument GetDocument()
    {
        return _doc;
    }

    internal PdfStream2 GetStreamSet()
    {
        return _stream;
    }

    /// <summary>
    /// Gets the XmlNamespaceManager for this document.
    /// </summary>
    public XmlNamespaceManager GetNamespaceManager()
    {
        return _nsManager;
    }

    internal DocumentSettings2 GetOptions()
    {
        return _options;
    }

    public XmpSchemaBase GetExtensionWriter()
    {
        // The writer is created on the first call and cached. While GetRootDescription returns
        // null this returns null, and the next call tries again. The other writer getters below
        // follow the same pattern.
        if (_extensionWriter == null && GetRootDescription() != null)
        {
            _extensionWriter = new XmpSchemaBase(this);
        }
        return _extensionWriter;
    }

    public PagedTextNode GetDublinCoreWriter()
    {
        if (_dublinCoreWriter == null && GetRootDescription() != null)
        {
            _dublinCoreWriter = new PagedTextNode(this);
        }
        return _dublinCoreWriter;
    }

    public JobTicketSchema2 GetPdfInfoWriter()
    {
        if (_pdfInfoWriter == null && GetRootDescription() != null)
        {
            _pdfInfoWriter = new JobTicketSchema2(this);
        }
        return _pdfInfoWriter;
    }

    public UserSettings GetXmpSchemaWriter()
    {
        if (_xmpSchemaWriter == null && GetRootDescription() != null)
        {
            _xmpSchemaWriter = new UserSettings(this);
        }
        return _xmpSchemaWriter;
    }

    public RightsManagementInfo GetPdfaIdentityWriter()
    {
        if (_pdfaIdentityWriter == null && GetRootDescription() != null)
        {
            _pdfaIdentityWriter = new RightsManagementInfo(this);
        }
        return _pdfaIdentityWriter;
    }

    public FontMetadataProvider GetRdfTypeWriter()
    {
        if (_rdfTypeWriter == null && GetRootDescription() != null)
        {
            _rdfTypeWriter = new FontMetadataProvider(this);
        }
        return _rdfTypeWriter;
    }

    internal ConfigurationItem GetDocumentInfoWriter()
    {
        if (_documentInfoWriter == null && GetRootDescription() != null)
        {
            // Besides this instance, the constructor gets two fixed decoded strings; the result is
            // cached like the other writers.
            _documentInfoWriter = new ConfigurationItem(this, StringResolver.Decode(-75941347), StringResolver.Decode(-75941336));
        }
        return _documentInfoWriter;
    }

    internal XmlElement GetRdfDescription()
    {
        // Evaluates a fixed decoded XPath against the whole document with the shared namespace
        // manager; InitDescription calls this repeatedly, always after InitRDF has appended the
        // packet element.
        XmlNode node = GetDocument().SelectSingleNode(StringResolver.Decode(-75940916), GetNamespaceManager());
        // No match throws ArgumentNullException instead of returning null; a match that is not an
        // element still yields null from the as cast.
        if (node == null)
            throw new ArgumentNullException(StringResolver.Decode(-75940085));
        return node as XmlElement;
    }

    internal XmlElement GetRootDescription()
    {
        XmlNode node = null;
        // Default search path, kept when the document element has the same prefix that InitRDF
        // gives the packet element.
        string path = StringResolver.Decode(-75940899);
        if (!GetDocument().DocumentElement.Prefix.Equals(StringResolver.Decode(-75685399)))
        {
            // For a document element with any other prefix, as in an adopted document, its
            // qualified name becomes the path.
            path = GetDocument().DocumentElement.Name;
        }
        // The search runs only once the serialized document contains the decoded string that
        // InitDescription uses as the prefix of rdf and of every description. Until then this
        // returns null, which keeps every lazy writer getter returning null. InnerXml serializes
        // the whole document on each call.
        if (GetDocument().InnerXml.Contains(StringResolver.Decode(-75567277)))
        {
            node = GetDocument().SelectSingleNode(path, GetNamespaceManager());
            if (node == null)
            {
                // Fallback path: the document element's name between two decoded pieces. If this
                // also finds nothing, ArgumentNullException is thrown.
                node = GetDocument().SelectSingleNode(StringResolver.Decode(-75671065) + GetDocument().DocumentElement.Name + StringResolver.Decode(-75940870), GetNamespaceManager());
                if (node == null)
                    throw new ArgumentNullException(StringResolver.Decode(-75940085));
            }
        }
        return node as XmlElement;
    }

    /// <summary>
    /// Sets the XmlDocument.
    /// </summary>
    /// <param name="doc">The XML content.</param>
    public void SetDocument(XmlDocument doc)
    {
        if (doc == null)
            throw new ArgumentNullException(StringResolver.Decode(-75940875));

        // ClearFields drops the old document, manager and extension writer before the new ones are
        // set.
        ClearFields();
        _doc = doc;
        // The new manager starts with no prefixes from the previous document and is built on doc's
        // own NameTable.
        _nsManager = new XmlNamespaceManager(_doc.NameTable);
        // doc must have a document element: on an empty XmlDocument, RegisterNamespaces receives
        // null and throws ArgumentNullException.
        RegisterNamespaces(_doc.DocumentElement, _nsManager);
    }

    public void AppendElement(XmlElement xmlElem)
    {
        if (xmlElem == null)
            throw new ArgumentNullException(StringResolver.Decode(-75940992));

        // ImportNode with deep set to true copies xmlElem and its whole subtree into this
        // document; the caller's element is left where it was.
        XmlElement toImportElem = GetDocument().ImportNode(xmlElem, true) as XmlElement;
        xmlElem = toImportElem;
        // The copy's prefixes are registered before it is appended, so later lookups through the
        // shared manager know them.
        RegisterNamespaces(xmlElem, _nsManager);
        // Needs a root description: when GetRootDescription returns null, this line throws
        // NullReferenceException.
        GetRootDescription().AppendChild(xmlElem);
    }

    private void Init(DocumentSettings2 info)
    {
        // The document and manager must exist before any Create call, because ResolvePrefix
        // registers prefixes in this manager.
        _doc = new XmlDocument();
        _nsManager = new XmlNamespaceManager(GetDocument().NameTable);
        _stream = new PdfStream2();
        _options = info;

        // Order matters. The opening instruction must come before the packet element.
        // InitDescription looks up nodes inside that element. ClosePacket appends the closing
        // instruction after everything else.
        InitStream();
        InitPacket();
        InitRDF();
        InitDescription(info);
        ClosePacket();
    }

    private void InitStream()
    {
        // SaveToStream is registered through AddChangingHandler and ClearStream through
        // AddChangedHandler; PdfStream2 decides when each one runs.
        _stream.AddChangingHandler(new FrameHandler(SaveToStream));
        _stream.AddChangedHandler(new FrameHandler(ClearStream));
        // Two fixed name entries on the stream, with decoded keys and values.
        _stream[StringResolver.Decode(-75527449)] = new PdfName(StringResolver.Decode(-75624401));
        _stream[StringResolver.Decode(-75527467)] = new PdfName(StringResolver.Decode(-75624386));
        _stream.SetNew(false);
    }

    private void InitPacket()
    {
        string xpacketBegin = StringResolver.Decode(-75940961);
        // Appended while the document is still empty, so this instruction is its first child;
        // ClosePacket later adds one with the same target.
        XmlProcessingInstruction metaTag = GetDocument().CreateProcessingInstruction(StringResolver.Decode(-75941024), xpacketBegin);
        GetDocument().AppendChild(metaTag);
    }

    private void InitRDF()
    {
        // Becomes the document element. Its prefix is the decoded string GetRootDescription
        // compares against, so packets built here use the default search path.
        XmlElement packet = CreateQualifiedElement(StringResolver.Decode(-75685399), StringResolver.Decode(-75941006), StringResolver.Decode(-75941108));
        GetDocument().AppendChild(packet);
    }

    private void InitDescription(DocumentSettings2 info)
    {
        // rdf collects every description built below and is attached to the document only at the
        // end. Its prefix is the marker GetRootDescription looks for in the serialized document.
        XmlElement rdf = CreateQualifiedElement(StringResolver.Decode(-75567277), StringResolver.Decode(-75941103), StringResolver.Decode(-75567233));
        XmlAttribute rdfAbout = null;
        DateTime date;

        // Enabled settings get a fixed layout: every property element is written even when its
        // value is empty. The method then returns early, skipping the conformance descriptions and
        // the schema-writer step at the end.
        if (info.isEnabled)
        {
            GetNamespaceManager().AddNamespace(StringResolver.Decode(-75652869), StringResolver.Decode(-75940100));
            // Passes a different URI than rdf did, but rdf's prefix is already registered, so
            // ResolvePrefix returns rdf's URI and the element lands in that namespace.
            XmlElement dcDesc = CreateQualifiedElement(StringResolver.Decode(-75567277), StringResolver.Decode(-75567255), StringResolver.Decode(-75940100));
            rdfAbout = CreateQualifiedAttribute(StringResolver.Decode(-75567277), StringResolver.Decode(-75567315), StringResolver.Decode(-75567233), StringResolver.Decode(-75665965));
            dcDesc.Attributes.Append(rdfAbout);
            // An attribute under one of the two prefixes ResolvePrefix exempts, with the schema
            // prefix as its local name and the schema URI as its value; every description below
            // uses the same pattern for its own schema.
            XmlAttribute dcNamespace = CreateQualifiedAttribute(StringResolver.Decode(-75591087), StringResolver.Decode(-75652869), StringResolver.Decode(-75940100), StringResolver.Decode(-75940100));
            dcDesc.Attributes.Append(dcNamespace);

            // Created even when the producer is empty, leaving an element with no text; the
            // non-enabled branch below omits it instead.
            XmlElement dcFirst = CreateQualifiedElement(StringResolver.Decode(-75652869), StringResolver.Decode(-75526470), StringResolver.Decode(-75940100));
            if (!string.IsNullOrEmpty(info.GetProducer()))
                dcFirst.InnerText = info.GetProducer();
            dcDesc.AppendChild(dcFirst);

            XmlElement dcSecond = CreateQualifiedElement(StringResolver.Decode(-75652869), StringResolver.Decode(-75526485), StringResolver.Decode(-75940100));
            if (!string.IsNullOrEmpty(info.GetKeywords()))
                dcSecond.InnerText = info.GetKeywords();
            dcDesc.AppendChild(dcSecond);

            // AppendChild first places dcDesc under the node GetRdfDescription finds. The next
            // line then moves it into rdf, because a node has only one parent. The same two-step
            // append repeats for every description.
            GetRdfDescription().AppendChild(dcDesc);
            rdf.AppendChild(dcDesc);

            GetNamespaceManager().AddNamespace(StringResolver.Decode(-75941073), StringResolver.Decode(-75956043));
            XmlElement xmpDesc = CreateQualifiedElement(StringResolver.Decode(-75567277), StringResolver.Decode(-75567255), StringResolver.Decode(-75940100));
            rdfAbout = CreateQualifiedAttribute(StringResolver.Decode(-75567277), StringResolver.Decode(-75567315), StringResolver.Decode(-75567233), StringResolver.Decode(-75665965));
            xmpDesc.Attributes.Append(rdfAbout);
            XmlAttribute xmpNamespace = CreateQualifiedAttribute(StringResolver.Decode(-75591087), StringResolver.Decode(-75941073), StringResolver.Decode(-75956043), StringResolver.Decode(-75956043));
            xmpDesc.Attributes.Append(xmpNamespace);

            XmlElement xmpCreatorTool = CreateQualifiedElement(StringResolver.Decode(-75941073), StringResolver.Decode(-75956161), StringResolver.Decode(-75956043));
            if (!string.IsNullOrEmpty(info.GetCreator()))
                xmpCreatorTool.InnerText = info.GetCreator();
            xmpDesc.AppendChild(xmpCreatorTool);

            XmlElement xmpCreateDate = CreateQualifiedElement(StringResolver.Decode(-75941073), StringResolver.Decode(-75955763), StringResolver.Decode(-75956043));
            date = info.GetCreationDate();
            if (date.ToString() != null)
            {
                // Starts from the date formatted with one decoded pattern. The offset suffix is
                // chosen below: from the raw property entry when it exists, otherwise from the
                // date itself.
                string pdfDateValue = date.ToString(StringResolver.Decode(-75685802));
                if (info.GetProperties().ContainsKey2(StringResolver.Decode(-75526475)))
                {
                    // The entry must be a TextValue; for any other type the cast yields null and
                    // GetText throws.
                    TextValue dateEntry = info.GetProperties().GetValue(StringResolver.Decode(-75526475)) as TextValue;
                    string entryText = dateEntry.GetText();
                    string plusSign = StringResolver.Decode(-75684067);
                    string minusSign = StringResolver.Decode(-75688555);
                    // The sign checked first wins when the text contains both, and IndexOf takes
                    // its first occurrence.
                    if (entryText.Contains(plusSign) && entryText.LastIndexOf(plusSign) != entryText.Length)
                    {
                        // Worked trace: if the text from the sign onward is sign, hh, apostrophe,
                        // mm, apostrophe, the split gives [sign+hh, mm, empty]. The suffix is then
                        // sign+hh, a decoded separator, and mm. At least one apostrophe must
                        // follow the sign, or offset[1] throws IndexOutOfRangeException.
                        string[] offset = entryText.Substring(entryText.IndexOf(plusSign)).Split(new char[] { '\'' });
                        pdfDateValue = pdfDateValue + offset[0] + StringResolver.Decode(-75686886) + offset[1];
                    }
                    else if (entryText.Contains(minusSign) && entryText.LastIndexOf(minusSign) != entryText.Length)
                    {
                        string[] offset = entryText.Substring(entryText.IndexOf(minusSign)).Split(new char[] { '\'' });
                        pdfDateValue = pdfDateValue + offset[0] + StringResolver.Decode(-75686886) + offset[1];
                    }
                    else if (entryText.Contains(StringResolver.Decode(-75685461)))
                    {
                        // A third decoded marker in the entry maps to a fixed decoded suffix.
                        pdfDateValue += StringResolver.Decode(-75941083);
                    }
                    else
                    {
                        // Otherwise the suffix comes from formatting the date itself with a second
                        // decoded pattern.
                        pdfDateValue += date.ToString(StringResolver.Decode(-75941066));
                    }
                }
                else
                {
                    pdfDateValue += date.ToString(StringResolver.Decode(-75941066));
                }
                xmpCreateDate.InnerText = pdfDateValue;
            }
            xmpDesc.AppendChild(xmpCreateDate);

            XmlElement xmpModifyDate = CreateQualifiedElement(StringResolver.Decode(-75941073), StringResolver.Decode(-75955743), StringResolver.Decode(-75956043));
            date = info.GetModifiedDate();
            if (date.ToString() != null)
            {
                // The modify date always takes its suffix from the date itself; only the creation
                // date looks at the property entry.
                xmpModifyDate.InnerText = date.ToString(StringResolver.Decode(-75685802)) + date.ToString(StringResolver.Decode(-75941066));
            }
            xmpDesc.AppendChild(xmpModifyDate);

            GetRdfDescription().AppendChild(xmpDesc);
            rdf.AppendChild(xmpDesc);

            XmlElement pdfDesc = CreateQualifiedElement(StringResolver.Decode(-75567277), StringResolver.Decode(-75567255), StringResolver.Decode(-75940100));
            rdfAbout = CreateQualifiedAttribute(StringResolver.Decode(-75567277), StringResolver.Decode(-75567315), StringResolver.Decode(-75567233), StringResolver.Decode(-75665965));
            pdfDesc.Attributes.Append(rdfAbout);
            XmlAttribute pdfNamespace = CreateQualifiedAttribute(StringResolver.Decode(-75591087), StringResolver.Decode(-75929780), StringResolver.Decode(-75955874), StringResolver.Decode(-75955874));
            pdfDesc.Attributes.Append(pdfNamespace);
            // Fixed label text, written the same way in both layouts.
            XmlElement pdfLabel = CreateQualifiedElement(StringResolver.Decode(-75929780), StringResolver.Decode(-75950637), StringResolver.Decode(-75955874));
            pdfLabel.InnerText = StringResolver.Decode(-75592928);
            pdfDesc.AppendChild(pdfLabel);

            // AppendArrayProperty wraps each value in a one-item array of the given kind and also
            // re-appends pdfDesc to rdf. With isEnabled set, an empty value still yields an empty
            // item.
            AppendArrayProperty(rdf, pdfDesc, StringResolver.Decode(-75592145), info.GetAuthor(), true, ArrayKind.Alt);
            AppendArrayProperty(rdf, pdfDesc, StringResolver.Decode(-75634059), info.GetSubject(), true, ArrayKind.Alt);
            if (!string.IsNullOrEmpty(info.GetKeywords()))
            {
                AppendArrayProperty(rdf, pdfDesc, StringResolver.Decode(-75591779), info.GetKeywords(), false, ArrayKind.Bag);
            }
            AppendArrayProperty(rdf, pdfDesc, StringResolver.Decode(-75954393), info.GetTitle(), false, ArrayKind.Seq);
            // Attaching rdf, which now holds every description, is the last step of the enabled
            // layout.
            GetRdfDescription().AppendChild(rdf);
            return;
        }

        // In the non-enabled layout this description is written only when at least one of its two
        // values is non-empty, and each child only for a non-empty value.
        if (!string.IsNullOrEmpty(info.GetProducer()) || !string.IsNullOrEmpty(info.GetKeywords()))
        {
            GetNamespaceManager().AddNamespace(StringResolver.Decode(-75652869), StringResolver.Decode(-75940100));
            XmlElement dcdescription = CreateQualifiedElement(StringResolver.Decode(-75567277), StringResolver.Decode(-75567255), StringResolver.Decode(-75940100));
            rdfAbout = CreateQualifiedAttribute(StringResolver.Decode(-75567277), StringResolver.Decode(-75567315), StringResolver.Decode(-75567233), StringResolver.Decode(-75665965));
            dcdescription.Attributes.Append(rdfAbout);
            XmlAttribute dcNamespace = CreateQualifiedAttribute(StringResolver.Decode(-75591087), StringResolver.Decode(-75652869), StringResolver.Decode(-75940100), StringResolver.Decode(-75940100));
            dcdescription.Attributes.Append(dcNamespace);
            if (!string.IsNullOrEmpty(info.GetProducer()))
            {
                XmlElement firstElement = CreateQualifiedElement(StringResolver.Decode(-75652869), StringResolver.Decode(-75526470), StringResolver.Decode(-75940100));
                firstElement.InnerText = info.GetProducer();
                dcdescription.AppendChild(firstElement);
            }
            if (!string.IsNullOrEmpty(info.GetKeywords()))
            {
                XmlElement secondElement = CreateQualifiedElement(StringResolver.Decode(-75652869), StringResolver.Decode(-75526485), StringResolver.Decode(-75940100));
                secondElement.InnerText = info.GetKeywords();
                dcdescription.AppendChild(secondElement);
            }
            GetRdfDescription().AppendChild(dcdescription);
            rdf.AppendChild(dcdescription);
        }

        // The XMP description is built here only when no conformance level is set or the creator
        // is empty. When both are present, the creator and dates go to the schema writer at the
        // end of the method, if one is available.
        if (PdfDocument2.conformance == default(PdfConformance) || string.IsNullOrEmpty(info.GetCreator()))
        {
            if (!string.IsNullOrEmpty(info.GetCreator()) || info.GetCreationDate().ToString() != null || info.GetModifiedDate().ToString() != null)
            {
                GetNamespaceManager().AddNamespace(StringResolver.Decode(-75941073), StringResolver.Decode(-75956043));
                XmlElement xmpdescription = CreateQualifiedElement(StringResolver.Decode(-75567277), StringResolver.Decode(-75567255), StringResolver.Decode(-75940100));
                XmlAttribute xmpNamespace = CreateQualifiedAttribute(StringResolver.Decode(-75591087), StringResolver.Decode(-75941073), StringResolver.Decode(-75956043), StringResolver.Decode(-75956043));
                rdfAbout = CreateQualifiedAttribute(StringResolver.Decode(-75567277), StringResolver.Decode(-75567315), StringResolver.Decode(-75567233), StringResolver.Decode(-75665965));
                xmpdescription.Attributes.Append(rdfAbout);
                xmpdescription.Attributes.Append(xmpNamespace);

                if (!string.IsNullOrEmpty(info.GetCreator()))
                {
                    XmlElement xmpCreatorTool = CreateQualifiedElement(StringResolver.Decode(-75941073), StringResolver.Decode(-75956161), StringResolver.Decode(-75956043));
                    xmpCreatorTool.InnerText = info.GetCreator();
                    xmpdescription.AppendChild(xmpCreatorTool);
                }

                date = info.GetCreationDate();
                if (date.ToString() != null)
                {
                    XmlElement xmpCreateDate = CreateQualifiedElement(StringResolver.Decode(-75941073), StringResolver.Decode(-75955763), StringResolver.Decode(-75956043));
                    // Unlike the enabled branch, the creation date here never looks at the
                    // property entry; both patterns are applied to the date itself.
                    string pdfDateValue = date.ToString(StringResolver.Decode(-75685802));
                    pdfDateValue += date.ToString(StringResolver.Decode(-75941066));
                    xmpCreateDate.InnerText = pdfDateValue;
                    xmpdescription.AppendChild(xmpCreateDate);
                }

                date = info.GetModifiedDate();
                if (date.ToString() != null)
                {
                    XmlElement xmpModifyDate = CreateQualifiedElement(StringResolver.Decode(-75941073), StringResolver.Decode(-75955743), StringResolver.Decode(-75956043));
                    string pdfDateValue = date.ToString(StringResolver.Decode(-75685802));
                    pdfDateValue += date.ToString(StringResolver.Decode(-75941066));
                    xmpModifyDate.InnerText = pdfDateValue;
                    xmpdescription.AppendChild(xmpModifyDate);
                }

                GetRdfDescription().AppendChild(xmpdescription);
                rdf.AppendChild(xmpdescription);
            }
        }

        // Always written in the non-enabled layout. Even if author, subject, keywords and title
        // are all empty, AppendArrayProperty still appends this description to rdf, holding only
        // the label.
        XmlElement description = CreateQualifiedElement(StringResolver.Decode(-75567277), StringResolver.Decode(-75567255), StringResolver.Decode(-75940100));
        XmlAttribute pdfNs = CreateQualifiedAttribute(StringResolver.Decode(-75591087), StringResolver.Decode(-75929780), StringResolver.Decode(-75955874), StringResolver.Decode(-75955874));
        rdfAbout = CreateQualifiedAttribute(StringResolver.Decode(-75567277), StringResolver.Decode(-75567315), StringResolver.Decode(-75567233), StringResolver.Decode(-75665965));
        description.Attributes.Append(rdfAbout);
        description.Attributes.Append(pdfNs);
        XmlElement label = CreateQualifiedElement(StringResolver.Decode(-75929780), StringResolver.Decode(-75950637), StringResolver.Decode(-75955874));
        label.InnerText = StringResolver.Decode(-75592928);
        description.AppendChild(label);
        AppendArrayProperty(rdf, description, StringResolver.Decode(-75592145), info.GetAuthor(), true, ArrayKind.Alt);
        AppendArrayProperty(rdf, description, StringResolver.Decode(-75634059), info.GetSubject(), true, ArrayKind.Alt);
        // Keywords arrive as one string; AppendArrayProperty splits them on commas into separate
        // Bag items because this name matches its check.
        AppendArrayProperty(rdf, description, StringResolver.Decode(-75591779), info.GetKeywords(), false, ArrayKind.Bag);
        AppendArrayProperty(rdf, description, StringResolver.Decode(-75954393), info.GetTitle(), false, ArrayKind.Seq);

        // Pdf_A1B and Pdf_A1A build their identification description inline, because
        // CreateOpenDescription handles only the A2 and A3 levels.
        if (PdfDocument2.conformance == PdfConformance.Pdf_A1B || PdfDocument2.conformance == PdfConformance.Pdf_A1A)
        {
            GetNamespaceManager().AddNamespace(StringResolver.Decode(-75567188), StringResolver.Decode(-75567175));
            XmlElement pdfaDescription = CreateQualifiedElement(StringResolver.Decode(-75567277), StringResolver.Decode(-75567255), StringResolver.Decode(-75567233));
            // The part value is specific to this level family; the conformance value is chosen
            // below from the level.
            XmlAttribute pdfaPart = CreateQualifiedAttribute(StringResolver.Decode(-75567188), StringResolver.Decode(-75567303), StringResolver.Decode(-75567175), StringResolver.Decode(-75684756));
            XmlAttribute pdfaConformance = null;
            if (PdfDocument2.conformance == PdfConformance.Pdf_A1B)
            {
                // The B and A levels here map to the same two decoded values that
                // CreateOpenDescription uses for the B and A levels of the other families.
                pdfaConformance = CreateQualifiedAttribute(StringResolver.Decode(-75567188), StringResolver.Decode(-75567308), StringResolver.Decode(-75567175), StringResolver.Decode(-75685317));
            }
            else
            {
                pdfaConformance = CreateQualifiedAttribute(StringResolver.Decode(-75567188), StringResolver.Decode(-75567308), StringResolver.Decode(-75567175), StringResolver.Decode(-75685348));
            }
            rdfAbout = CreateQualifiedAttribute(StringResolver.Decode(-75567277), StringResolver.Decode(-75567315), StringResolver.Decode(-75567233), StringResolver.Decode(-75665965));
            pdfaDescription.Attributes.Append(rdfAbout);
            pdfaDescription.Attributes.Append(pdfaPart);
            pdfaDescription.Attributes.Append(pdfaConformance);
            GetRdfDescription().AppendChild(pdfaDescription);
            rdf.AppendChild(pdfaDescription);
        }
        else if (PdfDocument2.conformance == PdfConformance.Pdf_A3B || PdfDocument2.conformance == PdfConformance.Pdf_A3A || PdfDocument2.conformance == PdfConformance.Pdf_A3U)
        {
            rdfAbout = null;
            XmlElement pdfidDescription = CreateOpenDescription();
            GetRdfDescription().AppendChild(pdfidDescription);
            rdf.AppendChild(pdfidDescription);

            // Only A3 levels with a non-default invoice profile get the embedded-file
            // descriptions.
            if (info.GetLayout() != default(InvoiceProfile))
            {
                AppendNodesForEmbeddedFiles(rdf, pdfidDescription, rdfAbout, info);
            }
        }
        else if (PdfDocument2.conformance == PdfConformance.Pdf_A2B || PdfDocument2.conformance == PdfConformance.Pdf_A2A || PdfDocument2.conformance == PdfConformance.Pdf_A2U)
        {
            XmlElement pdfidDescription = CreateOpenDescription();
            GetRdfDescription().AppendChild(pdfidDescription);
            rdf.AppendChild(pdfidDescription);
        }
        else
        {
            // No identification description for other levels; only the prefix is registered, here
            // with rdf's URI instead of the one the A-level branches use.
            GetNamespaceManager().AddNamespace(StringResolver.Decode(-75567188), StringResolver.Decode(-75567233));
        }

        // Attaching rdf puts the marker prefix into the serialized document, so GetRootDescription
        // can search from here on; the writer step below depends on that.
        GetRdfDescription().AppendChild(rdf);

        if (!string.IsNullOrEmpty(info.GetCreator()))
        {
            if (info.GetCreationDate().ToString() != null)
            {
                // GetXmpSchemaWriter returns null while no root description is found, hence the
                // check before the three setters run.
                if (info.GetModifiedDate().ToString() != null && GetXmpSchemaWriter() != null)
                {
                    GetXmpSchemaWriter().SetOwner(info.GetCreator());
                    GetXmpSchemaWriter().SetCreated(info.GetCreationDate());
                    GetXmpSchemaWriter().SetExpires(info.GetModifiedDate());
                }
            }
        }
    }

    private void AppendNodesForEmbeddedFiles(XmlElement rdf, XmlElement description, XmlAttribute rdfAbout, DocumentSettings2 info)
    {
        string schemaPrefix = string.Empty;
        string schemaNamespace = string.Empty;
        // The default view selects one decoded prefix and namespace pair, and any other view a
        // second pair. The whole block below is written with the chosen pair.
        if (info.GetView() == default(InvoiceStandard))
        {
            schemaPrefix = StringResolver.Decode(-75941684);
            schemaNamespace = StringResolver.Decode(-75941691);
            if (info.GetLayout().Equals(InvoiceProfile.EN16931) || info.GetLayout().Equals(InvoiceProfile.Minimum))
            {
                // Under the default view, EN16931 and Minimum are rewritten to Basic on info
                // itself, so the caller's settings change and the level text below becomes BASIC.
                info.SetLayout(InvoiceProfile.Basic);
            }
        }
        else
        {
            schemaPrefix = StringResolver.Decode(-75526036);
            schemaNamespace = StringResolver.Decode(-75941748);
        }

        // Registered before any element uses the prefix, so ResolvePrefix returns this URI for it.
        GetNamespaceManager().AddNamespace(schemaPrefix, schemaNamespace);
        description = CreateQualifiedElement(StringResolver.Decode(-75567277), StringResolver.Decode(-75567255), StringResolver.Decode(-75567233));
        rdfAbout = CreateQualifiedAttribute(StringResolver.Decode(-75567277), StringResolver.Decode(-75567315), StringResolver.Decode(-75567233), string.Empty);
        XmlAttribute schemaNsAttribute = CreateQualifiedAttribute(StringResolver.Decode(-75591087), schemaPrefix, StringResolver.Decode(-75567233), schemaNamespace);

        XmlElement conformanceLevel = CreateQualifiedElement(schemaPrefix, StringResolver.Decode(-75941814), schemaNamespace);
        // The level text is the enum name in upper case, e.g. InvoiceProfile.Basic gives BASIC.
        // EN16931 is replaced by a decoded string, which can only happen under a non-default view,
        // because the default view has already rewritten it to Basic.
        string levelText = info.GetLayout().ToString().ToUpper();
        if (info.GetLayout().Equals(InvoiceProfile.EN16931))
        {
            levelText = StringResolver.Decode(-75941795);
        }
        conformanceLevel.InnerText = levelText;

        // Three more properties with fixed decoded texts; their local names are the names the
        // extension schema below describes.
        XmlElement documentFileName = CreateQualifiedElement(schemaPrefix, StringResolver.Decode(-75941780), schemaNamespace);
        documentFileName.InnerText = StringResolver.Decode(-75941769);
        XmlElement documentType = CreateQualifiedElement(schemaPrefix, StringResolver.Decode(-75941859), schemaNamespace);
        documentType.InnerText = StringResolver.Decode(-75941856);
        XmlElement version = CreateQualifiedElement(schemaPrefix, StringResolver.Decode(-75619614), schemaNamespace);
        version.InnerText = StringResolver.Decode(-75941838);

        description.Attributes.Append(rdfAbout);
        description.Attributes.Append(schemaNsAttribute);
        description.AppendChild(conformanceLevel);
        description.AppendChild(documentFileName);
        description.AppendChild(documentType);
        description.AppendChild(version);
        GetRdfDescription().AppendChild(description);
        rdf.AppendChild(description);

        // Second description: an extension schema that lists the four properties written above by
        // name, under the prefix and namespace chosen at the top.
        GetNamespaceManager().AddNamespace(StringResolver.Decode(-75941432), StringResolver.Decode(-75941412));
        GetNamespaceManager().AddNamespace(StringResolver.Decode(-75941495), StringResolver.Decode(-75941476));
        description = CreateQualifiedElement(StringResolver.Decode(-75567277), StringResolver.Decode(-75567255), StringResolver.Decode(-75567233));
        rdfAbout = CreateQualifiedAttribute(StringResolver.Decode(-75567277), StringResolver.Decode(-75567315), StringResolver.Decode(-75567233), StringResolver.Decode(-75665965));
        XmlAttribute extensionNsAttribute = CreateQualifiedAttribute(StringResolver.Decode(-75591087), StringResolver.Decode(-75941432), StringResolver.Decode(-75567233), StringResolver.Decode(-75941412));
        // This prefix is not added to the manager here; the first element that uses it,
        // schemaName, registers it with its URI through ResolvePrefix.
        XmlAttribute schemaTypeNsAttribute = CreateQualifiedAttribute(StringResolver.Decode(-75591087), StringResolver.Decode(-75941560), StringResolver.Decode(-75567233), StringResolver.Decode(-75941543));
        XmlAttribute propertyNsAttribute = CreateQualifiedAttribute(StringResolver.Decode(-75591087), StringResolver.Decode(-75941495), StringResolver.Decode(-75567233), StringResolver.Decode(-75941476));

        XmlElement schemas = CreateQualifiedElement(StringResolver.Decode(-75941432), StringResolver.Decode(-75941513), StringResolver.Decode(-75941412));
        // The empty URI is not used, because rdf's prefix is already registered and ResolvePrefix
        // returns the URI registered for it.
        XmlElement schemaBag = CreateQualifiedElement(StringResolver.Decode(-75567277), StringResolver.Decode(-75941631), string.Empty);
        XmlElement schemaItem = CreateQualifiedElement(StringResolver.Decode(-75567277), StringResolver.Decode(-75626599), StringResolver.Decode(-75567233));
        XmlAttribute parseType = CreateQualifiedAttribute(StringResolver.Decode(-75567277), StringResolver.Decode(-75941601), StringResolver.Decode(-75567233), StringResolver.Decode(-75941585));
        schemaItem.Attributes.Append(parseType);

        XmlElement schemaName = CreateQualifiedElement(StringResolver.Decode(-75941560), StringResolver.Decode(-75941570), StringResolver.Decode(-75941543));
        schemaName.InnerText = StringResolver.Decode(-75942197);
        schemaItem.AppendChild(schemaName);
        XmlElement schemaUri = CreateQualifiedElement(StringResolver.Decode(-75941560), StringResolver.Decode(-75942161), StringResolver.Decode(-75941543));
        // The schema entry records the same URI and prefix pair chosen at the top, tying it to the
        // properties in the first description.
        schemaUri.InnerText = schemaNamespace;
        schemaItem.AppendChild(schemaUri);
        XmlElement schemaPrefixElement = CreateQualifiedElement(StringResolver.Decode(-75941560), StringResolver.Decode(-75942158), StringResolver.Decode(-75941543));
        schemaPrefixElement.InnerText = schemaPrefix;
        schemaItem.AppendChild(schemaPrefixElement);

        XmlElement properties = CreateQualifiedElement(StringResolver.Decode(-75941560), StringResolver.Decode(-75942257), StringResolver.Decode(-75941543));
        XmlElement propertySeq = CreateQualifiedElement(StringResolver.Decode(-75567277), StringResolver.Decode(-75942242), StringResolver.Decode(-75941543));
        // The property names match the local names of documentFileName, documentType, version and
        // conformanceLevel, in that order.
        propertySeq.AppendChild(CreateSchemaProperty(StringResolver.Decode(-75941780), StringResolver.Decode(-75942330)));
        propertySeq.AppendChild(CreateSchemaProperty(StringResolver.Decode(-75941859), StringResolver.Decode(-75941856)));
        propertySeq.AppendChild(CreateSchemaProperty(StringResolver.Decode(-75619614), StringResolver.Decode(-75942286)));
        propertySeq.AppendChild(CreateSchemaProperty(StringResolver.Decode(-75941814), StringResolver.Decode(-75942367)));

        properties.AppendChild(propertySeq);
        schemaItem.AppendChild(properties);
        schemaBag.AppendChild(schemaItem);
        schemas.AppendChild(schemaBag);
        // Attributes are added after the children; XmlElement keeps attributes apart from child
        // nodes, so this order does not change the serialized output.
        description.AppendChild(schemas);
        description.Attributes.Append(rdfAbout);
        description.Attributes.Append(extensionNsAttribute);
        description.Attributes.Append(schemaTypeNsAttribute);
        description.Attributes.Append(propertyNsAttribute);
        GetRdfDescription().AppendChild(description);
        rdf.AppendChild(description);
    }

    /// <summary>
    /// Builds one item of the property sequence: the given name and description plus two fixed
    /// decoded values, each as a child under the property prefix that AppendNodesForEmbeddedFiles
    /// registers.
    /// </summary>
    private XmlElement CreateSchemaProperty(string name, string propertyDescription)
    {
        XmlElement item = CreateQualifiedElement(StringResolver.Decode(-75567277), StringResolver.Decode(-75626599), StringResolver.Decode(-75567233));
        XmlAttribute parseType = CreateQualifiedAttribute(StringResolver.Decode(-75567277), StringResolver.Decode(-75941601), StringResolver.Decode(-75567233), StringResolver.Decode(-75941585));
        item.Attributes.Append(parseType);
        item.AppendChild(CreateValueElement(StringResolver.Decode(-75941495), StringResolver.Decode(-75667581), name));
        item.AppendChild(CreateValueElement(StringResolver.Decode(-75941495), StringResolver.Decode(-75942252), StringResolver.Decode(-75623356)));
        item.AppendChild(CreateValueElement(StringResolver.Decode(-75941495), StringResolver.Decode(-75942236), StringResolver.Decode(-75942217)));
        item.AppendChild(CreateValueElement(StringResolver.Decode(-75941495), StringResolver.Decode(-75634059), propertyDescription));
        return item;
    }

    /// <summary>
    /// Builds the identification description for the A2 and A3 levels: one part value per family
    /// and one conformance value per level, with B, A and U mapped to three decoded values shared
    /// across families. Callers reach it only for those six levels, the only ones for which both
    /// attributes are set.
    /// </summary>
    private XmlElement CreateOpenDescription()
    {
        GetNamespaceManager().AddNamespace(StringResolver.Decode(-75567188), StringResolver.Decode(-75567175));
        XmlElement pdfidDescription = CreateQualifiedElement(StringResolver.Decode(-75567277), StringResolver.Decode(-75567255), StringResolver.Decode(-75567233));
        XmlAttribute rdfAbout = CreateQualifiedAttribute(StringResolver.Decode(-75567277), StringResolver.Decode(-75567315), StringResolver.Decode(-75567233), StringResolver.Decode(-75665965));
        XmlAttribute pdfaPart = null;
        XmlAttribute pdfaConformance = null;

        if (PdfDocument2.conformance == PdfConformance.Pdf_A2B || PdfDocument2.conformance == PdfConformance.Pdf_A2A || PdfDocument2.conformance == PdfConformance.Pdf_A2U)
        {
            pdfaPart = CreateQualifiedAttribute(StringResolver.Decode(-75567188), StringResolver.Decode(-75567303), StringResolver.Decode(-75567175), StringResolver.Decode(-75684751));
            if (PdfDocument2.conformance == PdfConformance.Pdf_A2B)
            {
                pdfaConformance = CreateQualifiedAttribute(StringResolver.Decode(-75567188), StringResolver.Decode(-75567308), StringResolver.Decode(-75567175), StringResolver.Decode(-75685317));
            }
            else if (PdfDocument2.conformance == PdfConformance.Pdf_A2A)
            {
                pdfaConformance = CreateQualifiedAttribute(StringResolver.Decode(-75567188), StringResolver.Decode(-75567308), StringResolver.Decode(-75567175), StringResolver.Decode(-75685348));
            }
            else
            {
                pdfaConformance = CreateQualifiedAttribute(StringResolver.Decode(-75567188), StringResolver.Decode(-75567308), StringResolver.Decode(-75567175), StringResolver.Decode(-75685872));
            }
        }
        else if (PdfDocument2.conformance == PdfConformance.Pdf_A3B || PdfDocument2.conformance == PdfConformance.Pdf_A3A || PdfDocument2.conformance == PdfConformance.Pdf_A3U)
        {
            pdfaPart = CreateQualifiedAttribute(StringResolver.Decode(-75567188), StringResolver.Decode(-75567303), StringResolver.Decode(-75567175), StringResolver.Decode(-75684838));
            if (PdfDocument2.conformance == PdfConformance.Pdf_A3B)
            {
                pdfaConformance = CreateQualifiedAttribute(StringResolver.Decode(-75567188), StringResolver.Decode(-75567308), StringResolver.Decode(-75567175), StringResolver.Decode(-75685317));
            }
            else if (PdfDocument2.conformance == PdfConformance.Pdf_A3A)
            {
                pdfaConformance = CreateQualifiedAttribute(StringResolver.Decode(-75567188), StringResolver.Decode(-75567308), StringResolver.Decode(-75567175), StringResolver.Decode(-75685348));
            }
            else
            {
                pdfaConformance = CreateQualifiedAttribute(StringResolver.Decode(-75567188), StringResolver.Decode(-75567308), StringResolver.Decode(-75567175), StringResolver.Decode(-75685872));
            }
        }

        pdfidDescription.Attributes.Append(rdfAbout);
        pdfidDescription.Attributes.Append(pdfaPart);
        pdfidDescription.Attributes.Append(pdfaConformance);
        return pdfidDescription;
    }

    /// <summary>
    /// The passed URI is always the fixed one registered with the property prefix, but
    /// ResolvePrefix returns whatever the manager already holds for the prefix.
    /// </summary>
    private XmlElement CreateValueElement(string prefix, string localName, string value)
    {
        XmlElement element = CreateQualifiedElement(prefix, localName, StringResolver.Decode(-75941476));
        element.InnerText = value;
        return element;
    }

    /// <summary>
    /// Adds name as a property of description, holding an array whose element name is kind's enum
    /// name. It then appends description to rdf on every call, even when nothing was added.
    /// </summary>
    private void AppendArrayProperty(XmlElement rdf, XmlElement description, string name, string value, bool withLanguage, ArrayKind kind)
    {
        if (!string.IsNullOrEmpty(value))
        {
            XmlElement property = CreateQualifiedElement(StringResolver.Decode(-75929780), name, StringResolver.Decode(-75955874));
            XmlElement array = CreateQualifiedElement(StringResolver.Decode(-75567277), kind.ToString(), StringResolver.Decode(-75955874));
            XmlElement item = CreateQualifiedElement(StringResolver.Decode(-75567277), StringResolver.Decode(-75626599), StringResolver.Decode(-75955874));
            // Only the name InitDescription passes with the keywords value is split. Each
            // comma-separated piece becomes its own item, with no trimming: a,b gives items a and
            // b, while a, b keeps the leading space in the second item. The first piece reuses the
            // item created above.
            if (name == StringResolver.Decode(-75591779))
            {
                string[] values = value.Split(new char[] { ',' });
                for (int index = 0; index < values.Length; index++)
                {
                    if (index > 0)
                    {
                        item = CreateQualifiedElement(StringResolver.Decode(-75567277), StringResolver.Decode(-75626599), StringResolver.Decode(-75955874));
                    }
                    item.InnerText = values[index];
                    array.AppendChild(item);
                }
            }
            else
            {
                item.InnerText = value;
                array.AppendChild(item);
            }
            property.AppendChild(array);
            description.AppendChild(property);
            // The language attribute goes on item, which after a split is only the last piece; a
            // single value gets it on its one item.
            if (withLanguage)
            {
                XmlAttribute language = CreateQualifiedAttribute(StringResolver.Decode(-75591155), StringResolver.Decode(-75941206), StringResolver.Decode(-75955874), StringResolver.Decode(-75941160));
                item.Attributes.Append(language);
            }
        }
        else if (GetOptions().isEnabled)
        {
            XmlElement property = CreateQualifiedElement(StringResolver.Decode(-75929780), name, StringResolver.Decode(-75955874));
            XmlElement array = CreateQualifiedElement(StringResolver.Decode(-75567277), kind.ToString(), StringResolver.Decode(-75955874));
            XmlElement item = CreateQualifiedElement(StringResolver.Decode(-75567277), StringResolver.Decode(-75626599), StringResolver.Decode(-75955874));
            array.AppendChild(item);
            property.AppendChild(array);
            description.AppendChild(property);
            if (withLanguage)
            {
                XmlAttribute language = CreateQualifiedAttribute(StringResolver.Decode(-75591155), StringResolver.Decode(-75941206), StringResolver.Decode(-75955874), StringResolver.Decode(-75941160));
                item.Attributes.Append(language);
            }
        }
        // Appending a node that is already a child moves it to the end, so repeated calls leave
        // description as rdf's last child.
        rdf.AppendChild(description);
    }

    private void ClosePacket()
    {
        string xpacketEnd = StringResolver.Decode(-75941906);
        // The closing instruction uses the same target as the one from InitPacket and is appended
        // after the packet element, as the document's last node.
        XmlProcessingInstruction endTag = GetDocument().CreateProcessingInstruction(StringResolver.Decode(-75941024), xpacketEnd);
        GetDocument().AppendChild(endTag);
    }

    private void nullifyFields()
    {
        _doc = null;
        _nsManager = null;
        _extensionWriter = null;
    }

    private void ClearFields()
    {
        nullifyFields();
    }

    /// <summary>
    /// Walks the element tree depth first and adds each non-empty prefix the manager does not yet
    /// know; the first URI met for a prefix wins and later ones are ignored.
    /// </summary>
    private void RegisterNamespaces(XmlElement element, XmlNamespaceManager nsManager)
    {
        if (element == null)
            throw new ArgumentNullException(StringResolver.Decode(-75941896));
        if (nsManager == null)
            throw new ArgumentNullException(StringResolver.Decode(-75941897));

        string prefix = element.Prefix;
        string namespaceUri = element.NamespaceURI;
        if (prefix != null)
        {
            // An empty prefix, meaning a default namespace, is never registered.
            if (prefix.Length > 0 && namespaceUri != null && !nsManager.HasNamespace(prefix))
            {
                nsManager.AddNamespace(prefix, namespaceUri);
            }
        }

        if (element.HasChildNodes)
        {
            for (XmlNode child = element.FirstChild; child != null; child = child.NextSibling)
            {
                if (child.NodeType == XmlNodeType.Element)
                {
                    RegisterNamespaces(child as XmlElement, nsManager);
                }
                // Attributes are scanned only on child elements with more than one attribute; the
                // starting element's own attributes and children with a single attribute are
                // skipped.
                if (child.Attributes != null && child.Attributes.Count > 1)
                {
                    for (int index = 0; index < child.Attributes.Count; index++)
                    {
                        attributeNamespacesSeen = true;
                        prefix = child.Attributes[index].Prefix;
                        namespaceUri = child.Attributes[index].NamespaceURI;
                        // Attributes under one of the prefixes ResolvePrefix exempts are never
                        // registered.
                        if (prefix != null && prefix != StringResolver.Decode(-75591087) && prefix.Length > 0 && namespaceUri != null && !nsManager.HasNamespace(prefix))
                        {
                            nsManager.AddNamespace(prefix, namespaceUri);
                        }
                    }
                }
            }
        }
    }

    /// <summary>
    /// Creates an unqualified element; unlike CreateQualifiedElement, it registers nothing in the
    /// namespace manager.
    /// </summary>
    internal XmlElement CreateElement3(string name)
    {
        if (name == null)
            throw new ArgumentNullException(StringResolver.Decode(-75942014));
        return GetDocument().CreateElement(name);
    }

    internal XmlAttribute CreateAttribute2(string name, string value)
    {
        if (name == null)
            throw new ArgumentNullException(StringResolver.Decode(-75941991));
        if (value == null)
            throw new ArgumentNullException(StringResolver.Decode(-75941996));
        XmlAttribute attribute = GetDocument().CreateAttribute(name);
        attribute.Value = value;
        return attribute;
    }

    /// <summary>
    /// Every qualified node in this class is created here or in CreateQualifiedAttribute, so the
    /// namespace actually used is the one ResolvePrefix returns, not necessarily the URI passed in.
    /// </summary>
    internal XmlElement CreateQualifiedElement(string prefix, string localName, string namespaceUri)
    {
        if (prefix == null)
            throw new ArgumentNullException(StringResolver.Decode(-75941981));
        if (localName == null)
            throw new ArgumentNullException(StringResolver.Decode(-75941954));
        namespaceUri = ResolvePrefix(prefix, namespaceUri);
        return GetDocument().CreateElement(prefix, localName, namespaceUri);
    }

    internal XmlAttribute CreateQualifiedAttribute(string prefix, string localName, string namespaceUri, string value)
    {
        if (prefix == null)
            throw new ArgumentNullException(StringResolver.Decode(-75941963));
        if (localName == null)
            throw new ArgumentNullException(StringResolver.Decode(-75942080));
        if (value == null)
            throw new ArgumentNullException(StringResolver.Decode(-75942049));
        namespaceUri = ResolvePrefix(prefix, namespaceUri);
        XmlAttribute attribute = GetDocument().CreateAttribute(prefix, localName, namespaceUri);
        attribute.Value = value;
        return attribute;
    }

    /// <summary>
    /// An unknown ordinary prefix is registered with namespaceUri, which must then be non-null, and
    /// that URI is returned. A known prefix returns its registered URI and ignores namespaceUri.
    /// The two exempt prefixes are never added and always resolve through LookupNamespace. Example:
    /// creating rdf registers its prefix, and a later call passing another URI for that prefix
    /// still gets rdf's URI.
    /// </summary>
    internal string ResolvePrefix(string prefix, string namespaceUri)
    {
        if (prefix == null)
            throw new ArgumentNullException(StringResolver.Decode(-75942038));

        if (!GetNamespaceManager().HasNamespace(prefix))
        {
            if (prefix != StringResolver.Decode(-75591155) && prefix != StringResolver.Decode(-75591087))
            {
                if (namespaceUri == null)
                    throw new ArgumentNullException(StringResolver.Decode(-75942047));
                GetNamespaceManager().AddNamespace(prefix, namespaceUri);
                return namespaceUri;
            }
        }
        return GetNamespaceManager().LookupNamespace(prefix);
    }

    PdfObject2 ISource.Provide()
    {
        // Returns the same stream instance every time; the XML reaches it only through
        // SaveToStream.
        return _stream;
    }

    private void SaveToStream(object sender, ContextEventArgs2 e)
    {
        // Serializes the complete current document, including both processing instructions, into
        // the stream's content.
        GetDocument().Save(_stream.GetStream());
    }

    private void ClearStream(object sender, ContextEventArgs2 e)
    {
        // Empties only the stream; the XmlDocument is untouched, so a later SaveToStream writes it
        // again from the current document.
        _stream.ClearContent();
    }
}
