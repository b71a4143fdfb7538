/*
 * Applies signing, encryption and permission settings to the document held in internalDoc, which
 * must be set before any member is used. The Sign overloads each forward to the next one, filling
 * in empty strings, page 0, an empty rectangle and no time stamp authority, so all signing runs in
 * the last overload. The key size, algorithm, password and permission properties keep no state
 * here. They read and write straight through to the document's security settings object.
 * EncryptionKeySize and EncryptionAlgorithm call each other's setters to keep the pair consistent.
 * Each permission property switches one bit of a permission flags value that they all share.
 */
namespace SelectPdf
{
    using System.Drawing;
    using System.Runtime.CompilerServices;
    using System;

    /// <summary>
    /// The class manages the security of the PDF document
    /// </summary>
    public class PdfSecurityManager : PdfManager
    {
        /// <summary>
        /// Constructs the manager
        /// </summary>
        public PdfSecurityManager()
        {
            // set the internal type
            internalManagerType = PdfInternalManagerType.SecurityManager;
        }

        /// <summary>
        /// Sign the document with a certificate
        /// </summary>
        /// <param name="certificateFileName">The certificate file name (.pfx file extension)</param>
        /// <param name="certificatePassword">The password of the certificate file</param>
        public void Sign(string certificateFileName, string certificatePassword)
        {
            // get invisible signature
            Sign(certificateFileName, certificatePassword, string.Empty, string.Empty, string.Empty, string.Empty, 0, RectangleF.Empty);
        }

        /// <summary>
        /// Sign the document with a certificate
        /// </summary>
        /// <param name="certificateFileName">The certificate file name (.pfx file extension)</param>
        /// <param name="certificatePassword">The password of the certificate file</param>
        /// <param name="signatureName">The signature name</param>
        public void Sign(string certificateFileName, string certificatePassword, string signatureName)
        {
            // use the signatureName
            Sign(certificateFileName, certificatePassword, signatureName, string.Empty, string.Empty, string.Empty, 0, RectangleF.Empty);
        }

        /// <summary>
        /// Sign the document with a certificate
        /// </summary>
        /// <param name="certificateFileName">The certificate file name (.pfx file extension)</param>
        /// <param name="certificatePassword">The password of the certificate file</param>
        /// <param name="signatureName">The signature name</param>
        /// <param name="reason">The signature reason</param>
        /// <param name="location">The signature location</param>
        /// <param name="contactInfo">The signature contact info (E-Mail for example)</param>
        public void Sign(string certificateFileName, string certificatePassword, string signatureName, string reason, string location, string contactInfo)
        {
            // get invisible signature
            Sign(certificateFileName, certificatePassword, signatureName, reason, location, contactInfo, 0, RectangleF.Empty);
        }

        /// <summary>
        /// Sign the document with a certificate
        /// </summary>
        /// <param name="certificateFileName">The certificate file name (.pfx file extension)</param>
        /// <param name="certificatePassword">The password of the certificate file</param>
        /// <param name="signatureName">The signature name</param>
        /// <param name="reason">The signature reason</param>
        /// <param name="location">The signature location</param>
        /// <param name="contactInfo">The signature contact info (E-Mail for example)</param>
        /// <param name="pageIndex">The page index</param>
        /// <param name="bounds">The bounds of the signature</param>
        public void Sign(string certificateFileName, string certificatePassword, string signatureName, string reason, string location,
            string contactInfo, int pageIndex, RectangleF bounds)
        {
            // Passing null as the time stamp authority means the final overload never calls
            // SetRenderer, so the signature is built with no time stamp client.
            Sign(certificateFileName, certificatePassword, signatureName, reason, location,
                contactInfo, pageIndex, bounds, null);
        }

        /// <summary>
        /// Sign the document with a certificate
        /// </summary>
        /// <param name="certificateFileName">The certificate file name (.pfx file extension)</param>
        /// <param name="certificatePassword">The password of the certificate file</param>
        /// <param name="signatureName">The signature name</param>
        /// <param name="reason">The signature reason</param>
        /// <param name="location">The signature location</param>
        /// <param name="contactInfo">The signature contact info (E-Mail for example)</param>
        /// <param name="pageIndex">The page index</param>
        /// <param name="bounds">The bounds of the signature</param>
        /// <param name="timeStampAuthority">The time stamp authority</param>
        public void Sign(string certificateFileName, string certificatePassword, string signatureName, string reason, string location,
            string contactInfo, int pageIndex, RectangleF bounds, TimeStampAuthority timeStampAuthority)
        {
            // check if the document we perform the operation on is valid
            if (this.internalDoc == null)
            {
                // throw exception
                throw new PdfDocumentException(MessageCatalog.Decode(-75912776));
            }

            // check the page index
            if (pageIndex >= this.internalDoc.GetPdfaValidationCount())
            {
                // throw exception
                throw new PdfDocumentException(MessageCatalog.Decode(-75912864));
            }

            // get the page
            InternalPage page = null;
            // Only the upper bound of pageIndex is checked above, so a negative index reaches this
            // indexer. Any exception from the lookup is swallowed and shows up as a null page,
            // which the next check turns into a PdfDocumentException.
            try
            {
                // The as cast also gives null when the entry is not an InternalPage, so that case
                // ends in the same exception as a bad index.
                page = this.internalDoc.GetPages()[pageIndex] as InternalPage;
            }
            catch { }

            if (page == null)
            {
                // throw exception
                throw new PdfDocumentException(MessageCatalog.Decode(-75912916));
            }

            CertificateCredentials certificate = null;
            // Reading the certificate, building the signature and marking the document unsaved
            // share one try block. A wrong certificate password, a missing file or any builder
            // failure is therefore replaced by the same PdfDocumentException, and the original
            // exception is not kept as an inner exception.
            try
            {
                // read the certificate
                certificate = new CertificateCredentials(certificateFileName, certificatePassword);

                // create the signature
                SignatureBuilder signature = new SignatureBuilder(this.internalDoc, page, certificate, signatureName);
                // The shorter overloads pass RectangleF.Empty, which is handed to the builder
                // unchanged. pageIndex still chooses the page the signature is attached to.
                signature.SetBounds(bounds);
                signature.SetLocation(location);
                signature.SetReason(reason);
                signature.SetSignerName(contactInfo);
                if (timeStampAuthority != null)
                {
                    signature.SetRenderer(timeStampAuthority.GetClient());
                }

                // mark that the document was modified
                this.internalDoc.GetStatus().SetSaved(false);
            }
            catch (System.Exception)
            {
                // Raised for every failure from loading the certificate through updating the saved
                // status, so callers see one message whatever step failed.
                throw new PdfDocumentException(MessageCatalog.Decode(-75913514));
            }
        }

        /// <summary>
        /// Get or set the encryption key size
        /// </summary>
        public PdfEncryptionKeySize EncryptionKeySize
        {
            get
            {
                EncryptionKeyBits keyBits;
                // The getter maps the stored crypt filter back to the public enum, testing the
                // 40-bit value first and then the 128-bit value.
                keyBits = this.internalDoc.GetSecuritySettings().GetCryptFilter();
                if (keyBits == EncryptionKeyBits.Key40Bit)
                {
                    return PdfEncryptionKeySize.EncryptKey40Bit;
                }
                if (keyBits == EncryptionKeyBits.Key128Bit)
                {
                    return PdfEncryptionKeySize.EncryptKey128Bit;
                }
                // Fallback for every other filter value, including the Key256BitRevision6 that the
                // setter writes.
                return PdfEncryptionKeySize.EncryptKey256Bit;
            }
            // The setter always writes the crypt filter before it checks the algorithm. This keeps
            // the mutual calls with the EncryptionAlgorithm setter finite.
            set
            {
                if (value == PdfEncryptionKeySize.EncryptKey40Bit)
                {
                    this.internalDoc.GetSecuritySettings().SetCryptFilter(EncryptionKeyBits.Key40Bit);
                    // Example: with AES selected, setting EncryptKey40Bit stores the 40-bit filter
                    // and then switches to RC4. The RC4 branch of that setter does not touch the
                    // key size, so the calls stop after one step.
                    if (EncryptionAlgorithm == PdfEncryptionAlgorithm.AES)
                    {
                        EncryptionAlgorithm = PdfEncryptionAlgorithm.RC4;
                    }
                }
                else if (value == PdfEncryptionKeySize.EncryptKey128Bit)
                {
                    // A 128-bit key leaves the algorithm unchanged, because neither branch of the
                    // algorithm setter changes a 128-bit key.
                    this.internalDoc.GetSecuritySettings().SetCryptFilter(EncryptionKeyBits.Key128Bit);
                }
                else
                {
                    // Every value other than 40 or 128 bits selects the revision 6 256-bit filter.
                    this.internalDoc.GetSecuritySettings().SetCryptFilter(EncryptionKeyBits.Key256BitRevision6);
                    // Example: with RC4 selected, the 256-bit filter is stored first and then AES
                    // is set. The AES setter reads the key size back as 256-bit rather than
                    // 40-bit, so it leaves the key alone and the recursion ends.
                    if (EncryptionAlgorithm == PdfEncryptionAlgorithm.RC4)
                    {
                        EncryptionAlgorithm = PdfEncryptionAlgorithm.AES;
                    }
                }
            }
        }

        /// <summary>
        /// Get or set the encryption algorithm
        /// </summary>
        public PdfEncryptionAlgorithm EncryptionAlgorithm
        {
            get
            {
                // The value from GetRevision is compared with CipherAlgorithm.AES; every other
                // value is reported as RC4.
                if (this.internalDoc.GetSecuritySettings().GetRevision() == CipherAlgorithm.AES)
                {
                    return PdfEncryptionAlgorithm.AES;
                }
                return PdfEncryptionAlgorithm.RC4;
            }
            set
            {
                if (value == PdfEncryptionAlgorithm.AES)
                {
                    this.internalDoc.GetSecuritySettings().SetRevision(CipherAlgorithm.AES);
                    // Example: with a 40-bit key, requesting AES stores the AES revision and then
                    // raises the key to 128 bits. That setter branch changes nothing else, so the
                    // pair ends as AES with 128 bits.
                    if (EncryptionKeySize == PdfEncryptionKeySize.EncryptKey40Bit)
                    {
                        EncryptionKeySize = PdfEncryptionKeySize.EncryptKey128Bit;
                    }
                }
                else
                {
                    // Choosing RC4 keeps the current key size, including 256-bit, because this
                    // branch never adjusts it.
                    this.internalDoc.GetSecuritySettings().SetRevision(CipherAlgorithm.RC4);
                }
            }
        }

        /// <summary>
        /// Get or set the owner password
        /// </summary>
        public string OwnerPassword
        {
            get
            {
                return this.internalDoc.GetSecuritySettings().GetUserPassword();
            }
            set
            {
                this.internalDoc.GetSecuritySettings().SetUserPassword(value);
            }
        }

        /// <summary>
        /// Get or sets the user password
        /// An null(empty) password means that the document can be opened without entering a password
        /// </summary>
        public string UserPassword
        {
            get
            {
                return this.internalDoc.GetSecuritySettings().GetOwnerPassword();
            }
            set
            {
                this.internalDoc.GetSecuritySettings().SetOwnerPassword(value);
            }
        }

        /// <summary>
        /// Get or set can assemble document option; if this option has been disabled, operations such as inserting, deleting, and rotating pages should not be permitted; Default = true;
        /// </summary>
        public bool CanAssembleDocument
        {
            get
            {
                // The test is true whenever the AssembleDocument bit is set in the shared
                // permission value, whatever the other bits hold.
                return (this.internalDoc.GetSecuritySettings().GetPermissions() & PermissionFlags.AssembleDocument) > 0;
            }
            set
            {
                if (!value)
                {
                    // Clearing uses AND with the complement, so only this bit changes and the bits
                    // set through the other permission properties are kept. Each call reads the
                    // current value first, so the permission properties can be set in any order.
                    this.internalDoc.GetSecuritySettings().SetPermissions(this.internalDoc.GetSecuritySettings().GetPermissions() & ~PermissionFlags.AssembleDocument);
                    return;
                }
                // Setting uses OR, so assigning true when the bit is already set leaves the value
                // unchanged.
                this.internalDoc.GetSecuritySettings().SetPermissions(this.internalDoc.GetSecuritySettings().GetPermissions() | PermissionFlags.AssembleDocument);
            }
        }

        /// <summary>
        /// Get or set can print option; Default = true;
        /// </summary>
        public bool CanPrint
        {
            get
            {
                // Uses the same bit test as CanAssembleDocument, applied to the Print flag.
                return (this.internalDoc.GetSecuritySettings().GetPermissions() & PermissionFlags.Print) > 0;
            }
            set
            {
                if (!value)
                {
                    // Example: if only Print and CopyContent are set, assigning false leaves just
                    // CopyContent.
                    this.internalDoc.GetSecuritySettings().SetPermissions(this.internalDoc.GetSecuritySettings().GetPermissions() & ~PermissionFlags.Print);
                    return;
                }
                this.internalDoc.GetSecuritySettings().SetPermissions(this.internalDoc.GetSecuritySettings().GetPermissions() | PermissionFlags.Print);
            }
        }

        /// <summary>
        /// Get or set can edit content option; Default = true;
        /// </summary>
        public bool CanEditContent
        {
            get
            {
                // The EditContent bit is tested and changed on its own; the other permission bits
                // are not involved.
                return (this.internalDoc.GetSecuritySettings().GetPermissions() & PermissionFlags.EditContent) > 0;
            }
            set
            {
                if (!value)
                {
                    this.internalDoc.GetSecuritySettings().SetPermissions(this.internalDoc.GetSecuritySettings().GetPermissions() & ~PermissionFlags.EditContent);
                    return;
                }
                this.internalDoc.GetSecuritySettings().SetPermissions(this.internalDoc.GetSecuritySettings().GetPermissions() | PermissionFlags.EditContent);
            }
        }

        /// <summary>
        /// Get or set can copy content option; Default = true;
        /// </summary>
        public bool CanCopyContent
        {
            get
            {
                // The CopyContent bit is separate from AccessibilityCopyContent, so the two can be
                // set differently.
                return (this.internalDoc.GetSecuritySettings().GetPermissions() & PermissionFlags.CopyContent) > 0;
            }
            set
            {
                if (!value)
                {
                    this.internalDoc.GetSecuritySettings().SetPermissions(this.internalDoc.GetSecuritySettings().GetPermissions() & ~PermissionFlags.CopyContent);
                    return;
                }
                this.internalDoc.GetSecuritySettings().SetPermissions(this.internalDoc.GetSecuritySettings().GetPermissions() | PermissionFlags.CopyContent);
            }
        }

        /// <summary>
        /// Get or set can edit annotations/form fields option; Default = true;
        /// </summary>
        public bool CanEditAnnotations
        {
            get
            {
                // Only the EditAnnotations bit is read; FillFields is not consulted here.
                return (this.internalDoc.GetSecuritySettings().GetPermissions() & PermissionFlags.EditAnnotations) > 0;
            }
            set
            {
                if (!value)
                {
                    this.internalDoc.GetSecuritySettings().SetPermissions(this.internalDoc.GetSecuritySettings().GetPermissions() & ~PermissionFlags.EditAnnotations);
                    return;
                }
                this.internalDoc.GetSecuritySettings().SetPermissions(this.internalDoc.GetSecuritySettings().GetPermissions() | PermissionFlags.EditAnnotations);
            }
        }

        /// <summary>
        /// Get or set can fill the form fields; this option is used only if the can edit annotations option has been disabled; even if, the can edit annotations option is disabled, this option by default is enabled; Default = true;
        /// </summary>
        public bool CanFillFields
        {
            get
            {
                // FillFields is its own bit, so it can stay set while EditAnnotations is cleared.
                return (this.internalDoc.GetSecuritySettings().GetPermissions() & PermissionFlags.FillFields) > 0;
            }
            set
            {
                if (!value)
                {
                    this.internalDoc.GetSecuritySettings().SetPermissions(this.internalDoc.GetSecuritySettings().GetPermissions() & ~PermissionFlags.FillFields);
                    return;
                }
                this.internalDoc.GetSecuritySettings().SetPermissions(this.internalDoc.GetSecuritySettings().GetPermissions() | PermissionFlags.FillFields);
            }
        }

        /// <summary>
        /// Get or set can extract for accessibility option; Default = true;
        /// </summary>
        public bool CanAccessibilityCopyContent
        {
            get
            {
                // Uses the same read and update pattern on the AccessibilityCopyContent flag.
                return (this.internalDoc.GetSecuritySettings().GetPermissions() & PermissionFlags.AccessibilityCopyContent) > 0;
            }
            set
            {
                if (!value)
                {
                    this.internalDoc.GetSecuritySettings().SetPermissions(this.internalDoc.GetSecuritySettings().GetPermissions() & ~PermissionFlags.AccessibilityCopyContent);
                    return;
                }
                this.internalDoc.GetSecuritySettings().SetPermissions(this.internalDoc.GetSecuritySettings().GetPermissions() | PermissionFlags.AccessibilityCopyContent);
            }
        }

        /// <summary>
        /// Get or set can print in full quality option; Default = true;
        /// </summary>
        public bool CanFullQualityPrint
        {
            get
            {
                // FullQualityPrint is independent of the Print bit in these properties; clearing
                // one does not clear the other.
                return (this.internalDoc.GetSecuritySettings().GetPermissions() & PermissionFlags.FullQualityPrint) > 0;
            }
            set
            {
                if (!value)
                {
                    this.internalDoc.GetSecuritySettings().SetPermissions(this.internalDoc.GetSecuritySettings().GetPermissions() & ~PermissionFlags.FullQualityPrint);
                    return;
                }
                this.internalDoc.GetSecuritySettings().SetPermissions(this.internalDoc.GetSecuritySettings().GetPermissions() | PermissionFlags.FullQualityPrint);
            }
        }
    }
}
