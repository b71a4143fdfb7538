/*
 * Places a digital signature on a page when the element is rendered. The constructor and setters
 * only store the certificate, bounds, reason, location, contact details and date; nothing reaches
 * the document until Render runs. Render checks the canvas and the document's conformance. It then
 * asks the document's object model to create a signature on the page's native page using the
 * certificate's DocumentModel, and copies the stored values onto it. For PDF/A-1b and PDF/A-2b
 * documents it also adds a destination. Values changed after rendering do not reach a signature
 * that has already been created.
 */
namespace SelectPdf
{
    using System;
    using System.Diagnostics;
    using System.Drawing;

    /// <summary>
    /// Represents a digital signature element in a PDF document. It is used to
    /// digital sign a PDF document so you can be sure of the identity of its author.
    /// </summary>
    public class PdfDigitalSignatureElement : PdfPageElement
    {
        /// <summary>
        /// Creates a new instance if the PdfDigitalSignatureElement class.
        /// </summary>
        /// <param name="bounds">The digital signature element bounds relative to the page the element will be rendered on</param>
        /// <param name="certificate">The certificate from the digital certificates store used to sign the PDF document</param>
        public PdfDigitalSignatureElement(RectangleF bounds, PdfDigitalCertificate certificate)
        {
            // Nothing is checked here. A null certificate fails only in Render, when its
            // m_csharpKit is read inside the try, and is then reported as PdfDocumentException.
            m_signCertificate = certificate;
            m_signBounds = bounds;
        }

        /// <summary>
        /// The certificate used to sign the PDF document.
        /// </summary>
        public PdfDigitalCertificate Certificate
        {
            get
            {
                return m_signCertificate;
            }
        }

        /// <summary>
        /// A string which indicates the reason why the signer has signed the PDF document.
        /// </summary>
        public string Reason
        {
            get
            {
                return m_signReason;
            }
            set
            {
                m_signReason = value;
            }
        }

        /// <summary>
        /// A string indicating the signer's location.
        /// </summary>
        public string Location
        {
            get
            {
                return m_signLocation;
            }
            set
            {
                m_signLocation = value;
            }
        }

        /// <summary>
        /// The contact information of the signer.
        /// </summary>
        public string ContactInfo
        {
            get
            {
                return m_signContactInfo;
            }
            set
            {
                m_signContactInfo = value;
            }
        }

        /// <summary>
        /// Sets the signature date. If not set, the current date is used.
        /// </summary>
        public void SetDate(DateTime signatureDate)
        {
            // The field starts at DateTime.MinValue, and Render passes it to SetCreated unchanged
            // whether or not this method was called.
            m_signingTime = signatureDate;
        }

        internal override PdfRenderingResult Render(PdfCanvas pdfCanvas)
        {
            if (pdfCanvas == null)
                throw new PdfDocumentException(StringResolver.Decode(-75918337));
            // Only a PdfPage can take a signature, because Render needs its Document, NativePage
            // and PageIndex; any other PdfCanvas is refused.
            if (!(pdfCanvas as PdfPage != null))
                throw new PdfDocumentException(StringResolver.Decode(-75920590));

            /// The canvas on which to draw
            PdfPage canvas = pdfCanvas as PdfPage;

            PdfDocument doc = canvas.Document;

            // PDF/X-1a documents are refused before any signature object is made. This check sits
            // outside the try, so its exception is not wrapped a second time.
            if (doc.m_pdfKit.GetCompatLevel() == PdfConformance2.Pdf_X_1a)
                throw new PdfDocumentException(StringResolver.Decode(-75921183));

            IMetadata as_object = null;
            try
            {
                as_object = doc.m_pdfKit.GetPdfObject().CreateSignature(canvas.NativePage, m_signBounds, m_signCertificate.m_csharpKit);
                // The reason goes to SetOwner and the contact info to SetComment, so changing
                // these calls changes which signature field carries which value.
                as_object.SetOwner(m_signReason);
                as_object.SetLocation(m_signLocation);
                as_object.SetComment(m_signContactInfo);

                /// Sign date
                as_object.SetCreated(m_signingTime);

                /// PDF/A support
                if (doc.m_pdfKit.GetCompatLevel() == PdfConformance2.Pdf_A_1b ||
                    doc.m_pdfKit.GetCompatLevel() == PdfConformance2.Pdf_A_2b)
                {
                    // For PDF/A-1b and PDF/A-2b only, the signature's owner also gets a
                    // destination built from the same bounds.
                    as_object.GetOwner().SetDestination(doc.m_pdfKit.CreateDestination(m_signBounds));
                }
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(String.Format(StringResolver.Decode(-75921236), ex.Message));

            }

            // The result reports the page index and the bounds exactly as given to the
            // constructor.
            return new PdfRenderingResult(canvas.PageIndex, m_signBounds);
        }

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private PdfDigitalCertificate m_signCertificate;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private RectangleF m_signBounds;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string m_signReason;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string m_signLocation;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string m_signContactInfo;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private DateTime m_signingTime = DateTime.MinValue;
    }
}
