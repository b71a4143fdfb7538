/*
 * Puts a clickable area on a PDF page that points to an external file and, in a tagged document,
 * tags it for accessibility. The rectangle and file name are read only when Render receives a
 * page; the document's aubs object builds the annotation and then adds the tag to it.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.Runtime.CompilerServices;

namespace SelectPdf;

public class PdfExternalFileElement : PdfPageElement
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private RectangleF linkRectangle;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private string fileName;

    public RectangleF LinkRectangle
    {
        get
        {
            return linkRectangle;
        }
        set
        {
            linkRectangle = value;
        }
    }

    public string FileName
    {
        get
        {
            return fileName;
        }
        set
        {
            fileName = value;
        }
    }

    public PdfExternalFileElement(RectangleF linkRectangle, string fileName)
    {
        this.linkRectangle = linkRectangle;
        this.fileName = fileName;
    }

    [SpecialName]
    internal override bool IsFlattened()
    {
        return true;
    }

    /// <summary>
    /// The two canvas checks sit outside the try, so their exceptions surface unchanged. Failures
    /// while building the annotation are rewrapped as PdfDocumentException, keeping only their
    /// message.
    /// </summary>
    internal override PdfRenderingResult Render(PdfCanvas canvas)
    {
        if (canvas == null)
        {
            throw new PdfDocumentException(MessageCatalog.Decode(-75918337));
        }
        if (!(canvas is PdfPage))
        {
            throw new PdfDocumentException(MessageCatalog.Decode(-75918435));
        }
        PdfPage pdfPage = canvas as PdfPage;
        PdfDocument pdfDocument = pdfPage.Document;
        ExternalFileAnnotation annotation = null;
        try
        {
            annotation = pdfDocument.aubs.utl(pdfPage.NativePage, linkRectangle, fileName);
        }
        catch (Exception ex)
        {
            throw new PdfDocumentException(string.Format(MessageCatalog.Decode(-75907505), ex.Message));
        }
        if (pdfDocument.Tagged)
        {
            string tagValue = (TagType.HasValue ? PdfAlignmentConverter.ToTagName(TagType.Value) : MessageCatalog.Decode(-75759535));
            // With no AlternateText, the alternate text is a fixed catalog string, not the file
            // name. The tag name likewise falls back to a catalog default when TagType is unset.
            string text = (string.IsNullOrEmpty(AlternateText) ? MessageCatalog.Decode(-75907470) : AlternateText);
            pdfDocument.aubs.ush(pdfPage.NativePage, annotation, tagValue, text);
        }
        return new PdfRenderingResult(pdfPage.PageIndex, linkRectangle);
    }
}
