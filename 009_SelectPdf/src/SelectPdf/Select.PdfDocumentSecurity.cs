/*
 * Wraps the document's protection settings: permission flags plus the owner and user passwords.
 * Each one is read and written through the object returned by GetAcroForm on the document's aubs
 * member. Nothing is cached here, so every property call reaches that object again. Creating the
 * wrapper also writes to that object, so simply obtaining an instance changes the document's
 * security setup before any property is touched.
 */
using System.Diagnostics;

namespace SelectPdf
{
    /// <summary>
    /// Class that contains document security options.
    /// </summary>
    public class PdfDocumentSecurity
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private PdfDocument document;

        /// <summary>
        /// Library-internal. A null document is rejected with a catalog message before the field is
        /// assigned.
        /// </summary>
        internal PdfDocumentSecurity(PdfDocument pdfDocument)
        {
            if (pdfDocument == null)
            {
                throw new PdfDocumentException(
MessageCatalog.Decode(-75923442));
            }

            this.document = pdfDocument;
            // Runs on every construction and passes ContentType.Key128Bit to the form object
            // before any permission or password is assigned, so later settings are made on top of
            // it. Creating a second wrapper for the same document repeats this call.
            document.aubs.GetAcroForm().__naaef982d641ba4520f3d7610(ContentType.Key128Bit);
        }

        /// <summary>
        /// Gets or sets a value indicating whether the document can be assembled.
        /// </summary>
        public bool CanAssembleDocument
        {
            // Each permission is a plain bool passed to and from the form object. This class adds
            // no checks or defaults of its own.
            get { return document.aubs.GetAcroForm().__naa09310f4a2ceed913ab8ccf(); }
            set { document.aubs.GetAcroForm().__n5218ea5f0903677ea017d7ac(value); }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the document can be copied.
        /// </summary>
        public bool CanCopyContent
        {
            get { return document.aubs.GetAcroForm().__n7bc181ba8341e9dbdd195c3c(); }
            set { document.aubs.GetAcroForm().__nf8691da48d78618774f95e17(value); }
        }

        /// <summary>
        /// Gets or sets a value indicating whether content can be extracted for accessibility.
        /// </summary>
        public bool CanAccessibilityCopyContent
        {
            get { return document.aubs.GetAcroForm().__n5218ea5f0903677ea017d7ac(); }
            set { document.aubs.GetAcroForm().__nf1156a14b996ca5145d50960(value); }
        }

        /// <summary>
        /// Gets or sets a value indicating whether annotations can be added/modified in the document.
        /// </summary>
        public bool CanEditAnnotations
        {
            get { return document.aubs.GetAcroForm().__n8ad27cbd7720d3896f8ea2d5(); }
            set { document.aubs.GetAcroForm().__naaef982d641ba4520f3d7610(value); }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the document content can be modified.
        /// </summary>
        public bool CanEditContent
        {
            get { return document.aubs.GetAcroForm().__nf8691da48d78618774f95e17(); }
            set { document.aubs.GetAcroForm().__nbad961aa3e5277a5beabcf10(value); }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the form fields can be filled in the document.
        /// </summary>
        public bool CanFillFormFields
        {
            get { return document.aubs.GetAcroForm().__n8e1ec88c7a35088a7d375235(); }
            set { document.aubs.GetAcroForm().__n7bc181ba8341e9dbdd195c3c(value); }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the document can be printed.
        /// </summary>
        public bool CanPrint
        {
            get { return document.aubs.GetAcroForm().__nf1156a14b996ca5145d50960(); }
            set { document.aubs.GetAcroForm().__n8ad27cbd7720d3896f8ea2d5(value); }
        }

        /// <summary>
        /// Gets or sets the owner password.
        /// </summary>
        public string OwnerPassword
        {
            // Both passwords pass straight through as strings with no checks here. Null or empty
            // values reach the form object unchanged.
            get { return document.aubs.GetAcroForm().__naaef982d641ba4520f3d7610(); }
            set { document.aubs.GetAcroForm().__naaef982d641ba4520f3d7610(value); }
        }

        /// <summary>
        /// Gets or sets the user password.
        /// </summary>
        public string UserPassword
        {
            get { return document.aubs.GetAcroForm().__nbad961aa3e5277a5beabcf10(); }
            set { document.aubs.GetAcroForm().__nbad961aa3e5277a5beabcf10(value); }
        }
    }
}
