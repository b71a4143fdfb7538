/*
 * Builds the list of display widgets for one form field by walking the children of the field node.
 * For each child it selects it on the node, reads its bounds, shifts them by the crop box origin
 * of the resolved page element, and searches the document's pages for the one the child resolves
 * to. An error in either step is swallowed, which leaves RectangleF.Empty or a page index of -1
 * for that widget. Either null argument gives an empty collection.
 */
using System.Drawing;
using System.Collections.ObjectModel;

namespace SelectPdf
{
    /// <summary>
    /// A helper class that represents a collection of PdfFormFieldWidget objects
    /// </summary>
    public class PdfFormFieldWidgetsCollection : Collection<PdfFormFieldWidget>
    {
        internal PdfFormFieldWidgetsCollection(global::PdfDocument3 pdf, global::DocumentNode2 obj)
        {
            if (pdf != null && obj != null)
            {
                for (int i = 0; i < obj.CountChildren(); i++)
                {
                    // select widget
                    obj.SetPosition(i);
                    RectangleF rect = RectangleF.Empty;
                    try
                    {
                        rect = (obj as global::PdfAnnotation).Bounds;

                        // add parent's coordinates if exists
                        global::PageElement pageWidget = obj.ResolveDefinition() as global::PageElement;
                        // Shifts the bounds by the crop box origin, for example bounds at X 10 on
                        // a page whose crop box starts at X 20 give X 30; an empty crop box leaves
                        // them unchanged.
                        if (!pageWidget.GetCropBox().IsEmpty)
                        {
                            rect.X += pageWidget.GetCropBox().X;
                            rect.Y += pageWidget.GetCropBox().Y;
                        }
                    }
                    catch { }

                    // get display page index
                    int displayPageIndex = -1;
                    try
                    {
                        for (int k = 0; k < pdf.GetPages().GetPageCount(); k++)
                        {
                            global::DocumentCanvas p = pdf.GetPages()[k];
                            // Compares references, and the loop never stops early, so if several
                            // pages matched, the last index wins.
                            if ((object)obj.ResolveDefinition() == (object)p)
                                displayPageIndex = k;
                        }
                    }
                    catch { }

                    // add
                    this.Add(new PdfFormFieldWidget(rect, displayPageIndex));
                }

                // reset widget
                obj.SetPosition(0);
            }
        }
    }
}
