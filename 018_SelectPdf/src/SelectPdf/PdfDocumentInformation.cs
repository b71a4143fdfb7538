/*
 * Exposes a PDF document's metadata fields as read-write properties that pass straight through to
 * objects returned by the document's engine. Nothing is stored here, so every get or set reaches
 * the engine at once. A non-null document is required, and the producer value is reachable only
 * from inside the library.
 */
namespace SelectPdf
{
    using System;
    using System.Diagnostics;

    public class PdfDocumentInformation
    {
        /// <summary>
        /// The only state this wrapper holds; since the constructor rejects null, it is never null
        /// afterwards.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private PdfDocument document;

        internal PdfDocumentInformation(PdfDocument document)
        {
            // A null document fails here with a document exception, so the properties need no null
            // handling of their own.
            if (document == null)
            {
                throw new PdfDocumentException(ResourceStrings.msu(-1997784260));
            }
            this.document = document;
        }

        /// <summary>
        /// Language goes through oxl(), while the other metadata fields go through oxh().
        /// </summary>
        public string Language
        {
            get
            {
                return this.document.Engine.oxl().dpn();
            }
            set
            {
                this.document.Engine.oxl().dpm(value);
            }
        }

        public string Title
        {
            get
            {
                return this.document.Engine.oxh().__n89884bb3b6b8d3a37bf48b8d();
            }
            set
            {
                this.document.Engine.oxh().__n89884bb3b6b8d3a37bf48b8d(value);
            }
        }

        public string Author
        {
            get
            {
                return this.document.Engine.oxh().__n0ce803bca51e6b29970baf31();
            }
            set
            {
                this.document.Engine.oxh().__n0ce803bca51e6b29970baf31(value);
            }
        }

        public string Subject
        {
            get
            {
                return this.document.Engine.oxh().__nb6ae05da14cf50215ce3a7c8();
            }
            set
            {
                this.document.Engine.oxh().__nb6ae05da14cf50215ce3a7c8(value);
            }
        }

        public string Keywords
        {
            get
            {
                return this.document.Engine.oxh().__ne871a87c2bbe7ff452aa66cd();
            }
            set
            {
                this.document.Engine.oxh().__ne871a87c2bbe7ff452aa66cd(value);
            }
        }

        internal string GetProducer()
        {
            return this.document.Engine.oxh().__n0276e75da2bbd38ea85622c7();
        }

        /// <summary>
        /// Any exception from the engine is caught and discarded, so callers get no error when
        /// setting the producer fails.
        /// </summary>
        internal void SetProducer(string value)
        {
            try
            {
                this.document.Engine.oxh().__n0276e75da2bbd38ea85622c7(value);
            }
            catch
            {
            }
        }

        public DateTime CreationDate
        {
            get
            {
                return this.document.Engine.oxh().__nfe65df94e1941237a825e03f();
            }
            set
            {
                this.document.Engine.oxh().__n89884bb3b6b8d3a37bf48b8d(value);
            }
        }
    }
}
