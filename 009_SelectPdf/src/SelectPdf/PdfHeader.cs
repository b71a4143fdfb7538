/*
 * Holds settings for a page header: its height, first page number, total pages offset, which pages
 * show it, and an ordered list of section elements. Add appends elements to the internal sections
 * list, which keeps them in insertion order. The private AddSection overloads append text, image
 * and html sections to that same list. Every property is a plain field accessor with its default
 * set by the field initializer.
 */
using System.Collections;

using System.Drawing;
using System.Diagnostics;

namespace SelectPdf
{
    /// <summary>
    /// This class is used to insert a header in the pdf pages.
    /// </summary>
    public class PdfHeader
    {
        /// <summary>
        /// Internal header title font type
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        PdfFontType internalTitleFontType;

        /// <summary>
        /// Internal header date font type
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        PdfFontType internalDateFontType;

        /// <summary>
        /// Internal header title font style
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        FontStyle internalTitleFontStyle = FontStyle.Regular;

        /// <summary>
        /// Internal header date font style
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        FontStyle internalDateFontStyle = FontStyle.Regular;

        /// <summary>
        /// Optional image of the header
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        Image internalImage;

        /// <summary>
        /// A bool that indicates if the background color is empty or not
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        bool internalIsBackgroundColorEmpty;

        /// <summary>
        /// The header's html section
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private PdfHtmlSection internalHtmlSection;

        /// <summary>
        /// The header's text section
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private PdfTextSection internalTextSection;

        /// <summary>
        /// The header's image section
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private PdfImageSection internalImageSection;

        /// <summary>
        /// The total pages offset
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private int totalPagesOffset;

        /// <summary>
        /// The header's background color
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private Color internalBackgroundColor = Color.Empty;

        /// <summary>
        /// The header's height, in points
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private float internalHeight = 45f;

        /// <summary>
        /// The header's title text color.
        /// 
        /// Default: the default value is Black color
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private Color internalTitleColor = Color.Black;

        /// <summary>
        /// The header's title text string
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string internalTitleText = string.Empty;

        /// <summary>
        /// The header's title text horizontal align
        /// 
        /// Default: the default value is Center
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private PdfTextHorizontalAlign internalTitleHorizontalAlign = PdfTextHorizontalAlign.Center;

        /// <summary>
        /// The header's title text font
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string internalTitleFont = "Arial";

        /// <summary>
        /// The header's title text font size, in user units (usually, points)
        /// 
        /// Default: the default value is 18f
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private float internalTitleFontSize = 18f;

        /// <summary>
        /// The header's title text left offset, in user units (usually, points).
        /// 
        /// Default: the default value is 5f
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private float internalTitleLeftOffset = 5f;

        /// <summary>
        /// string that specifies the text's date representation, represented as string.
        /// 
        /// More information on http://msdn.microsoft.com/en-us/library/ms178618%28VS.80%29.aspx
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string internalDateStringFormat = string.Empty;

        /// <summary>
        /// The header's date text color.
        /// 
        /// Default: the default value is Black color
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private Color internalDateColor = Color.Black;

        /// <summary>
        /// The header's date text font
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string internalDateFont = "Arial";

        /// <summary>
        /// The header's date text font size, in user units (usually, points)
        /// 
        /// Default: the default value is 12f
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private float internalDateFontSize = 12f;

        /// <summary>
        /// The header's date text right offset, in user units (usually, points).
        /// 
        /// Default: the default value is 25f
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private float internalDateRightOffset = 25f;


        /// <summary>
        /// The header's image left offset, in user units (usually, points).
        /// 
        /// Default: the default value is PointF(0, 0) - no offset
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private PointF internalImageLeftOffset = new PointF(0, 0);

        /// <summary>
        /// The header's image percent of scale. -1 means no scale.
        /// 
        /// Default: the default value is -1
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private float internalImagePercentOfScale = -1;

        /// <summary>
        /// A bool that specifies if the header should be displayed on odd pages 
        /// (usually, the page numbers are 1, 3, 5, ...)
        /// 
        /// Default: the default value is true
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool internalDisplayOnOddPages = true;

        /// <summary>
        /// A bool that specifies if the header should be displayed on even pages 
        /// (usually, the page numbers are 2, 4, 6, ...)
        /// 
        /// Default: the default value is true
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool internalDisplayOnEvenPages = true;

        /// <summary>
        /// A bool that specifies if the header should be displayed on first page
        /// (usualy page number is 1).
        /// 
        /// Default: the default value is true
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool internalDisplayOnFirstPage = true;

        /// <summary>
        /// Internal ArrayList
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        internal ArrayList sections = new ArrayList();

        /// <summary>
        /// Internal first page number
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private int internalFirstPageNumber = 1;

        /// <summary>
        /// Alt constructor
        /// </summary>
        public PdfHeader()
        {
        }

        /// <summary>
        /// Gets or sets the header's height, in points.
        /// </summary>
        public float Height
        {
            // Defaults to 45 points; the setter accepts any value, including zero or negative,
            // without checks.
            get { return internalHeight; }
            set { internalHeight = value; }
        }

        /// <summary>
        /// Gets or sets the first page number for this header.
        /// </summary>
        public int FirstPageNumber
        {
            // Defaults to 1 and is stored as given, with no range check.
            get { return internalFirstPageNumber; }
            set { internalFirstPageNumber = value; }
        }

        /// <summary>
        /// Gets or sets the total pages offset
        /// </summary>
        public int TotalPagesOffset
        {
            // Defaults to 0; any integer is stored unchanged.
            get { return totalPagesOffset; }
            set { totalPagesOffset = value; }
        }

        /// <summary>
        /// Gets or sets a bool value that indicates if header should be displayed on first page (usually, page is 1)
        /// </summary>
        public bool DisplayOnFirstPage
        {
            // Defaults to true; this flag and the odd and even page flags are independent, and
            // setting one never changes another.
            get { return internalDisplayOnFirstPage; }
            set { internalDisplayOnFirstPage = value; }
        }

        /// <summary>
        /// Gets or sets a bool value that indicates if header should be displayed on odd pages (usually, pages are 1, 3, 5, ...)
        /// </summary>
        public bool DisplayOnOddPages
        {
            // Defaults to true and is stored unchanged.
            get { return internalDisplayOnOddPages; }
            set { internalDisplayOnOddPages = value; }
        }

        /// <summary>
        /// Gets or sets a bool value that indicates if header should be displayed on even pages (usually, the pages are 2, 4, 6, ...)
        /// </summary>
        public bool DisplayOnEvenPages
        {
            // Defaults to true and is stored unchanged.
            get { return internalDisplayOnEvenPages; }
            set { internalDisplayOnEvenPages = value; }
        }

        /// <summary>
        /// Add a PdfSectionElement to header
        /// </summary>
        /// <param name="element">the PdfSectionElement</param>
        public void Add(PdfSectionElement element)
        {
            // Appends to sections in call order; ArrayList accepts null and repeated entries, so
            // both are stored as given.
            sections.Add(element);
        }

        /// <summary>
        /// Add a text section to header
        /// </summary>
        /// <param name="section">the text section</param>
        private void AddSection(PdfTextSection section)
        {
            // Uses the same list as Add, so text sections share one insertion order with all other
            // content.
            sections.Add(section);
        }

        /// <summary>
        /// Add an image section to header
        /// </summary>
        /// <param name="section">the image section</param>
        private void AddSection(PdfImageSection section)
        {
            // Image sections join the same ordered list, after anything already added.
            sections.Add(section);
        }

        /// <summary>
        /// Add an html section to header
        /// </summary>
        /// <param name="section">the html section</param>
        private void AddSection(PdfHtmlSection section)
        {
            // Html sections also go into the shared list, in call order.
            sections.Add(section);
        }
    }
}
