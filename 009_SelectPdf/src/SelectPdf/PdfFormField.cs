/*
 * Wraps one form field node of a loaded document so that callers can read and change its name,
 * position, page index and read-only and flatten flags. Each instance keeps the document and the
 * node it was built with. Every property reads or writes the node directly and nothing is cached,
 * so wrappers over the same node see each other's changes. Name, FullName, DisplayRectangle and
 * DisplayPage return null, RectangleF.Empty or -1 when the node is null. DisplayRectangle and
 * DisplayPage also turn any exception into those same fallback values.
 */
using System;
using System.Linq;
using System.Drawing;

namespace SelectPdf
{
    /// <summary>
    /// PdfFormField class. <br />
    /// Form fields are annotations (interactive elements like checkboxes, 
    /// radio buttons, comboboxes, etc.) used on PDF documents rendered from 
    /// HTML content to generate PDF forms.
    /// </summary>
    public class PdfFormField
    {
        #region Constructors
        /// <summary>
        /// Both fields are protected internal, so the typed subclasses can test and cast
        /// internalField themselves.
        /// </summary>
        protected internal PdfDocument3 internalDoc;
        protected internal DocumentNode2 internalField;

        // avoid user constructor
        internal PdfFormField(PdfDocument3 doc, DocumentNode2 field)
        {
            // The constructor is internal, so only this assembly creates wrappers. Neither
            // argument is checked, and a null node makes the null-checking getters return their
            // fallback values.
            internalDoc = doc;
            internalField = field;
        }
        #endregion

        #region Public Properties
        /// <summary>
        /// Gets or sets the form field name.
        /// </summary>
        public string Name
        {
            get
            {
                if (internalField == null)
                    return null;

                // Name prefers Label() and falls back to GetName(), which is the value FullName
                // returns. The two properties therefore differ only when Label() is non-null.
                if (internalField.Label() == null)
                    return internalField.GetName();
                else
                    return internalField.Label();
            }
            set
            {
                if (internalField == null)
                    return;

                // The value goes to SetName2 without any null or empty check.
                internalField.SetName2(value);
            }
        }

        /// <summary>
        /// Gets the form field full name.
        /// </summary>
        public string FullName
        {
            get
            {
                if (internalField == null)
                    return null;

                return internalField.GetName();
            }
        }

        /// <summary>
        /// Gets the form field DisplayRectangle.
        /// </summary>
        public System.Drawing.RectangleF DisplayRectangle
        {
            get
            {
                if (internalField == null)
                    return RectangleF.Empty;

                try
                {
                    // The bounds come from treating the node as a PdfAnnotation. If the node is
                    // not one, or it does not resolve to an InternalPage, the cast throws and the
                    // catch returns RectangleF.Empty.
                    RectangleF rect = ((PdfAnnotation)internalField).Bounds();
                    InternalPage assocPdfForm = (InternalPage)internalField.ResolveDefinition();
                    RectangleF origin = assocPdfForm.GetCropBox();
                    // The crop box origin of the page is added to the bounds. For example, bounds
                    // at (50, 100) on a page whose crop box starts at (10, 20) become (60, 120).
                    // Width and height are never changed, and a crop box that RectangleF reports
                    // as empty leaves the bounds as they are.
                    if (!origin.IsEmpty)
                    {
                        rect.X += origin.X;
                        rect.Y += origin.Y;
                    }

                    return rect;
                }
                catch
                {
                    return RectangleF.Empty;
                }
            }
        }

        /// <summary>
        /// Gets the associated PdfFormFieldWidgets for this PdfFormField.
        /// </summary>
        public PdfFormFieldWidgetsCollection Widgets
        {
            get
            {
                // Each read builds a new collection from the same document and node, so two reads
                // give two distinct objects.
                return new PdfFormFieldWidgetsCollection(internalDoc, internalField);
            }
        }

        /// <summary>
        /// Gets a value indicating on which page is displayed the form field.
        /// </summary>
        public int DisplayPage
        {
            get
            {
                if (internalField == null)
                    return -1;

                try
                {
                    // A linear scan compares the field's page by reference with each document
                    // page, and the result is a zero-based index. GetPages() is called again on
                    // every pass. A result of -1 means no page matched or the lookup threw.
                    for (int i = 0; i < internalDoc.GetPages().Count(); i++)
                    {
                        PageBase curPage = internalDoc.GetPages()[i];
                        if (internalField.GetPage() == curPage)
                            return i;
                    }

                    return -1;
                }
                catch
                {
                    return -1;
                }
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this PdfFormField is ReadOnly.
        /// </summary>
        public bool ReadOnly
        {
            get
            {
                return internalField.IsReadOnly();
            }
            set
            {
                internalField.SetReadOnly(value);
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this PdfFormField is flatten. 
        /// Generally, form fields are not displayed when the PDF document reader is in Print mode. 
        /// If Flatten is enabled, the form field will be displayed also in the Print mode.
        /// </summary>
        public bool Flatten
        {
            get
            {
                // Flatten is stored through the node's AllowsSave flag, so reading or setting
                // Flatten reads or sets that flag.
                return internalField.GetAllowsSave();
            }
            set
            {
                internalField.SetAllowsSave(value);
            }
        }
        #endregion
    }
}
