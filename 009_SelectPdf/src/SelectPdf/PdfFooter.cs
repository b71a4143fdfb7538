/*
 * Holds the settings for a footer band at the bottom of generated PDF pages. It keeps the band's
 * height, the number given to the first page, an offset for the page total, and three flags
 * choosing which pages show it. It also keeps an ordered list of section elements and private
 * defaults for text, page-number and image styling. Every public property is a plain field behind
 * a getter and setter with no validation, so whatever a caller assigns, including zero or negative
 * numbers, is kept exactly as given. Sections are appended through Add and stay in the order they
 * were added.
 */
using System;
using System.Collections;
using System.Drawing;

namespace SelectPdf
{
    /// <summary>
    /// PdfFooter class (corresponding to Footer section in HTML To PDF Converter Settings wizard).
    /// Represents the footer of the PDF document. It consists of one or more PdfSectionElements
    /// that are displayed at the bottom of the PDF pages. 
    /// </summary>
    public class PdfFooter
    {
        #region Constructors
        /// <summary>
        /// Constructs a new PdfFooter instance. 
        /// </summary>
        public PdfFooter()
        {
        }
        #endregion

        #region Public Properties
        /// <summary>
        /// The height starts at 35 and is a float with no lower or upper bound. A caller may store
        /// zero, a negative value or NaN, and the getter returns it unchanged.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private float height = 35f;

        /// <summary>
        /// Gets or sets the height of the PDF document footer. Default value is 35.
        /// </summary>
        public float Height
        {
            get { return height; }
            set { height = value; }
        }

        /// <summary>
        /// Page numbering starts at 1 by default. The setter accepts any int, so a value of 0 or -5
        /// is stored without complaint.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private int firstPageNumber = 1;

        /// <summary>
        /// Gets or sets the page number displayed on first PDF page. Default value is 1.
        /// </summary>
        public int FirstPageNumber
        {
            get { return firstPageNumber; }
            set { firstPageNumber = value; }
        }

        /// <summary>
        /// The default of 0 leaves the page total as it is. Following the property's own
        /// description, a 10-page document with an offset of 2 would report a total of 12. A
        /// negative offset is accepted just the same, so -3 would give 7.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private int totalPagesOffset = 0;

        /// <summary>
        /// Gets or sets the offset added to the total number of pages. Default value is 0.
        /// </summary>
        public int TotalPagesOffset
        {
            get { return totalPagesOffset; }
            set { totalPagesOffset = value; }
        }

        /// <summary>
        /// The three display flags are independent fields that all default to true, so by default
        /// none of them excludes a page. Changing one has no effect on the other two.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private bool displayOnFirstPage = true;

        /// <summary>
        /// Gets or sets whether to display the footer on the first PDF page. Default value is true.
        /// </summary>
        public bool DisplayOnFirstPage
        {
            get { return displayOnFirstPage; }
            set { displayOnFirstPage = value; }
        }

        /// <summary>
        /// Odd and even visibility are stored separately, so clearing both is allowed and no setter
        /// forces at least one of them back on.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private bool displayOnOddPages = true;

        /// <summary>
        /// Gets or sets whether to display the footer on odd numbered PDF pages. Default value is true.
        /// <br />
        /// Working with the DisplayOnOddPages and DisplayOnEvenPages properties can produce 
        /// alternating headers/footers. For example, if DisplayOnOddPages is set to true, the footer will be displayed on odd 
        /// numbered pages of the PDF document, and if DisplayOnEvenPages is set to false, the footer will not be displayed
        /// on even numbered pages.
        /// </summary>
        public bool DisplayOnOddPages
        {
            get { return displayOnOddPages; }
            set { displayOnOddPages = value; }
        }

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private bool displayOnEvenPages = true;

        /// <summary>
        /// Gets or sets whether to display the footer on even numbered PDF pages. Default value is true.
        /// <br />
        /// Working with the DisplayOnOddPages and DisplayOnEvenPages properties can produce 
        /// alternating headers/footers. For example, if DisplayOnOddPages is set to true, the footer will be displayed on odd 
        /// numbered pages of the PDF document, and if DisplayOnEvenPages is set to false, the footer will not be displayed
        /// on even numbered pages.
        /// </summary>
        public bool DisplayOnEvenPages
        {
            get { return displayOnEvenPages; }
            set { displayOnEvenPages = value; }
        }
        #endregion

        #region Public functions - Footer Elements
        /// <summary>
        /// The list is untyped and internal, so other code in the assembly reads it directly. It
        /// keeps sections in insertion order and allows duplicates. Because ArrayList accepts null,
        /// a null element is stored like any other.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        internal ArrayList elements = new ArrayList();

        /// <summary>
        /// Adds a PdfSectionElement to the footer.
        /// </summary>
        /// <param name="element">The PdfSectionElement to be added to the footer.</param>
        public void Add(PdfSectionElement element)
        {
            // Add checks neither for null nor for an element already present, so adding the same
            // section twice stores two references to it.
            elements.Add(element);
        }

        /// <summary>
        /// Adds a PdfTextSection to the footer. For internal use.
        /// </summary>
        /// <param name="element">The PdfTextSection to be added to the footer.</param>
        private void AddElement(PdfTextSection element)
        {
            // The private typed overloads append to the same list as Add. They only narrow the
            // accepted type, so every section ends up in one sequence whatever overload added it.
            elements.Add(element);
        }

        /// <summary>
        /// Adds a PdfImageSection to the footer. For internal use.
        /// </summary>
        /// <param name="element">The PdfImageSection to be added to the footer.</param>
        private void AddElement(PdfImageSection element)
        {
            elements.Add(element);
        }

        /// <summary>
        /// Adds a PdfHtmlSection to the footer. For internal use.
        /// </summary>
        /// <param name="element">The PdfHtmlSection to be added to the footer.</param>
        private void AddElement(PdfHtmlSection element)
        {
            elements.Add(element);
        }
        #endregion

        #region Private fields - Default Text
        /// <summary>
        /// By default neither the text font nor the page-number font is embedded, and both start as
        /// regular style in black.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private bool embedTextFont = false;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private bool embedPageNumberFont = false;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string textValue = string.Empty;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string alternateTemplate;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private PdfFontType textFontType;
        /// <summary>
        /// The page-number template is set when the footer is constructed, through
        /// StringResolver.Decode. The two font-name defaults below get their initial values the
        /// same way.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string pageNumberTemplate = StringResolver.Decode(-75619295);
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private System.Drawing.FontStyle textFontStyle = FontStyle.Regular;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private PdfFontType pageNumberFontType;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private System.Drawing.Color textColor = Color.Black;
        /// <summary>
        /// Color.Empty is the System.Drawing empty value. Its IsEmpty is true, which tells it apart
        /// from any real color, including transparent ones.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private System.Drawing.Color backColor = Color.Empty;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private System.Drawing.FontStyle pageNumberFontStyle = FontStyle.Regular;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string textFontName = StringResolver.Decode(-75753657);
        /// <summary>
        /// The text and the page number each have their own size, vertical position and width
        /// fields, so the two can be styled apart even though their defaults match.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private float textFontSize = 8;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private float textPositionY = 15;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private float textWidth = -1;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private System.Drawing.Color pageNumberColor = Color.Black;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string pageNumberFontName = StringResolver.Decode(-75753657);
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private float pageNumberFontSize = 8;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private float pageNumberPositionY = 15;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private float pageNumberWidth = -1;
        /// <summary>
        /// The image starts as null and is placed at (0, 0) unless the location is changed.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private System.Drawing.Image image = null;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private PointF imageLocation = new PointF(0, 0);

        /// <summary>
        /// The three section references all start as null, and no member of this class assigns
        /// them.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private PdfHtmlSection htmlSection = null;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private PdfTextSection textSection = null;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private PdfImageSection imageSection = null;
        #endregion
    }
}
