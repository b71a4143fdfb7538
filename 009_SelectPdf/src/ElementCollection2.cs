/*
 * Collects encodable elements in a fixed order and writes them as one tagged sequence. The
 * constructors add items in the order given, and Create returns one shared Empty instance when the
 * list has no items. WriteTo encodes every child into a private memory buffer first, so the full
 * body exists before the outer tag and body are written.
 */
using System.Diagnostics;
using System.IO;

// collection of encodable elements written as a sequence
internal class ElementCollection2 : EncodableSequence
{
    // single element constructor
    internal ElementCollection2(DerEncodableBase obj)
        : base(1)
    {
        this.AddItem(obj);
    }

    // array constructor
    internal ElementCollection2(params DerEncodableBase[] objects)
        : base(objects.Length)
    {
        foreach (DerEncodableBase obj in objects)
        {
            this.AddItem(obj);
        }
    }

    // collection constructor
    internal ElementCollection2(ElementList4 objects)
        : base(objects.GetCount())
    {
        foreach (DerEncodableBase obj in objects)
        {
            this.AddItem(obj);
        }
    }

    #region Static construction

    /// <summary>
    /// Built with no arguments, which binds to the params constructor with zero objects. Create
    /// returns this same instance for every empty list, so all such callers share it.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal static readonly ElementCollection2 Empty = new ElementCollection2();

    internal static ElementCollection2 Create(ElementList4 pdfObjects)
    {
        if (pdfObjects.GetCount() < 1)
        {
            return ElementCollection2.Empty;
        }
        else
        {
            return new ElementCollection2(pdfObjects);
        }
    }

    #endregion

    #region Methods

    // writes the elements as a sequence
    internal override void WriteTo(TlvWriter elemWriter)
    {
        MemoryStream contentStream = new MemoryStream();

        TlvWriter contentWriter = new TlvWriter(contentStream);

        foreach (DerEncodableBase pdfObj in this)
        {
            contentWriter.WriteValue(pdfObj);
        }

        // ToArray still returns the written bytes after a MemoryStream has been closed.
        contentWriter.BaseStream.Close();

        byte[] content = contentStream.ToArray();

        // 48 is the DER tag for a constructed SEQUENCE, and the child encodings gathered above
        // become its body.
        elemWriter.WriteBytes(48, content);
    }

    #endregion
}
