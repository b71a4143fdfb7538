/*
 * Wraps the engine's font collection for a PdfDocument and defines the settings objects for page
 * headers and footers. PdfFontCollection keeps only the owning document. On every call it fetches
 * the engine's font collection again, forwards the request to it, and turns each ITextStyle result
 * into a PdfFont through PdfFont.FromNative. Any engine exception is rethrown as
 * PdfDocumentException, and a private enumerator adapts the engine's enumerator in the same way.
 * PdfFooter and PdfHeader hold settings: properties over private fields with fixed defaults, plus
 * an ordered list of section elements that callers fill through Add.
 */
using System;
using System.Collections;
using System.Diagnostics;
using System.Drawing;

namespace SelectPdf
{
    /// <summary>
    /// PdfFontCollection Class - represent a font collection of a PdfDocument
    /// </summary>
    public class PdfFontCollection : IEnumerable
    {
        /// <summary>
        /// Owning document. Every member reaches the fonts through its Engine, so this class keeps
        /// no font list of its own and reports whatever the engine holds at the time of each call.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private PdfDocument _document;

        /// <summary>
        /// PdfFontCollection constructor
        /// </summary>
        /// <param name="document">the PdfDocument from where the font collection is loaded</param>
        public PdfFontCollection(PdfDocument document)
        {
            // No null check here. A null document only shows up later, when a member dereferences
            // it inside its try block, and that exception is then rewrapped as
            // PdfDocumentException.
            _document = document;
        }

        /// <summary>
        /// Get an enumerator for this font collection.
        /// </summary>
        /// <returns>an IEnumerator instance used to loop thtough the fonts in this collection</returns>
        public IEnumerator GetEnumerator()
        {
            // Each call builds a new enumerator, which takes the engine's enumerator once in its
            // constructor. A failure to create it surfaces here as PdfDocumentException.
            return new PdfFontEnumerator(this);
        }

        /// <summary>
        /// Get a PdfFont object at the given index in the font collection
        /// </summary>
        /// <param name="index">the index of the PdfFont object</param>
        /// <returns>the PdfFont instance at the given index</returns>
        public PdfFont this[int index]
        {
            get
            {
                ITextStyle obj;
                try
                {
                    // The index is passed through without a range check, so range handling belongs
                    // to the engine collection. If the engine throws, for example for index 5 of a
                    // three-font collection, the exception is rewrapped below.
                    obj = _document.Engine.GetFontCollection().GetItem(index);
                }
                catch (Exception ex)
                {
                    // Only the message text of the original exception is copied. The caller always
                    // receives a PdfDocumentException, whatever the underlying exception type was.
                    throw new PdfDocumentException(String.Format("The font collection item could not be returned: {0}", ex.Message));
                }
                // A null item from the engine is returned as null instead of being wrapped, so
                // callers of the indexer must check the result.
                if (obj == null)
                {
                    return null;
                }
                return PdfFont.FromNative(obj);
            }
        }

        /// <summary>
        /// Add a font to the font collection. The font can later be used when drawing text to the PDF document.
        /// </summary>
        /// <param name="font">a Font object</param>
        /// <returns>the PdfFont object that is to be used when drawing text to the PDF document</returns>
        public PdfFont Add(Font font)
        {
            // Delegates with embedFont set to true, so callers who omit the flag get the embedding
            // behaviour of the two-argument overload.
            return Add(font, true);
        }

        /// <summary>
        /// Add a font to the font collection. The font can later be used when drawing text to the PDF document.
        /// </summary>
        /// <param name="font">a Font object</param>
        /// <param name="embedFont">true to embed the font in the generated PDF document, false otherwise</param>
        /// <returns>the PdfFont object that is to be used when drawing text to the PDF document</returns>
        public PdfFont Add(Font font, bool embedFont)
        {
            ITextStyle obj;
            try
            {
                //make sure we throw an exception if this fails
                obj = _document.Engine.GetFontCollection().Add(font, embedFont);
            }
            catch (Exception ex)
            {
                // Every Add overload uses this same pattern. The engine call sits alone in the
                // try, so only engine failures are converted; FromNative below runs outside the
                // try, and its exceptions pass through unchanged.
                throw new PdfDocumentException(String.Format("The given font could not be added to the font collection: {0}", ex.Message));
            }
            // The result is built from the ITextStyle the engine returns, not from the
            // System.Drawing Font argument.
            return PdfFont.FromNative(obj);
        }

        /// <summary>
        /// Add a font to the font collection. The font can later be used when drawing text to the PDF document.
        /// </summary>
        /// <param name="fontFilename">the font file name loaded from disk</param>
        /// <returns>the PdfFont object that is to be used when drawing text to the PDF document</returns>
        public PdfFont Add(string fontFilename)
        {
            // The file name is handed to the engine exactly as given. If the engine rejects it,
            // its exception is wrapped below with the message kept.
            ITextStyle obj;
            try
            {
                //make sure we throw an exception if this fails
                obj = _document.Engine.GetFontCollection().Add(fontFilename);
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(String.Format("The given font could not be added to the font collection: {0}", ex.Message));
            }
            return PdfFont.FromNative(obj);
        }

        /// <summary>
        /// Add a standard Latin font to the font collection
        /// </summary>
        /// <param name="stdFont">font from the PdfStandardFont enum</param>
        /// <returns>the PdfFont object that is to be used when drawing text to the PDF document</returns>
        public PdfFont Add(PdfStandardFont stdFont)
        {
            // EnumMapper translates the public PdfStandardFont value into the engine's own enum
            // inside the try, so a mapping failure is wrapped the same way as an engine failure.
            ITextStyle obj;
            try
            {
                //make sure we throw an exception if this fails
                obj = _document.Engine.GetFontCollection().AddStandardFont(EnumMapper.FromLibraryStandardFont(stdFont));
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(String.Format("The given font could not be added to the font collection: {0}", ex.Message));
            }
            return PdfFont.FromNative(obj);
        }

        /// <summary>
        /// Add a standard CJK font to the font collection
        /// </summary>
        /// <param name="stdCJKFont">font from the PdfStandardCJKFont enum</param>
        /// <returns>the PdfFont object that is to be used when drawing text to the PDF document</returns>
        public PdfFont Add(PdfStandardCJKFont stdCJKFont)
        {
            // CJK fonts also go through EnumMapper, but they use the engine's general Add overload
            // rather than AddStandardFont.
            ITextStyle obj;
            try
            {
                //make sure we throw an exception if this fails
                obj = _document.Engine.GetFontCollection().Add(EnumMapper.FromLibraryCjkFont(stdCJKFont));
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(String.Format("The given font could not be added to the font collection: {0}", ex.Message));
            }
            return PdfFont.FromNative(obj);
        }

        /// <summary>
        /// Copy an existing font to the font collection. The newly added font can later be used when drawing text to the PDF document.
        /// </summary>
        /// <param name="font">the PdfFont to copy</param>
        /// <returns>the new PdfFont object that is to be used when drawing text to the PDF document</returns>
        public PdfFont Add(PdfFont font)
        {
            // nativeFont is read inside the try. A null font argument therefore raises a
            // NullReferenceException that is rewrapped as PdfDocumentException instead of escaping
            // directly.
            ITextStyle obj;
            try
            {
                //make sure we throw an exception if this fails
                obj = _document.Engine.GetFontCollection().Add(font.nativeFont);
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(String.Format("The given font could not be added to the font collection: {0}", ex.Message));
            }
            return PdfFont.FromNative(obj);
        }

        /// <summary>
        /// Add an array of fonts to the font collection. The newly added fonts can later be used when drawing text to the PDF document.
        /// </summary>
        /// <param name="fonts">the PdfFonts to copy</param>
        public void Add(PdfFont[] fonts)
        {
            // Fonts are added one by one in array order, with no rollback. If the third of five
            // fails, the first two stay in the collection and the PdfDocumentException ends the
            // loop. A null array fails on fonts.Length outside any try, so that
            // NullReferenceException is not rewrapped.
            for (int i=0; i<fonts.Length; i++)
            {
                // The PdfFont returned for each element is discarded. Callers who need those
                // objects must call the single-font overload themselves. A null element is
                // reported as a wrapped exception.
                this.Add(fonts[i]);
            }
        }

        /// <summary>
        /// Determines if a certain PdfFont is present in the font collection.
        /// </summary>
        /// <param name="font">the font to look for</param>
        /// <returns>true if the font is present in the font collection, false otherwise</returns>
        public bool Contains(PdfFont font)
        {
            try
            {
                // The engine compares native fonts, so whatever equality it uses decides the
                // answer. A null argument fails on nativeFont inside the try and is rewrapped.
                return _document.Engine.GetFontCollection().Contains(font.nativeFont);
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(String.Format("The given font could not be retrieved from the font collection: {0}", ex.Message));
            }
        }

        /// <summary>
        /// Determines the index in the font collection of a certain PdfFont.
        /// </summary>
        /// <param name="font">the font to look after</param>
        /// <returns>the font index in the font collection if present in the font collection, &lt; 0 otherwise</returns>
        public int IndexOf(PdfFont font)
        {
            try
            {
                // The engine's index is returned unchanged, so a non-negative result can be passed
                // straight to the indexer of this collection.
                return _document.Engine.GetFontCollection().IndexOf(font.nativeFont);
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(String.Format("The font could not be retrieved from the font collection: {0}", ex.Message));
            }
        }

        /// <summary>
        /// Removes a certain PdfFont from the font collection if present
        /// </summary>
        /// <param name="font">the font to be removed</param>
        public void Remove(PdfFont font)
        {
            try
            {
                // A null font fails while nativeFont is read inside the try and is reported as a
                // PdfDocumentException, like any engine failure.
                _document.Engine.GetFontCollection().Remove(font.nativeFont);
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(String.Format("The given font could not be removed from the font collection: {0}", ex.Message));
            }
        }

        /// <summary>
        /// Insert a PdfFont at a given index in the font collection.
        /// </summary>
        /// <param name="index">the index at which to insert</param>
        /// <param name="font">the PdfFont to insert</param>
        public void Insert(int index, PdfFont font)
        {
            try
            {
                // Whether the index is valid, and whether inserting a font already present creates
                // a duplicate, is decided by the engine. This method only forwards the call and
                // rewraps failures.
                _document.Engine.GetFontCollection().Insert(index, font.nativeFont);
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(String.Format("The given font could not be inserted in the font collection: {0}", ex.Message));
            }
        }

        /// <summary>
        /// An enumerator used to loop through the fonts in a PdfFontCollection.
        /// </summary>
        private sealed class PdfFontEnumerator : IEnumerator
        {
            [DebuggerBrowsable(DebuggerBrowsableState.Never)] private PdfFontCollection _fontCollection;
            /// <summary>
            /// Engine-side enumerator obtained once, at construction. MoveNext, Reset and Current
            /// all forward to it, so this wrapper keeps no position state of its own.
            /// </summary>
            [DebuggerBrowsable(DebuggerBrowsableState.Never)] private IEnumerator _enumerator;

            /// <summary>
            /// Enumerator constructor.
            /// </summary>
            public PdfFontEnumerator(PdfFontCollection c)
            {
                _fontCollection = c;

                try
                {
                    // The bare catch drops the original exception and its message, whereas the
                    // collection's methods copy ex.Message into the new exception.
                    _enumerator = c._document.Engine.GetFontCollection().GetEnumerator();
                }
                catch
                {
                    throw new PdfDocumentException("The new font collection enumerator could not be created.");
                }
            }

            /// <summary>
            /// Moves to the next element in the font collection.
            /// </summary>
            /// <returns>true if the move was successful (there are more elements in the collection), false otherwise.</returns>
            public bool MoveNext()
            {
                try
                {
                    // Follows the IEnumerator contract of the engine enumerator. On an empty
                    // collection the first call already returns false.
                    return _enumerator.MoveNext();
                }
                catch
                {
                    throw new PdfDocumentException("The font enumerator could not move to the next element in the font collection.");
                }
            }

            /// <summary>
            /// Resets the enumerator in its initial position, meaning that a call to MoveNext() will result in moving 
            /// to the first element in the list.
            /// </summary>
            public void Reset()
            {
                try
                {
                    // Any exception from the engine enumerator's Reset, such as
                    // NotSupportedException, reaches the caller as PdfDocumentException with a
                    // fixed message.
                    _enumerator.Reset();
                }
                catch
                {
                    throw new PdfDocumentException("The font enumerator could not reset in its initial position.");
                }
            }

            /// <summary>
            /// The last element returned by a call to MoveNext().
            /// </summary>
            public object Current
            {
                get
                {
                    try
                    {
                        // The engine element is cast to ITextStyle and passed to FromNative on
                        // every read, so reading Current twice calls FromNative twice. An element
                        // that is not an ITextStyle causes an InvalidCastException, which is
                        // rethrown as PdfDocumentException.
                        return PdfFont.FromNative((ITextStyle)_enumerator.Current);
                    }
                    catch
                    {
                        throw new PdfDocumentException("The font enumerator could not return the current element in the font collection.");
                    }
                }
            }
        }
    }

    /// <summary>
    /// PdfFooter Class represents a footer in a PDF document.
    /// </summary>
    public class PdfFooter
    {
        /// <summary>
        /// Height property - set/get the footer height.
        /// Value is in user space units which is in points (1/72 inch) by default.
        /// </summary>
        public float Height
        {
            get { return _height; }
            // Stored exactly as given, with no range check, so zero or negative heights are
            // accepted here.
            set { _height = value; }
        }

        /// <summary>
        /// FirstPageNumber property - set/get the page number for the first page in the document.
        /// </summary>
        public int FirstPageNumber
        {
            get { return _firstPageNum; }
            // Any int is accepted, including zero and negative values. The default of 1 comes from
            // the field initializer.
            set { _firstPageNum = value; }
        }

        /// <summary>
        /// TotalPagesOffset property - set/get the page number offset to be added for calculating total pages in the document.
        /// Also applicable when used together with the {total_pages} html token. The value is added to the total pages in the 
        /// pdf document.
        /// </summary>
        public int TotalPagesOffset
        {
            get { return _totalPagesOffset; }
            // Defaults to 0. Following the documented rule, 10 pages with an offset of 2 give a
            // total of 12.
            set { _totalPagesOffset = value; }
        }

        /// <summary>
        /// DisplayOnFirstPage property - set/get whether the footer is displayed on the first page or not
        /// </summary>
        public bool DisplayOnFirstPage
        {
            get { return _displayOnFirstPage; }
            // The three display flags have independent setters. This class stores combinations
            // such as DisplayOnOddPages false with DisplayOnFirstPage true without reconciling
            // them.
            set { _displayOnFirstPage = value; }
        }

        /// <summary>
        /// DisplayOnOddPages property - set/get whether the footer is displayed on the odd pages or not (this footer will not be displayed on the encapsulating PdfDocument)
        /// </summary>
        public bool DisplayOnOddPages
        {
            get { return _displayOnOddPages; }
            set { _displayOnOddPages = value; }
        }

        /// <summary>
        /// DisplayOnEvenPages property - set/get whether the footer is displayed on the even pages or not (this footer will not be displayed on the encapsulating PdfDocument)
        /// </summary>
        public bool DisplayOnEvenPages
        {
            get { return _displayOnEvenPages; }
            set { _displayOnEvenPages = value; }
        }

        /// <summary>
        /// Add an element (text, image, html) to the footer collection.
        /// </summary>
        /// <param name="element">The PdfSectionElement element to be added to the footer.</param>
        public void Add(PdfSectionElement element)
        {
            // Elements are appended to sections in call order. The ArrayList accepts duplicates
            // and null without complaint.
            sections.Add(element);
        }

        /// <summary>
        /// The private typed overloads append to the same sections list as the public overload.
        /// </summary>
        private void Add(PdfTextSection t)
        {
            sections.Add(t);
        }
        private void Add(PdfImageSection i)
        {
            sections.Add(i);
        }
        private void Add(PdfHtmlSection h)
        {
            sections.Add(h);
        }
        //private
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private bool _displayOnFirstPage = true;
        /// <summary>
        /// Odd and even page display both default to true, so a new footer applies to every page
        /// until a flag is cleared.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private bool _displayOnEvenPages = true;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private bool _displayOnOddPages = true;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private string _backgroundColor;
        /// <summary>
        /// Declared internal, so other types in the assembly can read the ordered elements, while
        /// outside code can only append through Add.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] internal ArrayList sections = new ArrayList();
        /// <summary>
        /// Page numbering starts at 1 unless FirstPageNumber changes it.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private int _firstPageNum = 1;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private int _totalPagesOffset;
        /// <summary>
        /// Default footer height of 35, ten units less than the header's default of 45.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private float _height = 35;

        //html template
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private PdfHtmlSection _html;

        //text template
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private string _leftText = String.Empty;
        /// <summary>
        /// The left and right text templates each keep their own font type, style, colour, built-in
        /// font name, size and offset. The enabled flags have no initializer, so both start as
        /// false.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private bool _leftTextEnabled;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private bool _rightTextEnabled;
        /// <summary>
        /// No initializer, so the font type starts at the default value of the PdfFontType enum.
        /// The same holds for _rightFontType.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private PdfFontType _leftFontType;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private FontStyle _leftFontStyle = FontStyle.Regular;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private Color _leftFontColor = Color.Black;
        /// <summary>
        /// The built-in font is named by a string here, not by a PdfStandardFont value.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private string _leftBuiltinFont = "Helvetica";
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private float _leftFontSize = 8;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private float _leftTextOffset = 15;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private string _rightText = String.Empty;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private PdfFontType _rightFontType;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private FontStyle _rightFontStyle = FontStyle.Regular;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private Color _rightFontColor = Color.Black;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private string _rightBuiltinFont = "Helvetica";
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private float _rightFontSize = 8;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private float _rightTextOffset = 15;
        /// <summary>
        /// Color.Empty marks a colour that has not been set, which is distinct from any real colour
        /// such as Black.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private Color _lineColor = Color.Empty;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private float _lineOffset = -1;

        //image template
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private Image _image;
        /// <summary>
        /// The image template starts at the origin, with both coordinates zero.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private PointF _imageLocation = new PointF(0, 0);
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private float _imageWidth = -1;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private PdfImageSection _imageSection;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private PdfTextSection _textSection;
    }

    /// <summary>
    /// PdfHeader Class represents a header in a PDF document.
    /// </summary>
    public class PdfHeader
    {
        /// <summary>
        /// Height property - set/get the header height.
        /// Value is in user space units which is in points (1/72 inch) by default.
        /// </summary>
        public float Height
        {
            get { return _height; }
            // Stored as given, with no check. The default of 45 is larger than the footer's
            // default of 35.
            set { _height = value; }
        }

        /// <summary>
        /// FirstPageNumber property - set/get the page number for the first page in the document.
        /// </summary>
        public int FirstPageNumber
        {
            get { return _firstPageNum; }
            // Kept separately from the footer's FirstPageNumber, so header and footer numbering
            // can start at different values.
            set { _firstPageNum = value; }
        }

        /// <summary>
        /// TotalPagesOffset property - set/get the page number offset to be added when calculating total pages in the document.
        /// Also applicable when used together with the {total_pages} html token. The value is added to the total pages in the 
        /// pdf document.
        /// </summary>
        public int TotalPagesOffset
        {
            get { return _totalPagesOffset; }
            // Defaults to 0. Following the documented rule, an offset of 3 on a 7-page document
            // gives a total of 10.
            set { _totalPagesOffset = value; }
        }

        /// <summary>
        /// DisplayOnFirstPage property - set/get whether the header is displayed on the first page or not
        /// </summary>
        public bool DisplayOnFirstPage
        {
            get { return _displayOnFirstPage; }
            // The header's display flags default to true and are stored independently of the
            // footer's flags, so each can be shown on a different set of pages.
            set { _displayOnFirstPage = value; }
        }

        /// <summary>
        /// DisplayOnOddPages property - set/get whether the header is displayed on the odd pages or not (this header will not be displayed on the encapsulating PdfDocument)
        /// </summary>
        public bool DisplayOnOddPages
        {
            get { return _displayOnOddPages; }
            set { _displayOnOddPages = value; }
        }

        /// <summary>
        /// DisplayOnEvenPages property - set/get whether the header is displayed on the even pages or not (this header will not be displayed on the encapsulating PdfDocument)
        /// </summary>
        public bool DisplayOnEvenPages
        {
            get { return _displayOnEvenPages; }
            set { _displayOnEvenPages = value; }
        }

        /// <summary>
        /// Add an element (text, image, html) to the header collection.
        /// </summary>
        /// <param name="element">The PdfSectionElement element to be added to the header.</param>
        public void Add(PdfSectionElement element)
        {
            // Appends in call order to the header's own sections list. Duplicates and null are
            // accepted as they are.
            sections.Add(element);
        }

        /// <summary>
        /// The private typed overloads add to the same list as the public Add.
        /// </summary>
        private void Add(PdfTextSection t)
        {
            sections.Add(t);
        }
        private void Add(PdfImageSection i)
        {
            sections.Add(i);
        }
        private void Add(PdfHtmlSection h)
        {
            sections.Add(h);
        }

        //private
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private bool _displayOnFirstPage = true;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private bool _displayOnEvenPages = true;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private bool _displayOnOddPages = true;
        /// <summary>
        /// No initializer, so the line flag starts as false.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private bool _lineEnabled;
        /// <summary>
        /// The header keeps its background as a Color that starts at Color.Empty, whereas the
        /// footer keeps its background in a string field.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private Color _backgroundColor = Color.Empty;
        /// <summary>
        /// Declared internal so other types in the assembly can read the header elements in the
        /// order they were added.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] internal ArrayList sections = new ArrayList();
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private int _firstPageNum = 1;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private int _totalPagesOffset;
        /// <summary>
        /// Default header height of 45, used until the Height property is set.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private float _height = 45;

        //html template
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private PdfHtmlSection _html;

        //text template
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private string _centerText = String.Empty;
        /// <summary>
        /// The center text defaults to centre alignment, font size 18 and offset 5. The line text
        /// further below defaults to font size 12 and offset 25.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private PdfTextHorizontalAlign _centerTextAlign = PdfTextHorizontalAlign.Center;
        /// <summary>
        /// No initializer, so the center and line font types start at the default value of the
        /// PdfFontType enum.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private PdfFontType _centerFontType;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private FontStyle _centerFontStyle = FontStyle.Regular;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private Color _centerFontColor = Color.Black;
        /// <summary>
        /// Like the footer, the header names its built-in fonts with the string Helvetica rather
        /// than an enum value.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private string _centerBuiltinFont = "Helvetica";
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private float _centerFontSize = 18;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private float _centerTextOffset = 5;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private string _lineText = String.Empty;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private PdfFontType _lineFontType;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private FontStyle _lineFontStyle = FontStyle.Regular;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private Color _lineFontColor = Color.Black;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private string _lineBuiltinFont = "Helvetica";
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private float _lineFontSize = 12;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private float _lineOffset = 25;

        //image
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private Image _image;
        /// <summary>
        /// The header image template also starts at the origin, with both coordinates zero.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private PointF _imageLocation = new PointF(0, 0);
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private float _imageWidth = -1;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private PdfTextSection _textSection;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private PdfImageSection _imageSection;
    }
}
