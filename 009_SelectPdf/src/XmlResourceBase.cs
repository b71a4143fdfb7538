/*
 * Base for one metadata section that lives as an element under the writer's root description and
 * is identified by an attribute, named from the resource name, that holds the resource id. It
 * builds that element, finds an existing one through an XPath query, and hands out section, field,
 * table and entry objects bound to the same writer, element, name and id. Those objects are kept
 * in one cache keyed by id. IndexPrefixes and FlushImports share a static registry of nodes keyed
 * by child prefix, which FlushImports copies once into this section's node.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Xml;

/// <summary>
/// Derived classes must return stable values from GetResourceName and GetResourceId, because both
/// are read when building, finding and binding every child object.
/// </summary>
public abstract class XmlResourceBase : XmlNodeAdapter
{
    public abstract SchemaKind CreateRoot();

    protected abstract string GetResourceName();

    protected abstract string GetResourceId();

    /// <summary>
    /// GetResourceName is called from this constructor before any derived constructor body has run,
    /// so overrides must not depend on state set there. A null resource name skips ApplyChanges.
    /// </summary>
    protected internal XmlResourceBase(PdfaMetadataWriter xmlPart) : base(xmlPart.GetRootDescription(), StringResolver.Decode(-75567277), StringResolver.Decode(-75567255), StringResolver.Decode(-75567233))
    {
        if (xmlPart == null)
        {
            throw new System.ArgumentNullException(StringResolver.Decode(-75942020));
        }
        this.metadataWriter = xmlPart;
        // One table serves sections, fields, tables and entries, so all four kinds share a single
        // id key space.
        this.cache = new Hashtable();
        if (this.GetResourceName() != null)
        {
            this.ApplyChanges();
        }
    }

    protected internal PdfaMetadataWriter Document()
    {
        PdfaMetadataWriter result = this.metadataWriter;
        return result;
    }

    /// <summary>
    /// Creates the section element under this node and adds an empty qualified attribute in the
    /// section namespace. It then adds an attribute whose name is a fixed prefix joined to the
    /// resource name and whose value is the resource id; CreateElement later matches on that name
    /// and value. ResolvePrefix registers the same name and id with the writer.
    /// </summary>
    protected override void BuildContent()
    {
        XmlElement node = this.Document().CreateQualifiedElement(this.GetNamespace(), this.GetName(), this.GetPrefix());
        this.GetNode().AppendChild(node);
        XmlAttribute node2 = this.Document().CreateQualifiedAttribute(this.GetNamespace(), StringResolver.Decode(-75567315), this.GetPrefix(), string.Empty);
        node.Attributes.Append(node2);
        XmlAttribute node3 = this.Document().CreateAttribute2(StringResolver.Decode(-75942133) + this.GetResourceName(), this.GetResourceId());
        node.Attributes.Append(node3);
        this.Document().ResolvePrefix(this.GetResourceName(), this.GetResourceId());
    }

    /// <summary>
    /// Returns the first element matching the namespace and name whose resource-name attribute, in
    /// a fixed namespace, equals GetResourceId. The query is not run at all when the namespace
    /// manager lacks the namespace, which yields null, as does a search with no match.
    /// </summary>
    protected override XmlElement CreateElement()
    {
        int num = 0;
        XmlNodeList xmlNodeList = null;
        string xpath = StringResolver.Decode(-75942140) + this.GetNamespace() + StringResolver.Decode(-75686886) + this.GetName();
        if (this.Document().GetNamespaceManager().HasNamespace(this.GetNamespace()))
        {
            xmlNodeList = this.GetNode().SelectNodes(xpath, this.Document().GetNamespaceManager());
        }
        if (xmlNodeList == null)
        {
            return null;
        }
        XmlElement result = null;
        int count = xmlNodeList.Count;
        while (num < count)
        {
            XmlNode xmlNode = xmlNodeList[num];
            // Elements without the attribute are skipped rather than matched.
            XmlAttribute xmlAttribute = (XmlAttribute)xmlNode.Attributes.GetNamedItem(this.GetResourceName(), StringResolver.Decode(-75942115));
            if (xmlAttribute != null && xmlAttribute.Value.Equals(this.GetResourceId()))
            {
                result = (xmlNode as XmlElement);
                break;
            }
            num++;
        }
        return result;
    }

    /// <summary>
    /// Always builds a new object; GetSection is the path that reuses one per id.
    /// </summary>
    protected XmlValueElement2 CreateSection(string id)
    {
        if (id == null)
        {
            throw new System.ArgumentNullException(StringResolver.Decode(-75942095));
        }
        PdfaMetadataWriter writer = this.Document();
        XmlValueElement2 result = new XmlValueElement2(writer, this.GetElement(), this.GetResourceName(), id, this.GetResourceId());
        return result;
    }

    protected XmlValueElement2 GetSection(string id)
    {
        if (id == null)
        {
            throw new System.ArgumentNullException(StringResolver.Decode(-75942708));
        }
        // The as-cast yields null when the id is cached under another kind, so that object is
        // replaced by a new section under the same id.
        XmlValueElement2 xmlPart = this.cache[id] as XmlValueElement2;
        if (xmlPart == null)
        {
            xmlPart = this.CreateSection(id);
            this.cache[id] = xmlPart;
        }
        return xmlPart;
    }

    /// <summary>
    /// Removes the id whatever kind is cached under it; an id that is not present leaves the cache
    /// unchanged.
    /// </summary>
    protected void RemoveCachedSection(string id)
    {
        if (id == null)
        {
            throw new System.ArgumentNullException(StringResolver.Decode(-75942693));
        }
        Hashtable hashtable = this.cache;
        hashtable.Remove(id);
    }

    /// <summary>
    /// Scans the same elements CreateElement searches. It skips those whose last child has one of a
    /// fixed set of prefixes or local names, or whose first child has a fixed local name. In each
    /// remaining element, every child whose local name equals name records the element under that
    /// child's prefix, so a later element with the same prefix overwrites an earlier one.
    /// </summary>
    internal void IndexPrefixes(string name)
    {
        XmlNodeList xmlNodeList = null;
        string xpath = StringResolver.Decode(-75942140) + this.GetNamespace() + StringResolver.Decode(-75686886) + this.GetName();
        if (this.Document().GetNamespaceManager().HasNamespace(this.GetNamespace()))
        {
            xmlNodeList = this.GetNode().SelectNodes(xpath, this.Document().GetNamespaceManager());
        }
        if (xmlNodeList == null)
        {
            return;
        }
        int count = xmlNodeList.Count;
        for (int num = 0; num < count; num++)
        {
            XmlNode xmlNode = xmlNodeList[num];
            // FirstChild cannot be null here because LastChild was checked first.
            if (xmlNode.LastChild != null
                && xmlNode.LastChild.Prefix != StringResolver.Decode(-75941347)
                && xmlNode.LastChild.Prefix != StringResolver.Decode(-75526426)
                && xmlNode.LastChild.Prefix != StringResolver.Decode(-75929780)
                && xmlNode.LastChild.Prefix != StringResolver.Decode(-75526513)
                && xmlNode.LastChild.Prefix != StringResolver.Decode(-75526503)
                && xmlNode.LastChild.Prefix != StringResolver.Decode(-75526485)
                && xmlNode.LastChild.Prefix != StringResolver.Decode(-75526470)
                && xmlNode.FirstChild.LocalName != StringResolver.Decode(-75526550)
                && xmlNode.LastChild.LocalName != StringResolver.Decode(-75955743)
                && xmlNode.LastChild.Prefix != StringResolver.Decode(-75526550))
            {
                for (int num2 = 0; num2 < xmlNode.ChildNodes.Count; num2++)
                {
                    if (xmlNode.ChildNodes[num2].LocalName.Equals(name))
                    {
                        lock (XmlResourceBase.registeredNodes)
                        {
                            XmlResourceBase.registeredNodes[xmlNode.ChildNodes[num2].Prefix] = xmlNode;
                        }
                    }
                }
            }
        }
    }

    /// <summary>
    /// Runs at most once per instance. Each registered node from this node's document, whichever
    /// instance recorded it, is deep-copied through ImportNode and appended, leaving the original
    /// in place. Nodes registered from other documents are skipped.
    /// </summary>
    internal void FlushImports()
    {
        if (!this.importsFlushed)
        {
            this.importsFlushed = true;
            lock (XmlResourceBase.registeredNodes)
            {
                foreach (KeyValuePair<string, XmlNode> current in XmlResourceBase.registeredNodes)
                {
                    XmlNode xmlNode = current.Value;
                    if (xmlNode.OwnerDocument != this.GetNode().OwnerDocument)
                    {
                        continue;
                    }
                    xmlNode = this.GetNode().OwnerDocument.ImportNode(xmlNode, true);
                    this.GetNode().AppendChild(xmlNode);
                }
            }
        }
    }

    /// <summary>
    /// ArrayKind.None is rejected, so every field carries a concrete array kind.
    /// </summary>
    protected XmlValueField CreateField(string id, ArrayKind at)
    {
        if (id == null)
        {
            throw new System.ArgumentNullException(StringResolver.Decode(-75942698));
        }
        if (at == ArrayKind.None)
        {
            throw new System.ArgumentException(StringResolver.Decode(-75942675), StringResolver.Decode(-75942668));
        }
        XmlValueField result = new XmlValueField(this.Document(), this.GetElement(), this.GetResourceName(), id, this.GetResourceId(), at);
        return result;
    }

    /// <summary>
    /// The at argument matters only when a new field is created; a field already cached for the id
    /// is returned even if it was made with another kind.
    /// </summary>
    protected XmlValueField GetField(string id, ArrayKind at)
    {
        if (id == null)
        {
            throw new System.ArgumentNullException(StringResolver.Decode(-75942781));
        }
        XmlValueField xmlPart = this.cache[id] as XmlValueField;
        if (xmlPart == null)
        {
            xmlPart = this.CreateField(id, at);
            this.cache[id] = xmlPart;
        }
        return xmlPart;
    }

    protected PdfValue CreateTable(string id)
    {
        if (id == null)
        {
            throw new System.ArgumentNullException(StringResolver.Decode(-75942754));
        }
        PdfaMetadataWriter writer = this.Document();
        PdfValue result = new PdfValue(writer, this.GetElement(), this.GetResourceName(), id, this.GetResourceId());
        return result;
    }

    /// <summary>
    /// Follows the same reuse-or-replace rule as GetSection and GetField.
    /// </summary>
    protected PdfValue GetTable(string id)
    {
        if (id == null)
        {
            throw new System.ArgumentNullException(StringResolver.Decode(-75942763));
        }
        PdfValue xmlPart = this.cache[id] as PdfValue;
        if (xmlPart == null)
        {
            xmlPart = this.CreateTable(id);
            this.cache[id] = xmlPart;
        }
        return xmlPart;
    }

    /// <summary>
    /// Reuses a cached entry for the id and calls CreateEntryOfKind only on a miss, ignoring xt on
    /// a hit. When the kind matches no case, null is stored, so that id is rebuilt on every call.
    /// </summary>
    protected CachedXmlElement CreateEntry(string id, EntryKind xt)
    {
        if (id == null)
        {
            throw new System.ArgumentNullException(StringResolver.Decode(-75942752));
        }
        CachedXmlElement xmlPart = this.cache[id] as CachedXmlElement;
        if (xmlPart == null)
        {
            xmlPart = this.CreateEntryOfKind(id, xt);
            this.cache[id] = xmlPart;
        }
        return xmlPart;
    }

    /// <summary>
    /// An empty id marks the default instance. Each EntryKind below maps to its own class, and any
    /// other value falls through to null. The cache is not touched here.
    /// </summary>
    protected CachedXmlElement CreateEntryOfKind(string id, EntryKind xt)
    {
        if (id == null)
        {
            throw new System.ArgumentNullException(StringResolver.Decode(-75942721));
        }
        CachedXmlElement result = null;
        bool isDefaultInstance = string.IsNullOrEmpty(id);
        switch (xt)
        {
            case EntryKind.Dimensions:
                {
                    SettingsBag xmlPart = new SettingsBag(this.Document(), this.GetElement(), this.GetResourceName(), id, this.GetResourceId(), isDefaultInstance);
                    result = xmlPart;
                    break;
                }
            case EntryKind.Font:
                {
                    CacheSettings xmlPart2 = new CacheSettings(this.Document(), this.GetElement(), this.GetResourceName(), id, this.GetResourceId(), isDefaultInstance);
                    result = xmlPart2;
                    break;
                }
            case EntryKind.Colorant:
                {
                    StyleProperties xmlPart3 = new StyleProperties(this.Document(), this.GetElement(), this.GetResourceName(), id, this.GetResourceId(), isDefaultInstance);
                    result = xmlPart3;
                    break;
                }
            case EntryKind.Thumbnail:
                {
                    DocumentSettings xmlPart4 = new DocumentSettings(this.Document(), this.GetElement(), this.GetResourceName(), id, this.GetResourceId(), isDefaultInstance);
                    result = xmlPart4;
                    break;
                }
            case EntryKind.Job:
                {
                    JobEntry xmlPart5 = new JobEntry(this.Document(), this.GetElement(), this.GetResourceName(), id, this.GetResourceId(), isDefaultInstance);
                    result = xmlPart5;
                    break;
                }
        }
        return result;
    }

    /// <summary>
    /// Passes the empty id, so the result is a default instance of that kind, built fresh on each
    /// call and never cached.
    /// </summary>
    public CachedXmlElement GetDefaultEntry(EntryKind schemaType)
    {
        string id = string.Empty;
        CachedXmlElement result = this.CreateEntryOfKind(id, schemaType);
        return result;
    }

    private PdfaMetadataWriter metadataWriter;

    /// <summary>
    /// Set by FlushImports to stop the registered nodes from being appended a second time.
    /// </summary>
    private bool importsFlushed;

    /// <summary>
    /// Static, so it is shared by every instance and kept between calls; no shown code clears it.
    /// </summary>
    private static Dictionary<string, XmlNode> registeredNodes = new Dictionary<string, XmlNode>();

    private Hashtable cache;
}
