/*
 * Places a clickable rectangle on a page that leads to a PdfDestination in the same document, and
 * creates it through the document's native layer at render time. When the document is tagged, the
 * new link is tagged too, with defaults for the tag name and the alternate text when none are set.
 */
namespace SelectPdf
{
    using System;
    using System.Drawing;
    using System.Diagnostics;
    using System.Runtime.CompilerServices;

    public class PdfInternalLinkElement : PdfPageElement
    {
        #region Fields

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        RectangleF linkRectangle;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        PdfDestination linkDestination;

        #endregion


        #region Constructors

        public PdfInternalLinkElement(RectangleF linkRectangle,
            PdfDestination linkDestination)
        {
            this.linkRectangle = linkRectangle;
            this.linkDestination = linkDestination;
        }

        #endregion


        #region Properties

        public RectangleF LinkRectangle
        {
            get { return linkRectangle; }
            set { linkRectangle = value; }
        }

        public PdfDestination LinkDestination
        {
            get { return linkDestination; }
            set { linkDestination = value; }
        }

        #endregion


        #region Protected Methods

        [SpecialName]
        internal override bool IsFlattened()
        {
            return true;
        }

        /// <summary>
        /// The canvas must be a PdfPage because the link is attached to its native page; a null or
        /// other canvas throws, and a null destination fails inside the try and is wrapped as
        /// PdfDocumentException.
        /// </summary>
        internal override PdfRenderingResult Render(PdfCanvas canvas)
        {
            PdfPage page = null;

            if (canvas == null)
                throw new PdfDocumentException(MessageCatalog.Decode(-75918337));

            if (!(canvas is PdfPage))
                throw new PdfDocumentException(MessageCatalog.Decode(-75918435));

            page = canvas as PdfPage;

            PdfDocument document = page.Document;

            StructureElement l = null;

            try
            {
                l = document.NativeDocument.CreateInternalLink(page.NativePage, linkDestination.NativeDestination, linkRectangle);
            }
            catch (System.Exception e)
            {
                throw new PdfDocumentException(String.Format(MessageCatalog.Decode(-75910426),
                    e.Message));
            }

            if (document.Tagged)
            {
                // A TagType set on the element replaces the default tag name, and a null or empty
                // AlternateText gets a default text.
                string tagType = MessageCatalog.Decode(-75759535);
                if (TagType.HasValue)
                {
                    tagType = PdfAlignmentConverter.ToTagName(TagType.Value);
                }

                string alternateText = String.IsNullOrEmpty(AlternateText) ? MessageCatalog.Decode(-75910512) : AlternateText;

                document.NativeDocument.TagElement(page.NativePage, l, tagType, alternateText);
            }

            // Reports the page and the rectangle exactly as given, not read back from any drawing.
            return new PdfRenderingResult(page.PageIndex, linkRectangle);
        }

        #endregion
    }
}
