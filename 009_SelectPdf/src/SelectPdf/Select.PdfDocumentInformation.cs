/*
 * Exposes a document's descriptive metadata as properties that read and write straight through to
 * the underlying document and keep no copies of their own. Language goes to the object returned by
 * GetTrailer. Title, author, subject, keywords, producer and creation date go to the object
 * returned by GetDocumentInfo. Both objects are fetched again through the document's aubs member
 * on every access, so each read reflects the document's current state.
 */
using System;
using System.Diagnostics;

namespace SelectPdf
{
    /// <summary>
    /// Class that contains PDF document information.
    /// </summary>
    public class PdfDocumentInformation
    {
        /// <summary>
        /// Assigned once in the constructor and never null afterwards, because the constructor
        /// rejects null.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private PdfDocument document;

        /// <summary>
        /// Only library code can create this wrapper. A null document is refused here with a
        /// catalog message, so every property can assume the field is set.
        /// </summary>
        internal PdfDocumentInformation(PdfDocument pdfDocument)
        {
            if (pdfDocument == null)
            {
                throw new PdfDocumentException(
MessageCatalog.Decode(-75922670));
            }

            this.document = pdfDocument;
        }

        /// <summary>
        /// Gets or sets the natural language.
        /// </summary>
        public string Language
        {
            get { return document.aubs.GetTrailer().Language(); }
            set { document.aubs.GetTrailer().Language(value); }
        }

        /// <summary>
        /// Gets or sets the title.
        /// </summary>
        public string Title
        {
            get { return document.aubs.GetDocumentInfo().__n41bc0c83131cf59ed311d0e1(); }
            set { document.aubs.GetDocumentInfo().__n41bc0c83131cf59ed311d0e1(value); }
        }

        /// <summary>
        /// Gets or sets the author.
        /// </summary>
        public string Author
        {
            get { return document.aubs.GetDocumentInfo().__n64354bf31ad5064fb6c5b089(); }
            set { document.aubs.GetDocumentInfo().__n64354bf31ad5064fb6c5b089(value); }
        }

        /// <summary>
        /// Gets or sets the subject.
        /// </summary>
        public string Subject
        {
            get { return document.aubs.GetDocumentInfo().__nba068bb515aa010a79ab1c37(); }
            set { document.aubs.GetDocumentInfo().__nba068bb515aa010a79ab1c37(value); }
        }

        /// <summary>
        /// Gets or sets the keywords.
        /// </summary>
        public string Keywords
        {
            get { return document.aubs.GetDocumentInfo().__n0808b82d066445224e33d01e(); }
            set { document.aubs.GetDocumentInfo().__n0808b82d066445224e33d01e(value); }
        }

        internal string Producer()
        {
            return document.aubs.GetDocumentInfo().__ncb2977337563dc3a751770a4();
        }

        /// <summary>
        /// Producer is internal and split into a getter method and a setter method. Any exception
        /// raised while storing the value is caught and discarded, so the caller gets no error when
        /// the write fails.
        /// </summary>
        internal void Producer(string value)
        {
            try
            {
                document.aubs.GetDocumentInfo().__ncb2977337563dc3a751770a4(value);
            }
            catch { }
        }

        /// <summary>
        /// Gets or sets the creation date.
        /// </summary>
        public DateTime CreationDate
        {
            get { return document.aubs.GetDocumentInfo().__nb11f3e207ec29d19a932e38b(); }
            set { document.aubs.GetDocumentInfo().__n41bc0c83131cf59ed311d0e1(value); }
        }
    }
}
