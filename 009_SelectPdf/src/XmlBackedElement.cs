/*
 * Holds an XMP metadata stream as an XML document wrapped in PdfAXmpBuilder. One constructor
 * creates fresh metadata for a catalog, registers a reference to this stream in the catalog and
 * sets its type entries. The other parses the bytes of an existing stream. WriteTo turns the
 * current XML back into the stream's bytes every time the stream is written.
 */
using System;
using System.IO;
using System.Xml;

internal sealed class XmlBackedElement : BufferedPayload {
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private PdfAXmpBuilder metadata;

    public XmlBackedElement(CatalogBuilder catalog) {
        if (catalog == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        metadata = new PdfAXmpBuilder(catalog.Document());
        RegisterWith(catalog);
        SetTypeEntries();
    }

    /// <summary>
    /// Any parse failure is swallowed and replaced by an empty builder, so a damaged stream yields
    /// blank metadata rather than an error. With XmlResolver set to null, external resources
    /// referenced by the XML are not fetched.
    /// </summary>
    internal XmlBackedElement(BufferedPayload source) : base(source, source.ToBytes()) {
        WriteValues();
        XmlDocument doc = new XmlDocument();
        doc.XmlResolver = null;
        MemoryStream stream = new MemoryStream(ToBytes());
        try {
            doc.Load(stream);
            metadata = new PdfAXmpBuilder(doc);
        } catch {
            metadata = new PdfAXmpBuilder();
        }
    }

    public PdfAXmpBuilder GetXmlDocument() {
        return metadata;
    }

    /// <summary>
    /// Rebuilds the type entries and bytes on every write, so edits made through GetXmlDocument are
    /// included. SetTransformed(false) is applied before the base class writes.
    /// </summary>
    public override void WriteTo(CompressingWriter writer) {
        if (writer == null) {
            throw new Exception(StringResolver.Decode(-75901133));
        }
        SetTypeEntries();
        SerializeMetadata();
        SetTransformed(false);
        base.WriteTo(writer);
    }

    private void RegisterWith(CatalogBuilder catalog) {
        if (catalog != null) {
            WrappedSource reference = new WrappedSource(this);
            catalog.SetNamed(StringResolver.Decode(-75624401), reference);
        }
    }

    private void SerializeMetadata() {
        XmlDocument doc = GetXmlDocument().GetXmlDocument();
        using (MemoryStream stream = new MemoryStream()) {
            doc.Save(stream);
            stream.Position = 0L;
            byte[] buffer = new byte[stream.Length];
            stream.Read(buffer, 0, buffer.Length);
            LoadBytes(buffer);
        }
    }

    private void SetTypeEntries() {
        ObjectUri key = ToKey(StringResolver.Decode(-75527449));
        ObjectUri value = ToKey(StringResolver.Decode(-75624401));
        SetKeyed(key, value);
        key = ToKey(StringResolver.Decode(-75527467));
        value = ToKey(StringResolver.Decode(-75624386));
        SetKeyed(key, value);
    }
}
