/*
 * Base type for elements drawn onto a PdfCanvas. Subclasses supply Render, which draws and returns
 * where drawing ended; the other internal members only store a position, label, description and
 * hidden flag for library code to read.
 */
namespace SelectPdf
{
    /// <summary>
    /// PdfPageElement element defines an element added to a PDF page.
    /// </summary>
    public abstract class PdfPageElement
    {
        /// <summary>
        /// Nullable, so an unset position (null) can be told apart from any value that has been
        /// set.
        /// </summary>
        private NativeElementPosition? position;
        private string label;
        private string description;
        private bool hidden;

        #region internal

        /// <summary>
        /// PdfTemplate.Add calls this with the template as the canvas and returns the result
        /// unchanged.
        /// </summary>
        internal abstract PdfRenderingResult Render(PdfCanvas canvas);

        /// <summary>
        /// By default no canvas is needed; subclasses override this to ask for one.
        /// </summary>
        internal virtual bool NeedsCanvas()
        {
            return false;
        }

        internal virtual bool IsPrintable()
        {
            return true;
        }

        internal NativeElementPosition? GetPosition()
        {
            return position;
        }

        internal void SetPosition(NativeElementPosition? value)
        {
            position = value;
        }

        internal string GetLabel()
        {
            return label;
        }

        internal void SetLabel(string value)
        {
            label = value;
        }

        internal string GetDescription()
        {
            return description;
        }

        internal void SetDescription(string value)
        {
            description = value;
        }

        internal bool IsHidden()
        {
            return hidden;
        }

        internal void SetHidden(bool value)
        {
            hidden = value;
        }
        #endregion
    }
}
