/*
 * Reads and replaces the action a PDF document runs when it is opened. It translates between the
 * engine's native open-action object and the library's PdfAction types. Only go-to destinations
 * and JavaScript actions are mapped, in either direction.
 */
namespace SelectPdf
{
    using System;
    using System.Diagnostics;

    public class PdfDocumentOpenAction
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private PdfDocument document;

        internal PdfDocumentOpenAction(PdfDocument document)
        {
            if (document == null)
            {
                throw new PdfDocumentException(ResourceStrings.msu(-1997784073));
            }
            this.document = document;
        }

        public PdfAction Action
        {
            get
            {
                try
                {
                    if (this.document.Engine.owi().lcj() == null)
                    {
                        return null;
                    }
                    // An IViewHolder becomes a go-to action, an INameHolder becomes a JavaScript
                    // action, and anything else yields null. The view test runs first, so an
                    // object implementing both interfaces maps to a go-to action.
                    if (this.document.Engine.owi().lcj() is IViewHolder)
                    {
                        return PdfActionGoTo.FromNativeDestination(this.document.Engine.owi().lcj() as IViewHolder);
                    }
                    if (this.document.Engine.owi().lcj() is INameHolder)
                    {
                        return PdfActionJavaScript.FromNativeScript(this.document.Engine.owi().lcj() as INameHolder);
                    }
                    return null;
                }
                catch
                {
                    // Any failure while reading, including one inside the conversions, is replaced
                    // by a document exception that does not carry the original message.
                    throw new PdfDocumentException(ResourceStrings.msu(-1997784190));
                }
            }
            set
            {
                // Null is refused rather than used to clear the open action.
                if (value == null)
                {
                    throw new PdfDocumentException(ResourceStrings.msu(-1997783945));
                }
                // Only the wrapped native object is handed to the engine. Any other PdfAction
                // subtype passes both checks and is ignored without error.
                if (value is PdfActionGoTo)
                {
                    this.document.Engine.owi().lcj((IDocumentProvider)(value as PdfActionGoTo).nativeDestination);
                }
                else if (value is PdfActionJavaScript)
                {
                    this.document.Engine.owi().lcj((IDocumentProvider)(value as PdfActionJavaScript).nativeScript);
                }
            }
        }
    }
}
