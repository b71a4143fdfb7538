/*
 * Exposes a document's permission flags and its owner and user passwords as properties. Each one
 * forwards to the security object returned by owz() on the document's engine. Creating the wrapper
 * also sets the encryption key length to 128 bits on that object, so constructing it changes the
 * key length even if no permission or password is then set. No values are kept locally: every get
 * or set calls the engine.
 */
namespace SelectPdf
{
    using System.Diagnostics;

    public class PdfDocumentSecurity
    {
        /// <summary>
        /// The only state held here; it is set once in the constructor after the null check.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private PdfDocument document;

        internal PdfDocumentSecurity(PdfDocument document)
        {
            if (document == null)
            {
                throw new PdfDocumentException(ResourceStrings.msu(-1997784024));
            }
            this.document = document;
            // This runs only after the null check has passed, so document is known to be non-null
            // here.
            document.Engine.owz().__nd87e610e39572aab2d5cdb11(EncryptionKeyBits.Key128Bit);
        }

        /// <summary>
        /// Each permission is a bool read from or written to the engine on every access; none is
        /// cached here.
        /// </summary>
        public bool CanAssembleDocument
        {
            get
            {
                return this.document.Engine.owz().__n9a031d5d2dcdaed072d2d329();
            }
            set
            {
                this.document.Engine.owz().__ne33003fd45dde9443b35541c(value);
            }
        }

        public bool CanCopyContent
        {
            get
            {
                return this.document.Engine.owz().__n6fe20c246944999ee506fee1();
            }
            set
            {
                this.document.Engine.owz().__nc8c1b7525412a1b8f37ff35b(value);
            }
        }

        public bool CanAccessibilityCopyContent
        {
            get
            {
                return this.document.Engine.owz().__ne33003fd45dde9443b35541c();
            }
            set
            {
                this.document.Engine.owz().__n6234de835eb5d01ac82b3fb1(value);
            }
        }

        public bool CanEditAnnotations
        {
            get
            {
                return this.document.Engine.owz().__n88399b2ed7543c4baf0ff4e6();
            }
            set
            {
                this.document.Engine.owz().__nd87e610e39572aab2d5cdb11(value);
            }
        }

        public bool CanEditContent
        {
            get
            {
                return this.document.Engine.owz().__nc8c1b7525412a1b8f37ff35b();
            }
            set
            {
                this.document.Engine.owz().__nf0e2155eb6625d8a7ae97016(value);
            }
        }

        public bool CanFillFormFields
        {
            get
            {
                return this.document.Engine.owz().__n3fe126a48898c4ccf234316b();
            }
            set
            {
                this.document.Engine.owz().__n6fe20c246944999ee506fee1(value);
            }
        }

        public bool CanPrint
        {
            get
            {
                return this.document.Engine.owz().__n6234de835eb5d01ac82b3fb1();
            }
            set
            {
                this.document.Engine.owz().__n88399b2ed7543c4baf0ff4e6(value);
            }
        }

        /// <summary>
        /// Both accessors use __nd87e610e39572aab2d5cdb11 with a string. The constructor calls a
        /// member of the same name with an EncryptionKeyBits value, so C# picks the overload by
        /// argument type.
        /// </summary>
        public string OwnerPassword
        {
            get
            {
                return this.document.Engine.owz().__nd87e610e39572aab2d5cdb11();
            }
            set
            {
                this.document.Engine.owz().__nd87e610e39572aab2d5cdb11(value);
            }
        }

        /// <summary>
        /// The getter reads and the setter writes through the same engine member,
        /// __nf0e2155eb6625d8a7ae97016.
        /// </summary>
        public string UserPassword
        {
            get
            {
                return this.document.Engine.owz().__nf0e2155eb6625d8a7ae97016();
            }
            set
            {
                this.document.Engine.owz().__nf0e2155eb6625d8a7ae97016(value);
            }
        }
    }
}
