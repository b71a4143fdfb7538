/*
 * Reads and replaces the action a viewer runs when the document opens. It maps between the public
 * PdfAction types and the native item reached through usd().kmx() on the document's aubs member.
 * Reading checks which interface the stored item implements to decide which action class to
 * rebuild. Writing unwraps the action object back to its native field.
 */
using System;
using System.Diagnostics;

namespace SelectPdf
{
    /// <summary>
    /// Class that sets the open action of the PDF document.
    /// </summary>
    public class PdfDocumentOpenAction
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        PdfDocument document;

        internal PdfDocumentOpenAction(PdfDocument pdfDocument)
        {
            if (pdfDocument == null)
            {
                throw new PdfDocumentException(
MessageCatalog.Decode(-75923223));
            }

            this.document = pdfDocument;
        }

        /// <summary>
        /// Gets or sets the open action.
        /// </summary>
        public PdfAction Action
        {
            get
            {
                try
                {
                    // A missing stored action comes back as null. The ITypedItem test runs before
                    // the IIdentifiedItem test, so an item implementing both comes back as a GoTo
                    // action, and any other item yields null. Any exception in this block,
                    // including one from CreateFromNative, is replaced by a PdfDocumentException
                    // that does not carry the original.
                    if (document.aubs.usd().kmx() == null)
                    {
                        return null;
                    }
                    if (document.aubs.usd().kmx() is ITypedItem)
                    {
                        return PdfActionGoTo.CreateFromNative(document.aubs.usd().kmx() as ITypedItem);
                    }
                    if (document.aubs.usd().kmx() is IIdentifiedItem)
                    {
                        return PdfActionJavaScript.CreateFromNative(document.aubs.usd().kmx() as IIdentifiedItem);
                    }
                    return null;
                }
                catch
                {
                    throw new PdfDocumentException(
MessageCatalog.Decode(-75923292));
                }
            }
            set
            {
                // A null action is refused rather than clearing the open action. A PdfAction of
                // any type other than the two checked below is accepted but changes nothing.
                if (value == null)
                {
                    throw new PdfDocumentException(
MessageCatalog.Decode(-75923351));
                }

                if (value is PdfActionGoTo)
                {
                    document.aubs.usd().kmx((value as
                        PdfActionGoTo).atzy);
                }
                else if (value is PdfActionJavaScript)
                {
                    document.aubs.usd().kmx((value as
                        PdfActionJavaScript).auab);
                }
            }
        }
    }
}
