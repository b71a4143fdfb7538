/*
 * Describes a rectangle on a page that plays a sound file when activated, and keeps the rectangle
 * and file name until Render is called. Render needs a PdfPage canvas and asks the native document
 * to add the sound link. For a tagged document it also records a structure tag and alternate text
 * for the new annotation. The result reports the page index together with the same rectangle.
 */
namespace SelectPdf
{
    using System.Drawing;
    using System.Runtime.CompilerServices;
    using System;

    /// <summary>
    /// A class that describes a PDF link that causes a media clip to be played as a sound when it is activated
    /// </summary>
    public class PdfSoundLinkElement : PdfPageElement
    {
        // the rectangle of the link
        private RectangleF linkRectangle;
        // the sound file
        private string fileName;

        /// <summary>
        /// Constructs the sound link element
        /// </summary>
        /// <param name="linkRectangle">The rectangle of the link</param>
        /// <param name="fileName">The sound file name</param>
        public PdfSoundLinkElement(RectangleF linkRectangle, string fileName)
        {
            // Neither value is validated on construction; Render uses both only later.
            this.linkRectangle = linkRectangle;
            this.fileName = fileName;
        }

        /// <summary>
        /// Get or set the rectangle of the link
        /// </summary>
        public RectangleF LinkRectangle
        {
            get
            {
                return this.linkRectangle;
            }
            set
            {
                // Render reads the field each time it runs, so a change affects only later
                // renders.
                this.linkRectangle = value;
            }
        }

        /// <summary>
        /// Get or set the sound file
        /// </summary>
        public string FileName
        {
            get
            {
                return this.fileName;
            }
            set
            {
                this.fileName = value;
            }
        }

        internal override bool IsFlattened()
        {
            return true;
        }

        // render the page element in the PdfCanvas object (page, template or layout page)
        internal override PdfRenderingResult Render(PdfCanvas canvas)
        {
            // check the page
            if (canvas == null)
            {
                // A null canvas is rejected before the document is accessed.
                throw new PdfDocumentException(MessageCatalog.Decode(-75918337));
            }

            // make sure it is a page
            if (!(canvas is PdfPage))
            {
                // Any canvas that is not a PdfPage is refused, because the link needs the page's
                // native page and its page index.
                throw new PdfDocumentException(MessageCatalog.Decode(-75913576));
            }

            // get as page
            PdfPage pdfPage = canvas as PdfPage;

            // get the actual document
            PdfDocument internalDoc = pdfPage.Document;

            SoundAnnotation soundAnnotation = null;
            try
            {
                // create the link annot
                soundAnnotation = internalDoc.NativeDocument.AddSoundLink(pdfPage.NativePage, this.linkRectangle, this.fileName);
            }
            catch (Exception ex)
            {
                // Any failure from AddSoundLink becomes a PdfDocumentException whose formatted
                // message includes the original exception's message.
                throw new PdfDocumentException(string.Format(MessageCatalog.Decode(-75913548), ex.Message));
            }

            // update tagged structure table
            if (internalDoc.Tagged)
            {
                // tags
                string structTag = TagType.HasValue ? PdfAlignmentConverter.ToTagName(TagType.Value) : MessageCatalog.Decode(-75573006);
                // When TagType is unset, or AlternateText is null or empty, fixed decoded defaults
                // are used instead, so a tagged document always receives both a tag name and
                // alternate text.
                string structAlt = string.IsNullOrEmpty(AlternateText) ? MessageCatalog.Decode(-75913629) : AlternateText;

                // set in the tag
                internalDoc.NativeDocument.SetStructureTag(pdfPage.NativePage, soundAnnotation, structTag, structAlt);
            }

            // return rendering info
            return new PdfRenderingResult(pdfPage.PageIndex, this.linkRectangle);
        }
    }
}
