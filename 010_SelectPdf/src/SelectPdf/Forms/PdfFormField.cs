/*
 * Wraps one internal form field together with the document context it belongs to, and exposes its
 * name, placement and settings as plain .NET values. Placement is not stored here:
 * DisplayRectangle and DisplayPage each build a fresh Widgets collection from the same context and
 * field and read its first widget. Most reads fall back to fixed values (null or empty for names,
 * RectangleF.Empty, -1) when no field or widget can be reached. The flatten flag lives on this
 * object, while name and read-only changes go to the internal field.
 */
using System.Diagnostics;
using System.Drawing;

namespace SelectPdf.Forms
{
    /// <summary>
    /// Class that contains a PDF form field
    /// </summary>
    public class PdfFormField
    {
        /// <summary>
        /// Backs the Flatten property and starts as false.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool fsFlatten = false;

        /// <summary>
        /// Internal PDF Document
        /// </summary>
        protected internal Context internalDoc;
        /// <summary>
        /// Internal form field
        /// </summary>
        protected internal InternalFormField internalField;

        /// <summary>
        /// Both arguments are stored as given with no checks; Name, FullName, DisplayRectangle and
        /// DisplayPage test internalField for null, so a null field gives their fallback values.
        /// </summary>
        internal PdfFormField(Context document, InternalFormField formField)
        {
            internalDoc = document;
            internalField = formField;
        }

        /// <summary>
        /// Gets or sets the form field name
        /// </summary>
        public string Name
        {
            get
            {                
                // Three outcomes: null when there is no internal field, the empty string when
                // xzm() gives null, otherwise the text of that value.
                if (internalField != null)
                {
                    TextValue name = internalField.xzm();
                    if (name != null)
                        return name.ToString();
                    return string.Empty;
                }
                return null;
            }
            set
            {
                if (internalField != null)
                {
                    internalField.xzk(value);
                }
            }
        }

        /// <summary>
        /// Gets the form field full name
        /// </summary>
        public string FullName
        {
            get
            {
                // Reads the same xzm() value as Name, but gives the empty string rather than null
                // when there is no internal field.
                if (internalField != null)
                {
                    TextValue fullName = internalField.xzm();
                    string result = fullName != null ? fullName.ToString() : string.Empty;
                    return result;
                }
                return string.Empty;
            }
        }

        /// <summary>
        /// Get the field display rectangle
        /// </summary>
        public RectangleF DisplayRectangle
        {
            get
            {
                if (internalField != null)
                {
                    // Any exception while building or reading the widgets is caught and reported
                    // as RectangleF.Empty, the same value used when the field has no widgets.
                    try
                    {
                        PdfFormFieldWidgetsCollection widgets = this.Widgets;
                        if (widgets != null && widgets.Count > 0)
                        {
                            RectangleF displayRectangle = widgets[0].DisplayRectangle;
                            return displayRectangle;
                        }
                        else
                        {
                            return RectangleF.Empty;
                        }
                    }
                    catch
                    {
                        return RectangleF.Empty;
                    }
                }

                return RectangleF.Empty;
            }
        }

        /// <summary>
        /// Get the field widgeds collection
        /// </summary>
        public PdfFormFieldWidgetsCollection Widgets
        {
            get
            {
                // A new collection is built from the stored context and field on every read;
                // nothing is cached.
                PdfFormFieldWidgetsCollection result = new PdfFormFieldWidgetsCollection(this.internalDoc, this.internalField);
                return result;
            }
        }

        /// <summary>
        /// Get the field display page(does not take into consideration the field multiple widget)
        /// </summary>
        public int DisplayPage
        {
            get
            {
                if (internalField != null)
                {
                    // -1 stands for no field, no widgets or a caught exception, so callers must
                    // check for it before using the result as a page index.
                    try
                    {
                        PdfFormFieldWidgetsCollection widgets = this.Widgets;
                        if (widgets != null && widgets.Count > 0)
                        {
                            int displayPage = widgets[0].DisplayPage;
                            return displayPage;
                        }
                        else
                        {
                            return -1;
                        }
                    }
                    catch
                    {
                        return -1;
                    }
                }

                return -1;
            }
        }

        /// <summary>
        /// Gets or sets the ReadOnly status of the form field
        /// </summary>
        public bool ReadOnly
        {
            get
            {
                // There is no null check here, so this read needs a non-null internalField.
                bool result = this.internalField.yai();
                return result;
            }
            set
            {
                InternalFormField updatedField = this.internalField.fnm(value);
            }
        }

        /// <summary>
        /// Gets or sets if the field should be flattened when filling the form
        /// </summary>
        public bool Flatten
        {
            get
            {
                bool result = this.fsFlatten;
                return result;
            }
            // The flag is stored on this wrapper; nothing here passes it to internalField.
            set
            {
                this.fsFlatten = value;
            }
        }
    }
}
