/*
 * Holds the permission flags, key size and passwords for encrypting a document, and
 * NeedsEncryption reports whether they differ from the defaults set here. Every permission starts
 * true, the key size starts at 128-bit and both passwords start empty; that combination alone
 * needs no encryption. The properties are plain stores with no validation, so any string,
 * including null, is accepted as a password.
 */
namespace SelectPdf
{
    /// <summary>
    /// PdfSecurityOptions class defines the security options used for encrypting a PDF document.
    /// </summary>
    public class PdfSecurityOptions
    {
        /// <summary>
        /// Each permission starts true; setting any of them to false makes NeedsEncryption return
        /// true.
        /// </summary>
        private bool canAssembleDocument = true;
        private bool canCopyContent = true;
        private bool canAccessibilityCopyContent = true;
        private bool canEditAnnotations = true;
        private bool canEditContent = true;
        private bool canFillFormFields = true;
        private bool canPrint = true;
        /// <summary>
        /// Compared in NeedsEncryption against this 128-bit default, and any other value forces
        /// encryption.
        /// </summary>
        private PdfEncryptionKeySize keySize = PdfEncryptionKeySize.EncryptKey128Bit;
        /// <summary>
        /// Both passwords default to empty strings, not null. NeedsEncryption treats null the same
        /// as a non-empty password, meaning encryption is needed.
        /// </summary>
        private string ownerPassword = string.Empty;
        private string userPassword = string.Empty;

        public PdfSecurityOptions()
        {
        }

        /// <summary>
        /// Gets or sets whether the document can be assembled.
        /// </summary>
        public bool CanAssembleDocument
        {
            get
            {
                return canAssembleDocument;
            }
            set
            {
                canAssembleDocument = value;
            }
        }

        /// <summary>
        /// Gets or sets whether the document content can be copied.
        /// </summary>
        public bool CanCopyContent
        {
            get
            {
                return canCopyContent;
            }
            set
            {
                canCopyContent = value;
            }
        }

        /// <summary>
        /// Gets or sets whether the document content can be accessibility copied.
        /// </summary>
        public bool CanAccessibilityCopyContent
        {
            get
            {
                return canAccessibilityCopyContent;
            }
            set
            {
                canAccessibilityCopyContent = value;
            }
        }

        /// <summary>
        /// Gets or sets whether the document annotations can be edited.
        /// </summary>
        public bool CanEditAnnotations
        {
            get
            {
                return canEditAnnotations;
            }
            set
            {
                canEditAnnotations = value;
            }
        }

        /// <summary>
        /// Gets or sets whether the document content can be edited.
        /// </summary>
        public bool CanEditContent
        {
            get
            {
                return canEditContent;
            }
            set
            {
                canEditContent = value;
            }
        }

        /// <summary>
        /// Gets or sets whether the document form fields can be filled.
        /// </summary>
        public bool CanFillFormFields
        {
            get
            {
                return canFillFormFields;
            }
            set
            {
                canFillFormFields = value;
            }
        }

        /// <summary>
        /// Gets or sets whether the document can be printed.
        /// </summary>
        public bool CanPrint
        {
            get
            {
                return canPrint;
            }
            set
            {
                canPrint = value;
            }
        }

        /// <summary>
        /// Gets or sets the user-defined string that contains the owner password. The owner password will be known only to you and will “unlock” the document. The owner of the document is allowed to open the document and change any setting of a PDF document. If this password is not set (it is an empty string), the property may be undefined.
        /// </summary>
        public string OwnerPassword
        {
            get
            {
                return ownerPassword;
            }
            set
            {
                ownerPassword = value;
            }
        }

        /// <summary>
        /// Gets or sets the user-defined string that contains the user password. Set this password if you want the user of the document to know the password in order to open the document. The user password cannot be empty in a PDF document protection and must be different from the owner password.
        /// </summary>
        public string UserPassword
        {
            get
            {
                return userPassword;
            }
            set
            {
                userPassword = value;
            }
        }

        #region internal

        /// <summary>
        /// Returns false only when every setting still holds its default. For example, a fresh
        /// object returns false, while setting CanPrint to false, UserPassword to "a" (Length 1) or
        /// OwnerPassword to null makes it return true.
        /// </summary>
        internal bool NeedsEncryption()
        {
            // The first three checks return early; they give the same answer the combined test
            // below would give for those flags.
            if (!canAssembleDocument)
            {
                return true;
            }
            if (!canCopyContent)
            {
                return true;
            }
            if (!canAccessibilityCopyContent)
            {
                return true;
            }
            // Each null check comes before its Length test, so a null password skips the test
            // without throwing and falls through to return true. Length <= 0 holds only for an
            // empty string.
            if (canEditAnnotations && canEditContent && canFillFormFields && canPrint && keySize == PdfEncryptionKeySize.EncryptKey128Bit && ownerPassword != null && ownerPassword.Length <= 0 && userPassword != null && userPassword.Length <= 0)
            {
                return false;
            }
            return true;
        }
        #endregion
    }
}
