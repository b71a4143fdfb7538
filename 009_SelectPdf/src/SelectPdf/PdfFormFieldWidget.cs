/*
 * Records where one appearance of a form field is drawn: a rectangle and a zero-based page index.
 * Both are fixed at construction and exposed read-only. Instances are built internally by
 * PdfFormFieldWidgetsCollection, which computes both values for each widget of a field.
 */
using System.Drawing;
using System.Diagnostics;

namespace SelectPdf
{
    /// <summary>
    /// A helper class that represents the form field's widget. This class is an helper for PdfFormField.
    /// </summary>
    public class PdfFormFieldWidget
    {
        /// <summary>
        /// Internal RectangleF
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private RectangleF internalRect = RectangleF.Empty;

        /// <summary>
        /// Internal page index of the widget
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private int internalPageIndex = -1;

        /// <summary>
        /// Values are stored exactly as given; the widgets collection passes RectangleF.Empty and
        /// -1 when it could not work them out.
        /// </summary>
        internal PdfFormFieldWidget(RectangleF rect, int pageIndex)
        {
            this.internalRect = rect;
            this.internalPageIndex = pageIndex;
        }

        /// <summary>
        /// The rectangle that specifies the location of the widget in default UI on the page, not the actual object dictionary
        /// </summary>
        public RectangleF DisplayRectangle
        {
            get { return this.internalRect; }
        }

        /// <summary>
        /// The index of the page on which the field is displayed, not the actual page on which object dictionary is stored
        /// </summary>
        public int DisplayPage
        {
            // -1 means that no page of the document matched this widget.
            get { return this.internalPageIndex; }
        }
    }
}
