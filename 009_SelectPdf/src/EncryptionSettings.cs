/*
 * Holds the passwords, permissions, key length, cipher method and encryption mode of a protected
 * document by forwarding them to a StandardSecurityHandler. Every public setter also enables the
 * handler and sets isDirty, so the change is noticed later. The encryption mode decides whether
 * strings are encrypted and whether the settings are locked. While the settings are locked, the
 * user password reads as empty.
 */
using System;

/// <summary>
/// This class contains the current permissions and passwords for an encrypted pdf.
/// </summary> 
public sealed class EncryptionSettings {
    private string m_ownerPassword;
    private string m_userPassword;
    private StandardSecurityHandler m_handler;
    /// <summary>
    /// Set by every public setter and by SetLocked. SetDictionary and SetEncryptMetadata leave it
    /// unchanged.
    /// </summary>
    internal bool isDirty;
    internal bool lockFlag;
    internal EncryptionMode encryptionMode;

    /// <summary>
    /// Constructs a new security options object initialized with empty passwords.
    /// </summary> 
    public EncryptionSettings() {
        m_ownerPassword = string.Empty;
        m_userPassword = string.Empty;
        m_handler = new StandardSecurityHandler();
    }

    /// <summary>
    /// Get the user password for this document.
    /// </summary>
    public string GetUserPassword() {
        // While locked, which SetMode turns on for EncryptOnlyAttachments, the user password is
        // reported as empty even though the handler still holds it.
        if (lockFlag) {
            return string.Empty;
        }
        return m_handler.GetUserPassword();
    }

    /// <summary>
    /// Set the user password for this document.
    /// </summary>
    /// <exception cref="Exception">When the document conformance does not allow it.</exception>
    public void SetUserPassword(string value) {
        // The password can change only when the static document conformance is 0 or Pdf_X1A2001.
        // Any other conformance throws before the handler is touched.
        if (PdfDocument2.conformance != 0 && PdfDocument2.conformance != PdfConformance.Pdf_X1A2001) {
            throw new Exception(
                "Not allowed to change attribute UserPassword when document type is " + 
                PdfDocument2.conformance + ". Document type is allowed to be only Pdf_1_4.");
        }
        m_handler.SetUserPassword(value);
        m_handler.SetHandlerEnabled(true);
        isDirty = true;
    }

    /// <summary>
    /// Get the owner password for this document.
    /// </summary>
    public string GetOwnerPassword() {
        return m_handler.GetOwnerPassword();
    }

    /// <summary>
    /// Set the owner password for this document.
    /// </summary>
    /// <exception cref="Exception">When the document conformance does not allow it.</exception>
    public void SetOwnerPassword(string value) {
        if (PdfDocument2.conformance != 0 && PdfDocument2.conformance != PdfConformance.Pdf_X1A2001) {
            throw new Exception(
                "Not allowed to change attribute OwnerPassword when document type is " + 
                PdfDocument2.conformance + ". Document type is allowed to be only Pdf_1_4.");
        }
        m_handler.SetOwnerPassword(value);
        m_handler.SetHandlerEnabled(true);
        isDirty = true;
    }

    /// <summary>
    /// Get the permissions for this document.
    /// </summary>
    public Permissions2 GetPermissions() {
        return m_handler.GetPermissions();
    }

    /// <summary>
    /// Set the permissions for this document.
    /// </summary>
    public void SetPermissions(Permissions2 permissions) {
        m_handler.SetPermissions(permissions);
        m_handler.SetHandlerEnabled(true);
        isDirty = true;
    }

    /// <summary>
    /// Returns the live handler, not a copy, so changes made through it show up in these settings.
    /// </summary>
    internal StandardSecurityHandler GetDictionary() {
        return m_handler;
    }

    /// <summary>
    /// Replaces the handler outright. Later getters read the new handler, and isDirty is not set.
    /// </summary>
    internal void SetDictionary(StandardSecurityHandler handler) {
        m_handler = handler;
    }

    /// <summary>
    /// Get the encryption key length.
    /// </summary>
    public KeyLength GetCryptFilter() {
        return m_handler.GetKeyLength();
    }

    /// <summary>
    /// Set the encryption key length.
    /// </summary>
    public void SetCryptFilter(KeyLength value) {
        m_handler.SetKeyLength(value);
        m_handler.SetHandlerEnabled(true);
        isDirty = true;
    }

    /// <summary>
    /// Get the encryption method.
    /// </summary>
    public CipherMethod GetRevision() {
        return m_handler.GetCipherMethod();
    }

    /// <summary>
    /// Set the encryption method.
    /// </summary>
    public void SetRevision(CipherMethod value) {
        m_handler.SetCipherMethod(value);
        m_handler.SetHandlerEnabled(true);
        isDirty = true;
    }

    internal bool GetEncryptMetadata() {
        // Returns the handler's RequiresPassword result; the matching setter below only switches
        // the handler on or off.
        return m_handler.RequiresPassword();
    }

    internal void SetEncryptMetadata(bool value) {
        m_handler.SetHandlerEnabled(value);
    }

    internal bool IsLocked() {
        return lockFlag;
    }

    internal void SetLocked(bool value) {
        lockFlag = value;
        // Locking also passes the same flag to the handler's SetEncryptMetadata.
        m_handler.SetEncryptMetadata(value);
        isDirty = true;
    }

    /// <summary>
    /// Get the encryption mode.
    /// </summary>
    public EncryptionMode GetMode() {
        return encryptionMode;
    }

    /// <summary>
    /// Set the encryption mode.
    /// </summary>
    public void SetMode(EncryptionMode value) {
        encryptionMode = value;
        m_handler.SetHandlerEnabled(true);
        isDirty = true;
        // EncryptOnlyAttachments locks the settings and turns string encryption off.
        // EncryptAllContentsExceptMetadata turns string encryption off but unlocks. Any other mode
        // encrypts strings and unlocks.
        if (EncryptionMode.EncryptOnlyAttachments == value) {
            SetLocked(true);
            m_handler.SetEncryptStrings(false);
            return;
        }
        if (EncryptionMode.EncryptAllContentsExceptMetadata == value) {
            m_handler.SetEncryptStrings(false);
            SetLocked(false);
            return;
        }
        m_handler.SetEncryptStrings(true);
        SetLocked(false);
    }

    /// <summary>
    /// Add the specified permissions and return the resulting permissions.
    /// </summary>
    public Permissions2 AddPermissions(Permissions2 permissions) {
        // Combines the flags with bitwise OR and stores the result through SetPermissions, so the
        // handler is enabled and isDirty is set. Flags already present are unaffected.
        SetPermissions(GetPermissions() | permissions);
        return GetPermissions();
    }

    /// <summary>
    /// Remove the specified permissions and return the resulting permissions.
    /// </summary>
    public Permissions2 RemovePermissions(Permissions2 permissions) {
        // Clears only the given flags, e.g. removing B from A|B leaves A. Removing flags that are
        // not present changes nothing, but the handler is still enabled.
        SetPermissions(GetPermissions() & ~permissions);
        return GetPermissions();
    }
}
