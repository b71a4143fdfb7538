/*
 * Exposes three text sections of a PDF-schema XML resource, title, author and subject, through the
 * Family, Style and Script accessors. The resource identifies itself by a fixed id and a versioned
 * name string. Setters reject null with an ArgumentNullException naming the section and leave the
 * section unchanged, while getters return the section's current value.
 */
using System;

public sealed class FontMetadataProvider : XmlResourceBase
{
    [System.Runtime.CompilerServices.SpecialName]
    public override SchemaKind CreateRoot()
    {
        return SchemaKind.PDFSchema;
    }

    [System.Runtime.CompilerServices.SpecialName]
    protected override string GetResourceId()
    {
        return "Select.Pdf.Page";
    }

    [System.Runtime.CompilerServices.SpecialName]
    protected override string GetResourceName()
    {
        return "Select.Pdf.Page.0.2";
    }

    public string Family()
    {
        return GetSection("title").Value();
    }

    public void Family(string name)
    {
        if (name == null)
            throw new ArgumentNullException("title");

        GetSection("title").SetValue(name);
    }

    public string Style()
    {
        return GetSection("author").Value();
    }

    public void Style(string name)
    {
        if (name == null)
            throw new ArgumentNullException("author");

        GetSection("author").SetValue(name);
    }

    public string Script()
    {
        return GetSection("subject").Value();
    }

    public void Script(string name)
    {
        if (name == null)
            throw new ArgumentNullException("subject");

        GetSection("subject").SetValue(name);
    }
}
