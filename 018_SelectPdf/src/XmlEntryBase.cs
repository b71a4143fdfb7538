/*
 * Base for XML nodes that hold named child entries inside a message envelope. Derived classes
 * supply an element name, an attribute value and the body writing. This class decides which
 * element entries attach to and caches each entry by name. A standalone node works under its
 * parent node; any other node works under its own element. Saving registers the name/value pair on
 * the shared context, appends an envelope element that carries them, then writes the body.
 */
using System;
using System.Xml;
using System.Collections;

internal abstract class XmlEntryBase : XmlNodeBase {
    /// <summary>
    /// Name-to-entry cache shared by all GetEntry overloads; one table holds both plain and block
    /// entries.
    /// </summary>
    private Hashtable entries;
    private bool standalone;
    /// <summary>
    /// Field initializers run before the base constructor, so IsPending reports true while that
    /// constructor runs; the constructor body then sets the flag to false.
    /// </summary>
    private bool pending = true;
    private bool written;

    protected abstract string GetElementName();
    protected abstract string GetAttributeValue();
    protected abstract void WriteBody();

    internal XmlEntryBase(XmlDocumentContext document, XmlNode parentNode, string name, string prefix, string namespaceUri,
        bool isStandalone) : base(document, parentNode, name, prefix, namespaceUri) {
        standalone = isStandalone;
        pending = false;
        entries = new Hashtable();
        Initialize();
    }

    protected internal XmlElement ResolveElement() {
        XmlElement element = null;
        if (standalone)
            element = GetOwnElement();
        else
            element = GetBodyElement();

        if (element == null)
            throw new Exception(ResourceStrings.GetString(-1997754039));
        return element;
    }

    protected override void SaveElement() {
        // entries is null only before this constructor's body has run, so a save reached that
        // early writes nothing.
        if (entries != null) {
            GetContext().RegisterNamespace(GetElementName(), GetAttributeValue());
            // A non-standalone node runs the base save before the envelope is appended to its own
            // element.
            if (!standalone)
                base.SaveElement();
            AppendMetadataAttribute();
            WriteBody();
            written = true;
        }
    }

    protected override XmlElement GetElementNode() {
        XmlElement element = null;
        if (!standalone)
            element = base.GetElementNode();
        else
            element = GetBodyElement();

        if (element == null)
            throw new Exception(ResourceStrings.GetString(-1997754039));
        return element;
    }

    protected override bool IsPending() {
        var self = this;
        var value = self.pending;
        return value;
    }

    protected override bool HasBeenWritten() {
        var result = false;
        // Reports true only when this node's save has run and the base check also reports written.
        if (written)
            result = base.HasBeenWritten();
        return result;
    }

    protected XmlEntry CreateEntry(string name) {
        if (name == null)
            throw new Exception(ResourceStrings.GetString(-1997754039));
        return CreateEntry(name, ResolveElement());
    }

    protected XmlEntry GetEntry(string name) {
        XmlEntry entry = null;
        if (name == null)
            throw new Exception(ResourceStrings.GetString(-1997754039));

        // A stored object that is not an XmlEntry gives null here and is replaced by a new entry
        // under the same name.
        var cached = entries[name] as XmlEntry;

        if (cached == null) {
            entry = CreateEntry(name);
            entries[name] = entry;
        } else { entry = cached; }

        return entry;
    }

    protected XmlEntry CreateEntry(string name, XmlNode node) {
        if (name == null)
            throw new Exception(ResourceStrings.GetString(-1997754039));
        if (node == null)
            throw new Exception(ResourceStrings.GetString(-1997754039));
        return new XmlEntry(GetContext(), node, GetElementName(), name, GetAttributeValue());
    }

    protected XmlEntry GetEntry(string name, XmlNode node) {
        XmlEntry entry = null;
        if (name == null)
            throw new Exception(ResourceStrings.GetString(-1997754039));
        if (node == null)
            throw new Exception(ResourceStrings.GetString(-1997754039));

        var cached = entries[name] as XmlEntry;

        if (cached == null) {
            entry = CreateEntry(name, node);
            entries[name] = entry;
        } else { entry = cached; }

        return entry;
    }

    protected XmlBlockEntry CreateEntry(string name, BlockDirection direction) {
        if (name == null)
            throw new Exception(ResourceStrings.GetString(-1997788093));
        // The default (first) BlockDirection value is refused, so a direction must be given
        // explicitly.
        if (direction == default(BlockDirection))
            throw new Exception(ResourceStrings.GetString(-1997788128));

        return new XmlBlockEntry(GetContext(), ResolveElement(), GetElementName(), name, GetAttributeValue(), direction);
    }

    protected XmlBlockEntry GetEntry(string name, BlockDirection direction) {
        XmlBlockEntry entry = null;
        if (name == null)
            throw new Exception(ResourceStrings.GetString(-1997754039));

        // A cached block entry is returned even when a different direction is asked for; the first
        // direction stored for a name wins.
        var cached = entries[name] as XmlBlockEntry;

        if (cached == null) {
            entry = CreateEntry(name, direction);
            entries[name] = entry;
        } else { entry = cached; }

        return entry;
    }

    protected void AppendMetadataAttribute() {
        XmlElement envelope = null;
        var container = GetContainerNode();
        // Each call appends another envelope element, so repeated saves add repeated envelopes.
        var created = GetContext().CreateElement(
            ResourceStrings.GetString(-1997778192),
            ResourceStrings.GetString(-1997776990),
            ResourceStrings.GetString(-1997778237)
        );
        envelope = created;
        container.AppendChild(envelope);
        var attribute = GetContext().CreateAttribute(
            ResourceStrings.GetString(-1997788555) + GetElementName(), GetAttributeValue());
        envelope.Attributes.Append(attribute);
    }

    private XmlElement GetBodyElement() {
        // Yields null when nothing matches or the match is not an element; both callers turn that
        // null into an exception.
        var body = GetContainerNode().
            SelectSingleNode(ResourceStrings.GetString(-1997787914), GetContext().GetNamespaceManager());
        return body as XmlElement;
    }

    private XmlNode GetContainerNode() {
        var self = this;
        if (self.standalone)
            return self.GetParentNode();
        return self.GetOwnElement();
    }
}
