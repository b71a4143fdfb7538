/// <summary>
/// XmlNodeBase2 ties itself to the builder's root description element and writes one qualified
/// element under it. That element is tagged with an attribute named by NodeName and valued by
/// NodeValue, both supplied by subclasses. Child property nodes are built against GetElement with
/// the same name/value pair, and the Get methods cache them by property name in one Hashtable
/// shared by every node kind. CreateElement looks for an existing element with the same prefix,
/// local name and tag value, returning null when none matches. ResolveNode goes around the cache
/// and builds a fresh kind-based node with an empty name.
/// </summary>
internal abstract class XmlNodeBase2 : XmlNodeBinding
{
    #region Fields (2) 

    /// <summary>
    /// Builder given at construction; every element and attribute this node makes comes from it,
    /// and the NodeName/NodeValue pair is reported back to it.
    /// </summary>
    private PdfAXmpBuilder context;
    /// <summary>
    /// Maps a property name to the node built for it; one table serves plain, typed, list and
    /// kind-based nodes, so asking for a name through a different getter makes the `as` cast yield
    /// null and the new node overwrites the old entry.
    /// </summary>
    private System.Collections.Hashtable nodeCache;
    #endregion Fields 

    #region Constructors (1) 

    protected internal XmlNodeBase2 (PdfAXmpBuilder a)
        : base (a.GetRootDescriptionElement (), StringResolver.Decode (-75567277), StringResolver.Decode (-75567255), StringResolver.Decode (-75567233))
    {
        if (a == null)
        {
            throw new System.Exception (StringResolver.Decode (-75901179));
        }

        context = a;
        nodeCache = new System.Collections.Hashtable ();
        // Called only after context and nodeCache are assigned, so anything it reaches through
        // Context or the Get methods finds both ready.
        Emit ();
    }

    #endregion Constructors 

    #region Methods (15) 

    // Public Methods (1) 

    public abstract NodeDefinition GetDefinition ();

    // Protected Methods (2) 

    protected abstract string NodeName ();

    protected abstract string NodeValue ();

    // Protected Internal Methods (1) 

    protected internal PdfAXmpBuilder Context ()
    {
        return context;
    }

    // Protected Methods (10) 

    protected override void Write ()
    {
        System.Xml.XmlElement xmlel = Context ().CreateQualifiedElement (GetPrefix (), GetLocalName (), GetNamespaceUri ());
        
        GetNode ().AppendChild (xmlel);
        
        // The first attribute carries an empty value; the second, added next, carries the
        // NodeName/NodeValue tag that CreateElement later matches on.
        System.Xml.XmlAttribute xmla = Context ().CreateQualifiedAttribute (GetPrefix (), StringResolver.Decode (-75567315), GetNamespaceUri (), string.Empty);
        xmlel.Attributes.Append (xmla);
        
        System.Xml.XmlAttribute xmlb = Context ().CreateAttribute3 ((StringResolver.Decode (-75942133) + NodeName ()), NodeValue ());
        xmlel.Attributes.Append (xmlb);
        
        // Runs after both attributes are on the element and passes the builder the same name/value
        // pair used for the tag.
        Context ().ResolvePrefix (NodeName (), NodeValue ());
    }

    protected override System.Xml.XmlElement CreateElement ()
    {
        string swz = StringResolver.Decode (-75942140) + GetPrefix () + StringResolver.Decode (-75686886) + GetLocalName ();
        // The query joins fixed StringResolver text with the prefix and local name, and is
        // evaluated with the builder's namespace manager so the prefix resolves.
        System.Xml.XmlNodeList xmln = GetNode ().SelectNodes (swz, Context ().GetNamespaceManager ());
        System.Xml.XmlNode node = null;

        // Takes the first candidate whose NodeName attribute in a fixed namespace equals NodeValue
        // exactly (ordinal, case-sensitive); with no match node stays null, and a non-element
        // match also becomes null through the `as` cast.
        for (int i = 0; i < xmln.Count; i++)
        {
            System.Xml.XmlNode n = xmln[i];
            
            System.Xml.XmlAttribute attrib = n.Attributes[NodeName (), StringResolver.Decode (-75942115)];
            
            if ((attrib != null) && (attrib.Value.Equals (NodeValue ())))
            {
                node = n;
                break;
            }
        }

        return node as System.Xml.XmlElement;
    }

    protected XmlElementValue BuildPlainNode (string a)
    {
        if (a == null)
        {
            throw new System.Exception (StringResolver.Decode (-75901179));
        }
        
        // Built on GetElement, so the child sits under this node's element and carries the same
        // name/value tag.
        return new XmlElementValue (Context (), GetElement (), NodeName (), a, NodeValue ());
    }

    protected XmlElementValue GetPlainNode (string a)
    {
        if (a == null)
        {
            throw new System.Exception (StringResolver.Decode (-75901179));
        }
        
        // A cache hit returns the same instance on every later call for that name.
        XmlElementValue rval = nodeCache[a] as XmlElementValue;
        
        if (rval == null)
        {
            rval = BuildPlainNode (a);
            nodeCache[a] = rval;
        }
        
        return rval;
    }

    protected XmlValueElement BuildTypedNode (string a, CharacterSet c)
    {
        if (a == null)
        {
            throw new System.Exception (StringResolver.Decode (-75917953));
        }

        // NoValue is refused, so every typed node carries a real character set.
        if (c == CharacterSet.NoValue)
        {
            throw new System.Exception (StringResolver.Decode (-75942675));
        }
        
        return new XmlValueElement (Context (), GetElement (), NodeName (), a, NodeValue (), c);
    }

    protected XmlValueElement GetTypedNode (string a, CharacterSet c)
    {
        if (a == null)
        {
            throw new System.Exception (StringResolver.Decode (-75901179));
        }
        
        // Only the first call for a name passes c on; later calls with a different c still get the
        // node built with the first one.
        XmlValueElement rval = nodeCache[a] as XmlValueElement;
        
        if (rval == null)
        {
            rval = BuildTypedNode (a, c);
            nodeCache[a] = rval;
        }
        
        return rval;
    }

    protected XmlPropertyBag BuildListNode (string a)
    {
        if (a == null)
        {
            throw new System.Exception (StringResolver.Decode (-75901179));
        }
        
        return new XmlPropertyBag (Context (), GetElement (), NodeName (), a, NodeValue ());
    }

    protected XmlPropertyBag GetListNode (string a)
    {
        if (a == null)
        {
            throw new System.Exception (StringResolver.Decode (-75901179));
        }
        
        XmlPropertyBag rval = nodeCache[a] as XmlPropertyBag;
        
        if (rval == null)
        {
            rval = BuildListNode (a);
            nodeCache[a] = rval;
        }
        
        return rval;
    }

    protected CachedXmlPart GetCachedNode (string a, NodeKind c)
    {
        if (a == null)
        {
            throw new System.Exception (StringResolver.Decode (-75901179));
        }
        
        // If CreateNode returns null for an unlisted kind, null is stored and the next call tries
        // to build again.
        CachedXmlPart rval = (nodeCache[a]) as CachedXmlPart;
        
        if (rval == null)
        {
            rval = CreateNode (a, c);
            nodeCache[a] = rval;
        }
        
        return rval;
    }

    protected CachedXmlPart CreateNode (string a, NodeKind c)
    {
        if (a == null)
        {
            throw new System.Exception (StringResolver.Decode (-75901179));
        }
        
        CachedXmlPart rval = null;
        // requiredvalue is true only for an empty name, which is what ResolveNode passes.
        bool requiredvalue = (a.Length == 0);
        
        // Each listed NodeKind maps to one part class; any other kind leaves rval null.
        switch (c)
        {
            case NodeKind.Dimensions:
                rval = new TextField3 (Context (), GetElement (), NodeName (), a, NodeValue (), requiredvalue);
                break;
            case NodeKind.Font:
                rval = new FontSetting (Context (), GetElement (), NodeName (), a, NodeValue (), requiredvalue);
                break;
            case NodeKind.Colorant:
                rval = new LayoutSettings (Context (), GetElement (), NodeName (), a, NodeValue (), requiredvalue);
                break;
            case NodeKind.Thumbnail:
                rval = new ValueFieldModel (Context (), GetElement (), NodeName (), a, NodeValue (), requiredvalue);
                break;
            case NodeKind.Job:
                rval = new NamedItem4 (Context (), GetElement (), NodeName (), a, NodeValue (), requiredvalue);
                break;
        }
        
        return rval;
    }

    // Public Methods (1) 

    public CachedXmlPart ResolveNode (NodeKind a)
    {
        // Skips the cache, so each call returns a new part built with an empty name and
        // requiredvalue set to true.
        return CreateNode (string.Empty, a);
    }
    #endregion Methods 
}
