/*
 * Describes an in-document link target, a page plus an optional location, zoom and fit mode,
 * backed by an engine destination object. The public constructors ask the owning document's engine
 * to create that object from the page's native page object. FromNative instead wraps an object
 * that already exists and rebuilds the page wrapper from it. Properties read and write the native
 * object directly, so changes take effect on the engine side at once, and only construction
 * translates engine errors into PdfDocumentException.
 */
using System;
using System.Diagnostics;
using System.Drawing;

namespace SelectPdf
{
	/// <summary>
	/// The SelectPdf.PdfDestination class stores information about an internal link (to a page and/or an area of a PDF document).
	/// </summary>
	public partial class PdfDestination
	{
		#region Fields

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private PdfPage m_page;

        /// <summary>
        /// The engine destination that other wrappers hand on; the bookmarks collection passes it
        /// straight to the engine.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        internal IPointState nativeDestination;
        
		#endregion

		#region Constructors

		/// <summary>
		/// Initializes a new instance of the PdfDestination class.
		/// </summary>
		/// <param name="page">The PDFPage to link to.</param>
		public PdfDestination(PdfPage page)
		{
			m_page = page;            
            try
            {
                // The page and its document are dereferenced inside the try, so a null page or a
                // page whose Document is null is reported as PdfDocumentException with
                // InvalidPdfDestinationMessage.
                nativeDestination = page.Document.Engine.CreateDestination(page.pageObject);
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(string.Format(PdfDocumentException.PdfDestinationType.InvalidPdfDestinationMessage, ex.Message));
            }
		}

        /// <summary>
        /// Makes no engine call; the page wrapper comes from PdfPage.Wrap on the native
        /// destination's page object, and there is no try, so a null internalDestination throws
        /// NullReferenceException.
        /// </summary>
        internal static PdfDestination FromNative(PdfDocument doc, IPointState internalDestination)
        {
            PdfDestination destination = new PdfDestination();
            destination.nativeDestination = internalDestination;
            destination.m_page = PdfPage.Wrap(doc, internalDestination.GetPageObject());
            return destination;
        }
		/// <summary>
		/// Initializes a new instance of the PdfDestination class.
		/// </summary>
		/// <param name="page">The PDFPage to link to.</param>
		/// <param name="location">The location destination on the page.</param>
		public PdfDestination(PdfPage page, PointF location)
		{
			m_page = page;            
            try
            {
                nativeDestination = page.Document.Engine.CreateDestination(page.pageObject, location);
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(string.Format(PdfDocumentException.PdfDestinationType.InvalidPdfDestinationMessage, ex.Message));
            }
		}

		/// <summary>
		/// Initializes a new instance of the PdfDestination class.
		/// </summary>
		/// <param name="page">The PDFPage to link to.</param>
		/// <param name="location">The location destination on the page.</param>
		/// <param name="fitMode">The mode for fitting the destination in the window.</param>
		public PdfDestination(PdfPage page, PointF location, PdfDestinationFitMode fitMode)
		{
			m_page = page;            
            try
            {
                // The fit mode is converted to the engine's enumeration first, and an exception
                // from that conversion also ends up as PdfDocumentException.
                nativeDestination = page.Document.Engine.CreateDestination(NativeEnumConverter.FromLibraryDestinationFitMode(fitMode), location, page.pageObject);
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(string.Format(PdfDocumentException.PdfDestinationType.InvalidPdfDestinationMessage, ex.Message));
            }
		}

		#endregion
        
        #region Public properties

        /// <summary>
		/// Gets and sets the location destination on the page.
		/// </summary>
		public PointF Location
		{
			set
			{
                // Like the other property accessors, this has no try block, so engine errors reach
                // the caller unwrapped.
                nativeDestination.SetLocation(value);
			}
			get 
			{
				return nativeDestination.GetLocation();
			}
		}

        /// <summary>
        /// Gets or sets the zoom factor of the destination, as a percentage.
        /// </summary>
        public int ZoomFactor
        {
            set
            {
                // Stored as a fraction: 150 percent becomes 1.5 in the engine.
                nativeDestination.SetZoom(((float)value) / 100);
            }
            get 
            {
                // The cast truncates, so an engine zoom of 0.555 reads back as 55.
                return (int)(nativeDestination.GetZoom() * 100);
            }
        }

        /// <summary>
        /// Gets or sets the PDFPage of the document to link to.
        /// </summary>
        public PdfPage Page
        {
            get { return m_page; }
            set 
            {
                m_page = value;
                // Both the wrapper's page and the engine's page object are updated, so Page and
                // the native target point to the same page.
                nativeDestination.SetPageObject(value.pageObject);
            }
        }

        /// <summary>
        /// Gets and sets the mode for fitting the destination in the window.
        /// </summary>
        public PdfDestinationFitMode FitMode
        {
            get 
            {
                return NativeEnumConverter.ToLibraryDestinationFitMode(nativeDestination.GetFitMode());
            }
            set 
            {
                nativeDestination.SetFitMode(NativeEnumConverter.FromLibraryDestinationFitMode(value));
            }
        }

        #endregion
    }
}
