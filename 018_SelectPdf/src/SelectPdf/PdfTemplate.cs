/*
 * Presents a native template as a drawable PdfCanvas. FromNative pairs the NativeTemplate handle
 * with the canvas obtained from it, and each layout property then reads and writes that handle
 * directly. Enums pass through NativeEnumConverter, and the first page number is converted between
 * 1-based and the handle's 0-based form. Elements are drawn through Add, which lets each element
 * render itself onto this template. A template has to come from FromNative, because the properties
 * dereference NativeHandle, which stays null on an instance built with the default constructor.
 */
using System.Drawing;

namespace SelectPdf
{
    /// <summary>
    /// PdfTemplate class is used for creating a template that can be added to a PDF page.
    /// </summary>
    public class PdfTemplate : PdfCanvas
    {
        #region internal

        /// <summary>
        /// Read by every property; set once in FromNative.
        /// </summary>
        internal NativeTemplate NativeHandle;

        /// <summary>
        /// NativeHandle and the inherited nativeCanvas are both taken from the same native
        /// template, so drawing and layout settings refer to it together.
        /// </summary>
        internal static PdfTemplate FromNative(NativeTemplate pdfPageTemplate)
        {
            PdfTemplate pdfTemplate = new PdfTemplate
            {
                NativeHandle = pdfPageTemplate,
                nativeCanvas = pdfPageTemplate.hnk()
            };
            return pdfTemplate;
        }

        /// <summary>
        /// Gets or sets the width of the template content.
        /// </summary>
        public float Width
        {
            get
            {
                return NativeHandle.hni();
            }
            set
            {
                NativeHandle.hnd(value);
            }
        }

        /// <summary>
        /// Gets or sets the height of the template content.
        /// </summary>
        public float Height
        {
            get
            {
                return NativeHandle.hnj();
            }
            set
            {
                NativeHandle.hne(value);
            }
        }

        /// <summary>
        /// Gets or sets the bounds of the template content.
        /// </summary>
        public RectangleF Bounds
        {
            get
            {
                return NativeHandle.hne();
            }
            set
            {
                NativeHandle.hnd(value);
            }
        }

        /// <summary>
        /// Gets or sets the template docking that specifies the kind of page that the template will be added.
        /// </summary>
        public PdfTemplateDocking Docking
        {
            get
            {
                // The handle's value is mapped to the library enum on read, and the reverse
                // mapping is applied on write.
                return NativeEnumConverter.ToLibraryTemplateDocking(NativeHandle.hnd());
            }
            set
            {
                NativeHandle.hnd(NativeEnumConverter.FromLibraryTemplateDocking(value));
            }
        }

        /// <summary>
        /// Gets or sets the template anchoring that specifies the location relative to the page where the template is added.
        /// </summary>
        public PdfTemplateAnchoring Anchoring
        {
            get
            {
                return NativeEnumConverter.ToLibraryTemplateAnchoring(NativeHandle.hno());
            }
            set
            {
                NativeHandle.hnd(NativeEnumConverter.FromLibraryTemplateAnchoring(value));
            }
        }

        /// <summary>
        /// Gets or sets if the template is displayed on odd PDF pages (page 1, 3, 5 …).
        /// </summary>
        public bool DisplayOnOddPages
        {
            get
            {
                // The odd, even and first-page flags are separate values on the handle, and this
                // class applies no rule between them.
                return NativeHandle.hnl();
            }
            set
            {
                NativeHandle.hnf(value);
            }
        }

        /// <summary>
        /// Gets or sets if the template is displayed on even PDF pages (page 2, 4, 6 …).
        /// </summary>
        public bool DisplayOnEvenPages
        {
            get
            {
                return NativeHandle.hnm();
            }
            set
            {
                NativeHandle.hng(value);
            }
        }

        /// <summary>
        /// Gets or sets if the template is displayed on the first PDF page.
        /// </summary>
        public bool DisplayOnFirstPage
        {
            get
            {
                return NativeHandle.hnn();
            }
            set
            {
                NativeHandle.hnl(value);
            }
        }

        /// <summary>
        /// Gets or sets the first template page number. This property can be useful if the document is part of a large PDF document (consisting of multiple documents).
        /// </summary>
        public int FirstPageNumber
        {
            get
            {
                // The value is stored 0-based on the handle: setting FirstPageNumber to 1 stores
                // 0, and a stored 4 reads back as 5.
                return NativeHandle.hns() + 1;
            }
            set
            {
                NativeHandle.hnd(value - 1);
            }
        }

        /// <summary>
        /// Gets or sets the total template pages offset. This property can be useful if the document is part of a large PDF document (consisting of multiple documents).
        /// </summary>
        public int TotalPagesOffset
        {
            get
            {
                // Passed through unchanged, with no 1-based shift, unlike FirstPageNumber.
                return NativeHandle.hnt();
            }
            set
            {
                NativeHandle.hne(value);
            }
        }

        /// <summary>
        /// Gets or sets if the template is displayed in foreground (above the PDF page content).
        /// </summary>
        public bool Foreground
        {
            get
            {
                // Foreground and Background are separate values on the handle, and setting one
                // here does not change the other.
                return NativeHandle.hnf();
            }
            set
            {
                NativeHandle.hnd(value);
            }
        }

        /// <summary>
        /// Gets or sets if the template is displayed in background (not above the PDF page content).
        /// </summary>
        public bool Background
        {
            get
            {
                return NativeHandle.hng();
            }
            set
            {
                NativeHandle.hne(value);
            }
        }

        /// <summary>
        /// Held only in this wrapper; nothing in this class passes it to NativeHandle.
        /// </summary>
        private string linkFileName;

        /// <summary>
        /// Gets or sets the optional Link file name the template should navigate to when clicked.
        /// </summary>
        public string LFN
        {
            get
            {
                return linkFileName;
            }
            set
            {
                linkFileName = value;
            }
        }

        /// <summary>
        /// Adds a PDF element to the template.
        /// </summary>
        /// <param name="element">The PDF element that should be added to the template.</param>
        /// <returns>The PDF rendering result.</returns>
        public override PdfRenderingResult Add(PdfPageElement element)
        {
            // Hands off to the element's Render with this template as the canvas. The element type
            // therefore decides what is drawn and which page index and rectangle come back.
            return element.Render(this);
        }
        #endregion
    }
}
