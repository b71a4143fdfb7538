/*
 * Holds security choices as plain fields that are not linked to any document. Each property only
 * stores or returns its value, and no value is checked when it is set. The defaults allow every
 * action, use a 128-bit key and have empty passwords. IsValidConfiguration holds the only logic:
 * it reports whether the options differ from that all-default state with an empty user password.
 */
namespace SelectPdf
{
    /// <summary>
    /// The class contains security options
    /// It is used when saving/rendering a PDF file
    /// </summary>
    public class PdfSecurityOptions
    {
        // can assemble document
        private bool canAssembleDocument = true;
        // can copy content
        private bool canCopyContent = true;
        // can extract for accessibility
        private bool canAccessibilityCopyContent = true;
        // can edit annotations
        private bool canEditAnnotations = true;
        // can edit content
        private bool canEditContent = true;
        // can fill form fields
        private bool canFillFormFields = true;
        // can print
        private bool canPrint = true;
        // encryption key size
        private PdfEncryptionKeySize encryptionKeySize = PdfEncryptionKeySize.EncryptKey128Bit;
        // owner password
        private string ownerPassword = string.Empty;
        // user password
        private string userPassword = string.Empty;

        /// <summary>
        /// Constructs the manager
        /// </summary>
		public PdfSecurityOptions()
		{
		}

        /// <summary>
        /// Get or set can assemble document option; if this option has been disabled, operations such as inserting, deleting, and rotating pages should not be permitted; default = true;
        /// </summary>
        public bool CanAssembleDocument
        {
            get
            {
                return this.canAssembleDocument;
            }
            set
            {
                // Stored as given; this class ties no permission to any other.
                this.canAssembleDocument = value;
            }
        }

        /// <summary>
        /// Get or set can copy content option; Default = true;
        /// </summary>
        public bool CanCopyContent
        {
            get
            {
                return this.canCopyContent;
            }
            set
            {
                this.canCopyContent = value;
            }
        }

        /// <summary>
        /// Get or set can extract for accessibility option; Default = true;
        /// </summary>
        public bool CanAccessibilityCopyContent
        {
            get
            {
                return this.canAccessibilityCopyContent;
            }
            set
            {
                this.canAccessibilityCopyContent = value;
            }
        }

        /// <summary>
        /// Get or set can edit annotations option; Default = true;
        /// </summary>
        public bool CanEditAnnotations
        {
            get
            {
                return this.canEditAnnotations;
            }
            set
            {
                this.canEditAnnotations = value;
            }
        }

        /// <summary>
        /// Get or set can edit content option; Default = true;
        /// </summary>
        public bool CanEditContent
        {
            get
            {
                return this.canEditContent;
            }
            set
            {
                this.canEditContent = value;
            }
        }

        /// <summary>
        /// Get or set can fill form fields option; Default = true;
        /// </summary>
        public bool CanFillFormFields
        {
            get
            {
                return this.canFillFormFields;
            }
            set
            {
                // Kept separately from canEditAnnotations; this class enforces no rule between the
                // two.
                this.canFillFormFields = value;
            }
        }

        /// <summary>
        /// Get or set can print option; Default = true;
        /// </summary>
        public bool CanPrint
        {
            get
            {
                return this.canPrint;
            }
            set
            {
                this.canPrint = value;
            }
        }

        /// <summary>
        /// Get or set the owner password
        /// </summary>
        public string OwnerPassword
        {
            get
            {
                return this.ownerPassword;
            }
            set
            {
                // A null value is stored as given, and IsValidConfiguration then returns true
                // because its null test fails.
                this.ownerPassword = value;
            }
        }

        /// <summary>
        /// Get or set the user password
        /// An empty password means that the document can be opened without entering a password
        /// </summary>
        public string UserPassword
        {
            get
            {
                return this.userPassword;
            }
            set
            {
                // An empty string is the default. Together with all the other defaults, it makes
                // IsValidConfiguration return false.
                this.userPassword = value;
            }
        }

        /// <summary>
        /// Returns false only when every permission is true, the key size is 128 bits, the owner
        /// password is empty and the user password is empty. Any changed option, or a null
        /// password, gives true.
        /// </summary>
        internal bool IsValidConfiguration()
        {
            if (this.canAssembleDocument && this.canCopyContent && this.canAccessibilityCopyContent && this.canEditAnnotations && this.canEditContent && this.canFillFormFields && this.canPrint && this.encryptionKeySize == PdfEncryptionKeySize.EncryptKey128Bit && this.ownerPassword != null && this.ownerPassword.Length <= 0 && this.userPassword != null)
            {
                // Example: all defaults with UserPassword set to "abc" return true here because
                // its length is 3. With an empty UserPassword the result is false.
                return this.userPassword.Length > 0;
            }
            // Reached when any permission is off, the key size differs, the owner password is not
            // empty, or either password is null.
            return true;
        }
    }
}
