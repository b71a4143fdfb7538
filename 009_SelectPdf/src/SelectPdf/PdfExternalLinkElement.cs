/*
 * Puts a clickable area on a PDF page that opens a web address and, in a tagged document, tags it
 * for accessibility. Nothing is checked when the rectangle or URL is set. Both are read only when
 * Render receives a page, where the document's aubs object builds the link annotation and then
 * adds the tag to it.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.Runtime.CompilerServices;

namespace SelectPdf;

public class PdfExternalLinkElement : PdfPageElement
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private RectangleF linkRectangle;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private string linkUrl;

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

    public string LinkURL
    {
        get
        {
            return linkUrl;
        }
        set
        {
            linkUrl = value;
        }
    }

    public PdfExternalLinkElement(RectangleF linkRectangle, string linkURL)
    {
        this.linkRectangle = linkRectangle;
        linkUrl = linkURL;
    }

    /// <summary>
    /// Always reports true, the same as the external file element.
    /// </summary>
    [SpecialName]
    internal override bool IsFlattened()
    {
        return true;
    }

    /// <summary>
    /// Only a PdfPage canvas is accepted; a null or any other canvas throws before an annotation is
    /// built. The returned result carries the page index and the rectangle unchanged.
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
        ExternalLinkAnnotation annotation = null;
        try
        {
            annotation = pdfDocument.aubs.usm(pdfPage.NativePage, linkRectangle, linkUrl);
        }
        catch (Exception ex)
        {
            throw new PdfDocumentException(string.Format(MessageCatalog.Decode(-75907582), ex.Message));
        }
        if (pdfDocument.Tagged)
        {
            string tagValue = (TagType.HasValue ? PdfAlignmentConverter.ToTagName(TagType.Value) : MessageCatalog.Decode(-75759535));
            // An empty or null AlternateText makes the URL itself the alternate text read by
            // assistive tools.
            string text = (string.IsNullOrEmpty(AlternateText) ? linkUrl : AlternateText);
            pdfDocument.aubs.ush(pdfPage.NativePage, annotation, tagValue, text);
        }
        return new PdfRenderingResult(pdfPage.PageIndex, linkRectangle);
    }
}
