/*
 * Wraps an embedded file in an element whose name is the file's path. Initialize writes the fixed
 * type entry, and Draw writes a reference to the file into the dictionary each time. The three
 * constructors differ only in where the file content comes from. The child collections are created
 * lazily and then cached.
 */
using System;
using System.Drawing;
using System.IO;

internal sealed class TextElement : NamedElementBase
{
    private TextStyle style;
    private EmbeddedFile file;

    public TextElement(RectangleF r, string fileName)
        : base(r)
    {
        // Each constructor rejects null arguments before the embedded file is built, so file is
        // never null afterwards.
        if (fileName == null)
            throw new ArgumentNullException(StringResolver.Decode(-75576667));
        this.file = new EmbeddedFile(fileName);
    }

    public TextElement(RectangleF r, string fileName, byte[] fileContent)
        : base(r)
    {
        if (fileName == null)
            throw new ArgumentNullException(StringResolver.Decode(-75576656));
        if (fileContent == null)
            throw new ArgumentNullException(StringResolver.Decode(-75576753));
        this.file = new EmbeddedFile(fileName, fileContent);
    }

    public TextElement(RectangleF r, string fileName, Stream inputStream)
        : base(r)
    {
        if (fileName == null)
            throw new ArgumentNullException(StringResolver.Decode(-75576742));
        if (inputStream == null)
            throw new ArgumentNullException(StringResolver.Decode(-75576751));
        this.file = new EmbeddedFile(fileName, inputStream);
    }

    public TextStyle Style
    {
        get
        {
            return this.style;
        }
        set
        {
            this.style = value;
            // The dictionary entry is rewritten on every assignment using the style's string form.
            this.GetProperties().SetName(StringResolver.Decode(-75528125), this.style.ToString());
        }
    }

    public override string Name
    {
        get
        {
            return this.file.Path();
        }
        set
        {
            if (value == null)
                throw new ArgumentNullException(StringResolver.Decode(-75573786));
            // An empty name is rejected, and a name equal to the current path skips SetPath.
            if (value.Length == 0)
                throw new ArgumentException(StringResolver.Decode(-75573775));
            if (this.file.Path() != value)
            {
                this.file.SetPath(value);
            }
        }
    }

    public NodeCollection LeadingChildren
    {
        get
        {
            // Cached in the base handleA field; the true flag is what separates this collection
            // from TrailingChildren.
            if (this.handleA != null)
                return this.handleA;
            NodeCollection collection = new NodeCollection(this, true);
            this.handleA = collection;
            return collection;
        }
    }

    public NodeCollection TrailingChildren
    {
        get
        {
            if (this.handleB != null)
                return this.handleB;
            // Same lazy caching as LeadingChildren, using handleB and a false flag.
            NodeCollection collection = new NodeCollection(this, false);
            this.handleB = collection;
            return collection;
        }
    }

    protected override void Initialize()
    {
        base.Initialize();
        this.GetProperties().SetItem(StringResolver.Decode(-75527467), new PdfName(StringResolver.Decode(-75576303)));
    }

    protected override void Draw()
    {
        base.Draw();
        // Written after base.Draw, so the file reference is present after every draw.
        this.GetProperties().SetItem(StringResolver.Decode(-75576724), new ValueReference(this.file));
    }
}
