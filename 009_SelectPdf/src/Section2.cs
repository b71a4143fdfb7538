/*
 * Models one node of a sorted name tree that is written as a dictionary. A leaf keeps a flat names
 * array that alternates a name with its wrapped value, and an inner node keeps kids that wrap
 * child Section2 nodes. GetFirstName and GetLastName read the own names of the root or a leaf
 * but follow the first or last kid down in any other node. WriteTo calls UpdateEntries first, so
 * the stored entries always match the arrays at the moment of writing.
 */
using System;

internal sealed partial class Section2 : NamedObjectTable
{
    [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
    private bool isRoot;
    [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
    private PdfArray kids;
    [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
    private PdfArray names;
    [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
    private PdfObject parent;

    public Section2(PdfObject parent)
        : this()
    {
        this.parent = parent;
    }

    public bool IsRoot()
    {
        return isRoot;
    }

    public void SetRoot(bool value)
    {
        if (this.isRoot != value)
        {
            this.isRoot = value;
        }
    }

    public PdfArray GetKids()
    {
        if ((kids == null))
        {
            kids = new PdfArray();
        }
        return kids;
    }

    public PdfArray GetNames()
    {
        if ((names == null))
        {
            names = new PdfArray();
        }
        return names;
    }

    public TextString GetFirstName()
    {
        return GetLimit(true);
    }

    public TextString GetLastName()
    {
        return GetLimit(false);
    }

    /// <summary>
    /// Wraps the child in a WrappedSource before appending; a null child throws.
    /// </summary>
    public void AddKid(PdfObject kid)
    {
        if (kid == null)
        {
            throw new System.Exception(StringResolver.Decode(-75901179));
        }
        WrappedSource wrapped = new WrappedSource(kid);
        this.GetKids().AddItem(wrapped);
    }

    /// <summary>
    /// Appends the name and then the wrapped value, so names sit at even indices and values at odd
    /// ones. There is no sorting and no duplicate check here.
    /// </summary>
    public void AddName(TextString name, PdfObject value)
    {
        if (name == null)
        {
            throw new System.Exception(StringResolver.Decode(-75901179));
        }
        if (value == null)
        {
            throw new System.Exception(StringResolver.Decode(-75901179));
        }
        this.GetNames().AddItem(name);
        WrappedSource wrapped = new WrappedSource(value);
        this.GetNames().AddItem(wrapped);
    }

    public void AddName(string name, PdfObject value)
    {
        if (name == null)
        {
            throw new System.Exception(StringResolver.Decode(-75901179));
        }
        if (value == null)
        {
            throw new System.Exception(StringResolver.Decode(-75901179));
        }
        TextString text = new TextString(name);
        this.AddName(text, value);
    }

    /// <summary>
    /// Scans only the even indices, comparing with TextString.Compare; a null name or a names array
    /// not yet created gives false.
    /// </summary>
    public bool ContainsName(string name)
    {
        if (name == null || names == null)
        {
            return false;
        }
        TextString wanted = new TextString(name);
        for (int index = 0; index < names.Count; index += 2)
        {
            TextString candidate = names[index] as TextString;
            if ((candidate == null || TextString.Compare(candidate, wanted) != 0))
            {
                continue;
            }
            return true;
        }
        return false;
    }

    public void InsertName(string name, PdfObject value)
    {
        if (name == null)
        {
            throw new System.Exception(StringResolver.Decode(-75901179));
        }
        if (value == null)
        {
            throw new System.Exception(StringResolver.Decode(-75901179));
        }
        TextString text = new TextString(name);
        // A node with kids gets a plain append. Otherwise the name goes before the first existing
        // name that compares greater, or at the end.
        if (kids != null)
        {
            this.AddName(text, value);
        }
        else
        {
            int insertAt = GetNames().Count;
            for (int index = 0; index < this.GetNames().Count; index += 2)
            {
                TextString existing = this.GetNames()[index] as TextString;
                if (existing != null && TextString.Compare(existing, text) > 0)
                {
                    insertAt = index;
                    break;
                }
            }
            // The value is inserted before the name at the same index, so the name ends up in
            // front of it. For [a, va, c, vc], inserting b gives insertAt 2, then [a, va, vb, c,
            // vc], then [a, va, b, vb, c, vc].
            GetNames().InsertItem(insertAt, new WrappedSource(value));
            GetNames().InsertItem(insertAt, text);
        }
    }

    public override void WriteTo(CompressingWriter writer)
    {
        if (writer == null)
        {
            throw new System.Exception(StringResolver.Decode(-75901133));
        }
        // Refreshes the dictionary entries before the base class writes them.
        this.UpdateEntries();
        base.WriteTo(writer);
    }

    private TextString GetLimit(bool first)
    {
        TextString limit = null;
        // The root or a leaf needs at least one name-value pair; the last name sits at Count - 2
        // because the final slot holds a value.
        if (this.IsRoot() || kids == null)
        {
            if (names != null && names.Count > 1)
            {
                if (first)
                {
                    limit = names[0] as TextString;
                }
                else
                {
                    int index = names.Count - 2;
                    limit = names[index] as TextString;
                }
            }
        }
        else
        {
            Section2 section;
            // A non-root node with kids asks its first or last kid recursively, so a non-root
            // node with an empty kids array returns null.
            if (kids != null && kids.Count > 0)
            {
                WrappedSource kid;
                if (first)
                {
                    kid = kids[0] as WrappedSource;
                }
                else
                {
                    kid = kids[kids.Count - 1] as WrappedSource;
                }
                section = kid.Inner() as Section2;
                if (section != null)
                {
                    limit = section.GetLimit(first);
                }
            }
        }
        return limit;
    }

    private void UpdateEntries()
    {
        // A node with kids writes its kids array; otherwise it writes its names array, creating it
        // if needed.
        if (this.kids != null)
        {
            this.SetNamed(StringResolver.Decode(-75619268), this.kids);
        }
        else
        {
            this.SetNamed(StringResolver.Decode(-75576731), this.GetNames());
        }
        if (this.IsRoot())
            return;
        // The limits entry holds the first and last names in that order.
        PdfArray limits = new PdfArray();
        limits.AddItem(this.GetFirstName());
        limits.AddItem(this.GetLastName());
        this.SetNamed(StringResolver.Decode(-75564119), limits);
    }
}
