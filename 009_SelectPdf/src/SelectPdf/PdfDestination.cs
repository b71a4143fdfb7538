/*
 * Wraps a native ActionTarget that says where a link or bookmark goes: a page, a point on it, a
 * zoom and a fit mode. Public constructors ask the owning document's m_pdfKit to create the
 * target. CreateFromNative instead wraps a target that already exists in the document. Location,
 * zoom and fit mode are never stored here. Each property reads or writes m_csharpKit directly, so
 * the native target always holds the current state. Only the page is also kept on the managed
 * side, so that Page can return the PdfPage wrapper.
 */
namespace SelectPdf
{
    using System;
    using System.Diagnostics;
    using System.Drawing;

    /// <summary>
    /// Defines the target of PDF bookmarks or links.
    /// </summary>
    public partial class PdfDestination
    {
        /// <summary>
        /// Initializes a new instance of the PdfDestination class.
        /// </summary>
        /// <param name="page">An existing page in the PDF document where you want to go
        /// </param>
        /// <exception cref="T:SelectPdf.PdfDocumentException">Thrown when some exception occurs 
        /// while creating a PDF document element.</exception>
        public PdfDestination(PdfPage page)
        {
            m_pdfPage = page;
            // A null page fails when page.Document is read inside the try, so it is reported as
            // PdfDocumentException like any native failure. Only ex.Message is kept, formatted
            // into the template; the original exception is not attached.
            try
            {
                m_csharpKit = page.Document.m_pdfKit.CreateDestination(page.NativePage);
            }
            catch(Exception ex)
            {
                throw new PdfDocumentException(String.Format(StringResolver.Decode(-75920285), ex.Message));
            }
        }

        /// <summary>
        /// Initializes a new instance of the PdfDestination class.
        /// </summary>
        /// <param name="page">An existing page in the PDF document where you want to go</param>
        /// <param name="location">The location on destination page</param>
        /// <exception cref="T:SelectPdf.PdfDocumentException">Thrown when some exception occurs 
        /// while creating a PDF document element.</exception>
        public PdfDestination(PdfPage page, PointF location)
        {
            m_pdfPage = page;
            try
            {
                m_csharpKit = page.Document.m_pdfKit.CreateDestination(page.NativePage, location);
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(String.Format(StringResolver.Decode(-75920285), ex.Message));
            }
        }

        /// <summary>
        /// Initializes a new instance of the PdfDestination class.
        /// </summary>
        /// <param name="page">An existing page in the PDF document where you want to go</param>
        /// <param name="location">The location on destination page</param>
        /// <param name="fitMode">The destination fit mode</param>
        /// <exception cref="T:SelectPdf.PdfDocumentException">Thrown when some exception occurs 
        /// while creating a PDF document element.</exception>
        public PdfDestination(PdfPage page, PointF location, PdfDestinationFitMode fitMode)
        {
            m_pdfPage = page;
            try
            {
                // This overload takes its arguments in a different order: the fit mode first,
                // converted from the public enum by PdfEnumConverter, then the location, then the
                // page.
                m_csharpKit = page.Document.m_pdfKit.CreateDestination(PdfEnumConverter.ToLocalDestinationFitMode(fitMode), location, page.NativePage);
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(String.Format(StringResolver.Decode(-75920285), ex.Message));
            }
        }

        /// <summary>
        /// The destination location.
        /// </summary>
        public PointF Location
        {
            get
            {
                // Read from m_csharpKit on every call, with no copy kept here, so changes made
                // through the native target show at once.
                return m_csharpKit.GetLocation();
            }
            set
            {
                m_csharpKit.SetLocation(value);
            }
        }

        /// <summary>
        /// The destination zoom factor.
        /// </summary>
        public int ZoomFactor
        {
            get
            {
                // Native zoom is a fraction and this property is a percentage, e.g. a stored 1.5
                // reads as 150. The int cast drops any fraction, so a stored 0.555 reads as 55.
                return (int)(m_csharpKit.GetZoom() * 100f);
            }
            set
            {
                // Converts back to a fraction, e.g. 75 is stored as 0.75 and 200 as 2.0.
                m_csharpKit.SetZoom((float)value / 100f);
            }
        }

        /// <summary>
        /// The destination page.
        /// </summary>
        public PdfPage Page
        {
            get
            {
                return this.m_pdfPage;
            }
            set
            {
                // Both the wrapper's page and the native target's page are updated, so Page and
                // the page m_csharpKit points at stay in step.
                this.m_pdfPage = value;
                this.m_csharpKit.SetPage(this.m_pdfPage.NativePage);
            }
        }

        /// <summary>
        /// Defines what elements of the PDF document destination page are displayed in the target window. 
        /// </summary>
        public PdfDestinationFitMode FitMode
        {
            get
            {
                // Fit mode exists only in m_csharpKit and is converted between the native value
                // and PdfDestinationFitMode on every read and write.
                return PdfEnumConverter.ToPdfDestinationFitMode(m_csharpKit.GetFitMode());
            }
            set
            {
                m_csharpKit.SetFitMode(PdfEnumConverter.ToLocalDestinationFitMode(value));
            }
        }

        /// <summary>
        /// Wraps an ActionTarget that already exists instead of creating one. The page wrapper is
        /// rebuilt from the target's own native page with PdfPage.Wrap, so Page matches what the
        /// target points at.
        /// </summary>
        internal static PdfDestination CreateFromNative(PdfDocument pdfDocument, ActionTarget csharpKit)
        {
            PdfDestination pdfDestination = new PdfDestination();
            pdfDestination.m_csharpKit = csharpKit;
            pdfDestination.m_pdfPage = PdfPage.Wrap(pdfDocument, csharpKit.GetPage());
            return pdfDestination;
        }

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private PdfPage m_pdfPage;
        /// <summary>
        /// Holds all location, zoom and fit state. It is internal so that other library classes can
        /// hand the native target on.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        internal ActionTarget m_csharpKit;
    }
}
