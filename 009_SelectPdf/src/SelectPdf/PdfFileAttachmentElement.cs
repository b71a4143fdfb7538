/*
 * Adds a file, given by path or by stream, to a PDF document. It becomes either a clickable
 * attachment on a page or a document-level attachment with no visible area. The choice is made
 * when Render runs: an empty rectangle selects the document-level path and any other selects the
 * page annotation. On either path a file name is used before a stream. Only the page annotation is
 * tagged, since the document-level calls return nothing to tag.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Runtime.CompilerServices;

namespace SelectPdf;

public class PdfFileAttachmentElement : PdfPageElement
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private string fileName;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private string attachmentName;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private Stream stream;

    /// <summary>
    /// Starts empty, so the constructors without a rectangle select the document-level path.
    /// Passing RectangleF.Empty to the other constructors does the same.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private RectangleF linkRectangle = RectangleF.Empty;

    public PdfFileAttachmentElement(RectangleF linkRectangle, string fileName)
    {
        this.linkRectangle = linkRectangle;
        this.fileName = fileName;
    }

    public PdfFileAttachmentElement(RectangleF linkRectangle, Stream stream, string attachmentName)
    {
        this.linkRectangle = linkRectangle;
        this.stream = stream;
        this.attachmentName = attachmentName;
    }

    public PdfFileAttachmentElement(string fileName)
    {
        this.fileName = fileName;
    }

    public PdfFileAttachmentElement(Stream stream, string attachmentName)
    {
        this.stream = stream;
        this.attachmentName = attachmentName;
    }

    [SpecialName]
    internal override bool IsFlattened()
    {
        return true;
    }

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
        // For example, new PdfFileAttachmentElement(stream, "data.csv") leaves the rectangle empty
        // and comes here. A 100 by 20 rectangle goes to the else branch.
        if (!(linkRectangle != RectangleF.Empty))
        {
            try
            {
                if (fileName != null)
                {
                    pdfDocument.aubs.utn(fileName);
                }
                else if (stream != null)
                {
                    pdfDocument.aubs.ush(stream, attachmentName);
                }
                else
                {
                    // Reached only when the chosen source is null. Because it is inside the try,
                    // it is caught below and rewrapped in the outer message.
                    throw new PdfDocumentException(MessageCatalog.Decode(-75907524));
                }
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(string.Format(MessageCatalog.Decode(-75907149), ex.Message));
            }
        }
        else
        {
            FileAttachmentAnnotation annotation = null;
            try
            {
                if (fileName != null)
                {
                    annotation = pdfDocument.aubs.uso(pdfPage.NativePage, linkRectangle, fileName);
                }
                else if (stream != null)
                {
                    annotation = pdfDocument.aubs.ush(pdfPage.NativePage, linkRectangle, stream, attachmentName);
                }
                else
                {
                    throw new PdfDocumentException(MessageCatalog.Decode(-75907524));
                }
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(string.Format(MessageCatalog.Decode(-75907079), ex.Message));
            }
            if (pdfDocument.Tagged && annotation != null)
            {
                string tagValue = (TagType.HasValue ? PdfAlignmentConverter.ToTagName(TagType.Value) : MessageCatalog.Decode(-75573006));
                // Alternate text falls back from AlternateText to the attachment name and then to
                // a catalog default. The file-name constructors leave attachmentName null, so they
                // get the default.
                string alt = ((!string.IsNullOrEmpty(AlternateText)) ? AlternateText : ((!string.IsNullOrEmpty(attachmentName)) ? attachmentName : MessageCatalog.Decode(-75907159)));
                pdfDocument.aubs.ush(pdfPage.NativePage, annotation, tagValue, alt);
            }
        }
        // On the document-level path the result still carries the empty rectangle.
        return new PdfRenderingResult(pdfPage.PageIndex, linkRectangle);
    }
}
