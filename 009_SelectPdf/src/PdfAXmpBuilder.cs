/*
 * Builds and edits an XMP packet held in an XmlDocument. A new builder writes, in order, a header
 * processing instruction, a qualified root element, a conformance identification block chosen by
 * the options' conformance level, and a trailer processing instruction. Alternatively, it adopts
 * an existing document and registers the prefixes of its elements. All qualified nodes go through
 * ResolvePrefix, so the shared XmlNamespaceManager knows every prefix that later XPath lookups
 * use. Extension schemas gather in one bag that is found or created on demand, and property values
 * go into separate description elements appended under the root description element.
 */
using System;
using System.Collections.Generic;
using System.Xml;

internal sealed class PdfAXmpBuilder
{
    /// <summary>
    /// Read only while Initialize runs, so calling SetConformanceOptions after construction does
    /// not change the identification block already written.
    /// </summary>
    private Document2 conformanceOptions;
    /// <summary>
    /// Always replaced together with namespaceManager, because the manager is built over this
    /// document's NameTable.
    /// </summary>
    private XmlDocument xmlDocument;
    private XmlNamespaceManager namespaceManager;
    /// <summary>
    /// The six writers are created lazily, each given this builder, and cached so every later call
    /// returns the same instance.
    /// </summary>
    private DublinCoreSchemaWriter schemaWriter;
    private PagedTextMetadata identificationWriter;
    private JobTicketSchema extensionWriter;
    private XmpBasicProperties propertyWriter;
    private XmpRightsSchema documentInfoWriter;
    private XmpMetadataSchema viewWriter;

    /// <summary>
    /// With no options, AddConformanceIdentification appends only an empty identification element.
    /// </summary>
    public PdfAXmpBuilder()
    {
        this.Initialize();
    }

    /// <summary>
    /// Only Pdf_A_1b, Pdf_A_2b, Pdf_A_3b, Pdf_A_3u and Pdf_A_3a produce part and level attributes;
    /// any other level, or null, leaves the identification element empty.
    /// </summary>
    public PdfAXmpBuilder(Document2 conformanceOptions)
    {
        this.conformanceOptions = conformanceOptions;
        this.Initialize();
    }

    /// <summary>
    /// Adopts the given document as is: no header, root, identification or trailer is added, and
    /// conformanceOptions stays null.
    /// </summary>
    public PdfAXmpBuilder(XmlDocument document)
    {
        if (document == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        this.InitializeFromDocument(document);
    }

    public Document2 GetConformanceOptions()
    {
        return this.conformanceOptions;
    }

    public void SetConformanceOptions(Document2 conformanceOptions)
    {
        this.conformanceOptions = conformanceOptions;
    }

    /// <summary>
    /// Reset clears only this cached writer, so it is the one writer rebuilt after
    /// InitializeFromDocument.
    /// </summary>
    public DublinCoreSchemaWriter SchemaWriter()
    {
        if (this.schemaWriter == null)
        {
            this.schemaWriter = new DublinCoreSchemaWriter(this);
        }
        return this.schemaWriter;
    }

    public PagedTextMetadata IdentificationWriter()
    {
        if (this.identificationWriter == null)
        {
            this.identificationWriter = new PagedTextMetadata(this);
        }
        return this.identificationWriter;
    }

    public JobTicketSchema ExtensionWriter()
    {
        if (this.extensionWriter == null)
        {
            this.extensionWriter = new JobTicketSchema(this);
        }
        return this.extensionWriter;
    }

    public XmpBasicProperties PropertyWriter()
    {
        if (this.propertyWriter == null)
        {
            this.propertyWriter = new XmpBasicProperties(this);
        }
        return this.propertyWriter;
    }

    public XmpRightsSchema DocumentInfoWriter()
    {
        if (this.documentInfoWriter == null)
        {
            this.documentInfoWriter = new XmpRightsSchema(this);
        }
        return this.documentInfoWriter;
    }

    public XmpMetadataSchema ViewWriter()
    {
        if (this.viewWriter == null)
        {
            this.viewWriter = new XmpMetadataSchema(this);
        }
        return this.viewWriter;
    }

    public XmlDocument GetXmlDocument()
    {
        return this.xmlDocument;
    }

    public XmlNamespaceManager GetNamespaceManager()
    {
        return this.namespaceManager;
    }

    /// <summary>
    /// Runs a fixed XPath through the namespace manager, so every prefix in that path must already
    /// be registered. No match throws, while a match that is not an element returns null.
    /// </summary>
    internal XmlElement GetDescriptionElement()
    {
        XmlNode node = this.GetXmlDocument().SelectSingleNode(StringResolver.Decode(-75940916), this.GetNamespaceManager());
        if (node == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        return node as XmlElement;
    }

    /// <summary>
    /// This element is the parent of every description appended by the builder and carries the
    /// namespace declarations added by AddNamespaceAttribute.
    /// </summary>
    internal XmlElement GetRootDescriptionElement()
    {
        XmlNode node = this.GetXmlDocument().SelectSingleNode(StringResolver.Decode(-75940899), this.GetNamespaceManager());
        if (node == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        return node as XmlElement;
    }

    /// <summary>
    /// Reset runs before the new document is stored, and the manager is rebuilt from the new
    /// NameTable. A document with no DocumentElement makes RegisterNamespaces throw on the null
    /// element.
    /// </summary>
    public void InitializeFromDocument(XmlDocument document)
    {
        if (document == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        this.Reset();
        this.xmlDocument = document;
        this.namespaceManager = new XmlNamespaceManager(this.xmlDocument.NameTable);
        this.RegisterNamespaces(this.xmlDocument.DocumentElement, this.namespaceManager);
    }

    /// <summary>
    /// The element is deep-imported first because AppendChild rejects a node owned by another
    /// XmlDocument.
    /// </summary>
    public void AppendElementToDocument(XmlElement element)
    {
        if (element == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        XmlElement imported = this.GetXmlDocument().ImportNode(element, true) as XmlElement;
        element = imported;
        // Registration runs on the imported copy before it is appended, so later XPath queries can
        // resolve its prefixes. A prefix already known keeps its first URI.
        this.RegisterNamespaces(element, this.namespaceManager);
        this.GetRootDescriptionElement().AppendChild(element);
    }

    /// <summary>
    /// The manager must exist before any CreateQualifiedElement call. The root is appended before
    /// the identification step, whose GetDescriptionElement lookup throws when nothing matches, and
    /// the trailer goes last so it follows the root.
    /// </summary>
    private void Initialize()
    {
        this.xmlDocument = new XmlDocument();
        this.namespaceManager = new XmlNamespaceManager(this.GetXmlDocument().NameTable);
        this.AddHeaderInstruction();
        this.AddRootElement();
        this.AddConformanceIdentification();
        this.AddTrailerInstruction();
    }

    private void AddHeaderInstruction()
    {
        string data = StringResolver.Decode(-75940961);
        XmlProcessingInstruction instruction = this.GetXmlDocument().CreateProcessingInstruction(StringResolver.Decode(-75941024), data);
        this.GetXmlDocument().AppendChild(instruction);
    }

    private void AddRootElement()
    {
        // Becomes the document element, so it must be the only element appended directly to the
        // document.
        XmlElement root = this.CreateQualifiedElement(StringResolver.Decode(-75685399), StringResolver.Decode(-75941006), StringResolver.Decode(-75941108));
        this.GetXmlDocument().AppendChild(root);
    }

    /// <summary>
    /// Appends a description carrying an empty about attribute and one attribute in the extension
    /// namespace, then registers that extension schema. A non-empty value adds a second description
    /// holding property &gt; container &gt; item, with the value as the item's text. Null or empty
    /// adds only the first part. Each call appends the same schema to the bag again.
    /// </summary>
    public void AddMetadataEntries(string value)
    {
        XmlElement description = this.CreateQualifiedElement(StringResolver.Decode(-75567277), StringResolver.Decode(-75567255), StringResolver.Decode(-75567233));
        description.Attributes.Append(this.CreateQualifiedAttribute(StringResolver.Decode(-75567277), StringResolver.Decode(-75567315), StringResolver.Decode(-75567233), string.Empty));
        // The prefix, namespace and local name used here match the schema and property that
        // AddExtensionSchema registers, so the schema describes this exact attribute.
        description.Attributes.Append(this.CreateQualifiedAttribute(StringResolver.Decode(-75918159), StringResolver.Decode(-75567303), StringResolver.Decode(-75918269), StringResolver.Decode(-75684756)));
        this.GetRootDescriptionElement().AppendChild(description);
        this.AddExtensionSchema();
        if (!string.IsNullOrEmpty(value))
        {
            XmlElement valueDescription = this.CreateQualifiedElement(StringResolver.Decode(-75567277), StringResolver.Decode(-75567255), StringResolver.Decode(-75567233));
            valueDescription.Attributes.Append(this.CreateQualifiedAttribute(StringResolver.Decode(-75567277), StringResolver.Decode(-75567315), StringResolver.Decode(-75567233), string.Empty));
            XmlElement item;
            XmlElement property = this.CreateQualifiedElement(StringResolver.Decode(-75929780), StringResolver.Decode(-75592145), StringResolver.Decode(-75955874));
            XmlElement container = this.CreateQualifiedElement(StringResolver.Decode(-75567277), StringResolver.Decode(-75666239), StringResolver.Decode(-75567233));
            item = this.CreateQualifiedElement(StringResolver.Decode(-75567277), StringResolver.Decode(-75626599), StringResolver.Decode(-75567233));
            // Made with XmlDocument.CreateAttribute directly, so this attribute's prefix is not
            // added to the namespace manager.
            XmlAttribute attribute = this.GetXmlDocument().CreateAttribute(StringResolver.Decode(-75591155), StringResolver.Decode(-75941206), StringResolver.Decode(-75941215));
            attribute.Value = StringResolver.Decode(-75941160);
            item.Attributes.Append(attribute);
            item.InnerText = value;
            container.AppendChild(item);
            property.AppendChild(container);
            valueDescription.AppendChild(property);
            this.GetRootDescriptionElement().AppendChild(valueDescription);
        }
    }

    /// <summary>
    /// Builds a schema description with one property and appends it to the shared bag. Its prefix
    /// and namespace equal those of the attribute written in AddMetadataEntries, and the property's
    /// name equals that attribute's local name.
    /// </summary>
    private void AddExtensionSchema()
    {
        XmlElement schema = this.CreateSchemaDescription(StringResolver.Decode(-75918214), StringResolver.Decode(-75918269), StringResolver.Decode(-75918159));
        this.AddSchemaProperty(schema, StringResolver.Decode(-75567303), StringResolver.Decode(-75500045), StringResolver.Decode(-75636781), StringResolver.Decode(-75918311));
        this.GetSchemasBag().AppendChild(schema);
    }

    /// <summary>
    /// Prefix and namespaceUri are required, and schemaName falls back to prefix. Every non-empty
    /// key becomes a schema property with a fixed value type and category, and the key also serves
    /// as its description. Example: {"a":"1", "":"x", "b":null} yields schema properties a and b,
    /// plus one description with a = "1" and b = "". An empty dictionary still appends the schema
    /// but adds no description.
    /// </summary>
    public void AddDescriptionNode(string prefix, string namespaceUri, string schemaName, IDictionary<string, string> properties)
    {
        if (string.IsNullOrEmpty(prefix))
        {
            throw new Exception(StringResolver.Decode(-75918279));
        }
        if (string.IsNullOrEmpty(namespaceUri))
        {
            throw new Exception(StringResolver.Decode(-75917849));
        }
        XmlElement description;
        // The namespace is declared on the root before properties are written, so the text
        // elements under the description use a prefix already present there.
        XmlElement schema = this.CreateSchemaDescription(schemaName ?? prefix, namespaceUri, prefix);
        this.AddNamespaceAttribute(prefix, namespaceUri);
        if (properties != null)
        {
            foreach (KeyValuePair<string, string> property in properties)
            {
                if (string.IsNullOrEmpty(property.Key))
                {
                    continue;
                }
                this.AddSchemaProperty(schema, property.Key, StringResolver.Decode(-75623356), StringResolver.Decode(-75942217), property.Key);
            }
        }
        this.GetSchemasBag().AppendChild(schema);
        if (properties != null)
        {
            description = this.CreateQualifiedElement(StringResolver.Decode(-75567277), StringResolver.Decode(-75567255), StringResolver.Decode(-75567233));
            description.Attributes.Append(this.CreateQualifiedAttribute(StringResolver.Decode(-75567277), StringResolver.Decode(-75567315), StringResolver.Decode(-75567233), string.Empty));
            bool added = false;
            foreach (KeyValuePair<string, string> property in properties)
            {
                if (!string.IsNullOrEmpty(property.Key))
                {
                    description.AppendChild(this.CreateTextElement(prefix, property.Key, namespaceUri, property.Value ?? string.Empty));
                    added = true;
                }
            }
            // A description is appended only when at least one key was written, so the root never
            // gets an empty value description from this method.
            if (added)
            {
                this.GetRootDescriptionElement().AppendChild(description);
            }
        }
    }

    /// <summary>
    /// Returns the single bag that all extension schemas share. The prefix is registered in the
    /// manager before SelectSingleNode so the XPath can resolve it. The three namespace
    /// declarations are idempotent per prefix. Only the first call creates the description &gt;
    /// schemas &gt; bag chain; later calls find and return the existing bag.
    /// </summary>
    private XmlElement GetSchemasBag()
    {
        this.ResolvePrefix(StringResolver.Decode(-75941432), StringResolver.Decode(-75941412));
        this.AddNamespaceAttribute(StringResolver.Decode(-75941432), StringResolver.Decode(-75941412));
        this.AddNamespaceAttribute(StringResolver.Decode(-75941560), StringResolver.Decode(-75941543));
        this.AddNamespaceAttribute(StringResolver.Decode(-75941495), StringResolver.Decode(-75941476));
        XmlNode existing = this.GetXmlDocument().SelectSingleNode(StringResolver.Decode(-75917916), this.GetNamespaceManager());
        if (existing is XmlElement)
        {
            return existing as XmlElement;
        }
        XmlElement description = this.CreateQualifiedElement(StringResolver.Decode(-75567277), StringResolver.Decode(-75567255), StringResolver.Decode(-75567233));
        description.Attributes.Append(this.CreateQualifiedAttribute(StringResolver.Decode(-75567277), StringResolver.Decode(-75567315), StringResolver.Decode(-75567233), string.Empty));
        XmlElement schemas = this.CreateQualifiedElement(StringResolver.Decode(-75941432), StringResolver.Decode(-75941513), StringResolver.Decode(-75941412));
        XmlElement bag = this.CreateQualifiedElement(StringResolver.Decode(-75567277), StringResolver.Decode(-75941631), StringResolver.Decode(-75567233));
        schemas.AppendChild(bag);
        description.AppendChild(schemas);
        this.GetRootDescriptionElement().AppendChild(description);
        return bag;
    }

    /// <summary>
    /// The existing-attribute check is keyed by prefix, so the first URI declared for a prefix is
    /// kept and later calls with another URI change nothing. The manager is not updated here.
    /// </summary>
    private void AddNamespaceAttribute(string prefix, string namespaceUri)
    {
        XmlElement root = this.GetRootDescriptionElement();
        if (root.HasAttribute(StringResolver.Decode(-75942133) + prefix))
        {
            return;
        }
        XmlAttribute attribute = this.GetXmlDocument().CreateAttribute(StringResolver.Decode(-75591087), prefix, StringResolver.Decode(-75942115));
        attribute.Value = namespaceUri;
        root.Attributes.Append(attribute);
    }

    /// <summary>
    /// Returns a detached item whose fixed attribute and three text children follow a fixed order:
    /// schemaName, namespaceUri, prefix. Callers add properties before appending the item to the
    /// bag.
    /// </summary>
    private XmlElement CreateSchemaDescription(string schemaName, string namespaceUri, string prefix)
    {
        XmlElement item = this.CreateQualifiedElement(StringResolver.Decode(-75567277), StringResolver.Decode(-75626599), StringResolver.Decode(-75567233));
        item.Attributes.Append(this.CreateQualifiedAttribute(StringResolver.Decode(-75567277), StringResolver.Decode(-75941601), StringResolver.Decode(-75567233), StringResolver.Decode(-75941585)));
        item.AppendChild(this.CreateTextElement(StringResolver.Decode(-75941560), StringResolver.Decode(-75941570), StringResolver.Decode(-75941543), schemaName));
        item.AppendChild(this.CreateTextElement(StringResolver.Decode(-75941560), StringResolver.Decode(-75942161), StringResolver.Decode(-75941543), namespaceUri));
        item.AppendChild(this.CreateTextElement(StringResolver.Decode(-75941560), StringResolver.Decode(-75942158), StringResolver.Decode(-75941543), prefix));
        return item;
    }

    /// <summary>
    /// Looks among the schema's direct children for the property-list element in the schema
    /// namespace and takes its first sequence child in the container namespace. Only the first such
    /// list is examined. The first property therefore creates the list and its sequence, and later
    /// properties join the same sequence.
    /// </summary>
    private void AddSchemaProperty(XmlElement schema, string name, string valueType, string category, string description)
    {
        XmlElement sequence = null;
        foreach (XmlNode node in schema.ChildNodes)
        {
            if (!(node.LocalName == StringResolver.Decode(-75942257)))
            {
                continue;
            }
            if (node.NamespaceURI == StringResolver.Decode(-75941543))
            {
                foreach (XmlNode child in node.ChildNodes)
                {
                    if (!(child.LocalName == StringResolver.Decode(-75942242)) || !(child.NamespaceURI == StringResolver.Decode(-75567233)))
                    {
                        continue;
                    }
                    sequence = child as XmlElement;
                    break;
                }
                break;
            }
        }
        if (sequence == null)
        {
            XmlElement property = this.CreateQualifiedElement(StringResolver.Decode(-75941560), StringResolver.Decode(-75942257), StringResolver.Decode(-75941543));
            sequence = this.CreateQualifiedElement(StringResolver.Decode(-75567277), StringResolver.Decode(-75942242), StringResolver.Decode(-75567233));
            property.AppendChild(sequence);
            schema.AppendChild(property);
        }
        XmlElement item = this.CreateQualifiedElement(StringResolver.Decode(-75567277), StringResolver.Decode(-75626599), StringResolver.Decode(-75567233));
        item.Attributes.Append(this.CreateQualifiedAttribute(StringResolver.Decode(-75567277), StringResolver.Decode(-75941601), StringResolver.Decode(-75567233), StringResolver.Decode(-75941585)));
        // Each property item has four text children in fixed order: name, valueType, category,
        // description.
        item.AppendChild(this.CreateTextElement(StringResolver.Decode(-75941495), StringResolver.Decode(-75667581), StringResolver.Decode(-75941476), name));
        item.AppendChild(this.CreateTextElement(StringResolver.Decode(-75941495), StringResolver.Decode(-75942252), StringResolver.Decode(-75941476), valueType));
        item.AppendChild(this.CreateTextElement(StringResolver.Decode(-75941495), StringResolver.Decode(-75942236), StringResolver.Decode(-75941476), category));
        item.AppendChild(this.CreateTextElement(StringResolver.Decode(-75941495), StringResolver.Decode(-75634059), StringResolver.Decode(-75941476), description));
        sequence.AppendChild(item);
    }

    /// <summary>
    /// The text is set through InnerText, so XML special characters in it are escaped rather than
    /// parsed as markup.
    /// </summary>
    private XmlElement CreateTextElement(string prefix, string localName, string namespaceUri, string text)
    {
        XmlElement element = this.CreateQualifiedElement(prefix, localName, namespaceUri);
        element.InnerText = text;
        return element;
    }

    /// <summary>
    /// For each supported level, the prefix is added to the manager first, so ResolvePrefix then
    /// returns that mapping for the part and level attributes. Attributes are appended as about,
    /// level, part. The description is appended to GetDescriptionElement and then to
    /// identification. Because AppendChild moves a node that already has a parent, it ends up only
    /// inside identification, which is itself appended last.
    /// </summary>
    private void AddConformanceIdentification()
    {
        XmlElement firstDescription, secondDescription, thirdDescription;
        XmlElement identification = this.CreateQualifiedElement(StringResolver.Decode(-75567277), StringResolver.Decode(-75941103), StringResolver.Decode(-75567233));
        string conformance;
        if (this.GetConformanceOptions() != null && this.GetConformanceOptions().GetConformanceLevel() == PdfConformance2.Pdf_A_1b)
        {
            this.GetNamespaceManager().AddNamespace(StringResolver.Decode(-75567188), StringResolver.Decode(-75567175));
            firstDescription = this.CreateQualifiedElement(StringResolver.Decode(-75567277), StringResolver.Decode(-75567255), StringResolver.Decode(-75567233));
            XmlAttribute about = this.CreateQualifiedAttribute(StringResolver.Decode(-75567277), StringResolver.Decode(-75567315), StringResolver.Decode(-75567233), string.Empty);
            // This part value is also the one AddMetadataEntries writes on its extension-namespace
            // attribute.
            XmlAttribute part = this.CreateQualifiedAttribute(StringResolver.Decode(-75567188), StringResolver.Decode(-75567303), StringResolver.Decode(-75567175), StringResolver.Decode(-75684756));
            XmlAttribute level = this.CreateQualifiedAttribute(StringResolver.Decode(-75567188), StringResolver.Decode(-75567308), StringResolver.Decode(-75567175), StringResolver.Decode(-75685317));
            firstDescription.Attributes.Append(about);
            firstDescription.Attributes.Append(level);
            firstDescription.Attributes.Append(part);
            this.GetDescriptionElement().AppendChild(firstDescription);
            identification.AppendChild(firstDescription);
        }
        else if (this.GetConformanceOptions() != null && this.GetConformanceOptions().GetConformanceLevel() == PdfConformance2.Pdf_A_2b)
        {
            this.GetNamespaceManager().AddNamespace(StringResolver.Decode(-75567188), StringResolver.Decode(-75567175));
            secondDescription = this.CreateQualifiedElement(StringResolver.Decode(-75567277), StringResolver.Decode(-75567255), StringResolver.Decode(-75567233));
            XmlAttribute about = this.CreateQualifiedAttribute(StringResolver.Decode(-75567277), StringResolver.Decode(-75567315), StringResolver.Decode(-75567233), string.Empty);
            XmlAttribute part = this.CreateQualifiedAttribute(StringResolver.Decode(-75567188), StringResolver.Decode(-75567303), StringResolver.Decode(-75567175), StringResolver.Decode(-75684751));
            XmlAttribute level = this.CreateQualifiedAttribute(StringResolver.Decode(-75567188), StringResolver.Decode(-75567308), StringResolver.Decode(-75567175), StringResolver.Decode(-75685317));
            secondDescription.Attributes.Append(about);
            secondDescription.Attributes.Append(level);
            secondDescription.Attributes.Append(part);
            this.GetDescriptionElement().AppendChild(secondDescription);
            identification.AppendChild(secondDescription);
        }
        else if (this.GetConformanceOptions() != null)
        {
            // Example: Pdf_A_3u starts with the same level string used by 1b, 2b and 3b, is
            // overridden by its own string, and gets the third-part value. Pdf_A_3b keeps the
            // shared level.
            if (this.GetConformanceOptions().GetConformanceLevel() == PdfConformance2.Pdf_A_3b || this.GetConformanceOptions().GetConformanceLevel() == PdfConformance2.Pdf_A_3u || this.GetConformanceOptions().GetConformanceLevel() == PdfConformance2.Pdf_A_3a)
            {
                conformance = StringResolver.Decode(-75685317);
                if (this.GetConformanceOptions().GetConformanceLevel() == PdfConformance2.Pdf_A_3u)
                {
                    conformance = StringResolver.Decode(-75685872);
                }
                else if (this.GetConformanceOptions().GetConformanceLevel() == PdfConformance2.Pdf_A_3a)
                {
                    conformance = StringResolver.Decode(-75685348);
                }
                this.GetNamespaceManager().AddNamespace(StringResolver.Decode(-75567188), StringResolver.Decode(-75567175));
                thirdDescription = this.CreateQualifiedElement(StringResolver.Decode(-75567277), StringResolver.Decode(-75567255), StringResolver.Decode(-75567233));
                XmlAttribute about = this.CreateQualifiedAttribute(StringResolver.Decode(-75567277), StringResolver.Decode(-75567315), StringResolver.Decode(-75567233), string.Empty);
                XmlAttribute part = this.CreateQualifiedAttribute(StringResolver.Decode(-75567188), StringResolver.Decode(-75567303), StringResolver.Decode(-75567175), StringResolver.Decode(-75684838));
                XmlAttribute level = this.CreateQualifiedAttribute(StringResolver.Decode(-75567188), StringResolver.Decode(-75567308), StringResolver.Decode(-75567175), conformance);
                thirdDescription.Attributes.Append(about);
                thirdDescription.Attributes.Append(level);
                thirdDescription.Attributes.Append(part);
                this.GetDescriptionElement().AppendChild(thirdDescription);
                identification.AppendChild(thirdDescription);
            }
        }
        // Appended even when no branch matched, so the document always contains an identification
        // element, which may be empty.
        this.GetDescriptionElement().AppendChild(identification);
    }

    /// <summary>
    /// Shares its target with the header instruction and differs only in data. It must stay the
    /// last child appended to the document.
    /// </summary>
    private void AddTrailerInstruction()
    {
        string data = StringResolver.Decode(-75941906);
        XmlProcessingInstruction instruction = this.GetXmlDocument().CreateProcessingInstruction(StringResolver.Decode(-75941024), data);
        this.GetXmlDocument().AppendChild(instruction);
    }

    /// <summary>
    /// Leaves the other five cached writers in place.
    /// </summary>
    private void Reset()
    {
        this.xmlDocument = null;
        this.namespaceManager = null;
        this.schemaWriter = null;
    }

    /// <summary>
    /// Walks element children depth-first and records only non-empty prefixes not yet known, so for
    /// a prefix seen twice the first URI wins. Attribute prefixes and non-element children are not
    /// examined. Recursion depth equals the nesting depth of the tree.
    /// </summary>
    private void RegisterNamespaces(XmlElement element, XmlNamespaceManager manager)
    {
        if (element == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (manager == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        string prefix = element.Prefix;
        string namespaceUri = element.NamespaceURI;
        if (prefix != null)
        {
            if (prefix.Length > 0 && namespaceUri != null && !manager.HasNamespace(prefix))
            {
                manager.AddNamespace(prefix, namespaceUri);
            }
        }
        if (element.HasChildNodes)
        {
            for (XmlNode child = element.FirstChild; child != null; child = child.NextSibling)
            {
                if (child.NodeType == XmlNodeType.Element)
                {
                    this.RegisterNamespaces(child as XmlElement, manager);
                }
            }
        }
    }

    /// <summary>
    /// Creates an unprefixed element without touching the namespace manager.
    /// </summary>
    internal XmlElement CreateElement4(string name)
    {
        if (name == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        return this.GetXmlDocument().CreateElement(name);
    }

    /// <summary>
    /// The namespace used is the one ResolvePrefix returns. If prefix p is already mapped to A,
    /// CreateQualifiedElement(p, x, B) creates x in A and ignores B. A null URI is accepted only
    /// for a prefix already known.
    /// </summary>
    internal XmlElement CreateQualifiedElement(string prefix, string localName, string namespaceUri)
    {
        if (prefix == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (localName == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        namespaceUri = this.ResolvePrefix(prefix, namespaceUri);
        return this.GetXmlDocument().CreateElement(prefix, localName, namespaceUri);
    }

    /// <summary>
    /// Creates an unqualified attribute; null name or value throws, and an empty value is allowed.
    /// </summary>
    internal XmlAttribute CreateAttribute3(string name, string value)
    {
        if (name == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (value == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        XmlAttribute attribute = this.GetXmlDocument().CreateAttribute(name);
        attribute.Value = value;
        return attribute;
    }

    /// <summary>
    /// Follows the same prefix rule as CreateQualifiedElement. Value must not be null, but an empty
    /// string is allowed, as the about attributes use.
    /// </summary>
    internal XmlAttribute CreateQualifiedAttribute(string prefix, string localName, string namespaceUri, string value)
    {
        if (prefix == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (localName == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (value == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        namespaceUri = this.ResolvePrefix(prefix, namespaceUri);
        XmlAttribute attribute = this.GetXmlDocument().CreateAttribute(prefix, localName, namespaceUri);
        attribute.Value = value;
        return attribute;
    }

    /// <summary>
    /// An unknown prefix is registered with the given URI, and null then throws. A known prefix
    /// returns its stored URI whatever was passed, so the first registration is permanent for this
    /// manager.
    /// </summary>
    internal string ResolvePrefix(string prefix, string namespaceUri)
    {
        if (prefix == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        string resolved = namespaceUri;
        if (!this.GetNamespaceManager().HasNamespace(prefix))
        {
            if (namespaceUri == null)
            {
                throw new Exception(StringResolver.Decode(-75901179));
            }
            this.GetNamespaceManager().AddNamespace(prefix, namespaceUri);
        }
        else
        {
            resolved = this.GetNamespaceManager().LookupNamespace(prefix);
        }
        return resolved;
    }
}
