/*
 * Derives, stores and checks password-based encryption state for document objects, and encrypts or
 * decrypts object data with RC4 or AES. Setters clear entriesComputed, and EnsureEntries rebuilds
 * the owner and user entries, keys and wrapped file keys in a fixed order when the entry getters
 * or most TransformObjectData paths ask for them. For 40- and 128-bit keys an MD5-derived
 * encryptionKey is mixed with each object number; for the two 256-bit modes a random 32-byte
 * fileKey encrypts the data and is stored wrapped under password hashes. Reading runs
 * LoadEncryptionDictionary, then TryAuthenticatePassword, to recover the key that
 * TransformObjectData needs. rc4Box is scratch state changed by every RC4 call.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Security.Cryptography;

/// <summary>
/// Standard password-based security handler.
/// </summary>
public sealed class StandardSecurityHandler
{
    
    /// <summary>
    /// True while userEntry, ownerEntry and the keys match the current passwords and settings.
    /// Every setter that affects them clears it, and EnsureEntries checks it before recomputing.
    /// LoadEncryptionDictionary sets it, so entries read from a file are not replaced by freshly
    /// generated ones.
    /// </summary>
    bool entriesComputed;
    
    /// <summary>
    /// Stays null if the constructor cannot create the provider; the password setters,
    /// EnsureEntries and ComputeEncryptionKey then throw NotSupportedException instead of failing
    /// later on a null hasher.
    /// </summary>
    System.Security.Cryptography.MD5CryptoServiceProvider md5;
    
    string userPassword = string.Empty;
    
    string ownerPassword = string.Empty;
    
    /// <summary>
    /// A 256-byte RC4 state table, reinitialised by Rc4Init at the start of every Rc4Transform call
    /// and permuted while the keystream is produced; it is reached through GetOwnerKey.
    /// </summary>
    byte[] rc4Box;
    
    /// <summary>
    /// Sixteen bytes, created at random on first use or replaced by the identifier passed to
    /// TryAuthenticatePassword. They feed the legacy encryption key and the revision 3 user entry,
    /// so encrypting and decrypting need the same value.
    /// </summary>
    byte[] documentId;
    
    /// <summary>
    /// For 40/128-bit keys this holds 32 bytes; for both 256-bit modes it holds a 32-byte hash
    /// followed by two 8-byte salts, 48 bytes in all. Bytes 32 to 47 are sliced out by the checking
    /// methods.
    /// </summary>
    byte[] ownerEntry;
    
    byte[] userEntry;
    
    /// <summary>
    /// The legacy file key, GetKeyLengthBytes() long (5 for 40-bit, 16 for 128-bit).
    /// CheckOwnerEntry and CheckUserEntry also overwrite it with the key derived from each
    /// candidate password.
    /// </summary>
    byte[] encryptionKey;
    
    KeyLength keyLength = KeyLength.Key128Bit;
    
    Permissions2 permissions;
    
    /// <summary>
    /// When nonzero, GetEffectiveRevision returns it unchanged. LoadEncryptionDictionary sets it
    /// from the file, and WriteEncryptionDictionary resets it to zero on a rebuild.
    /// </summary>
    int revisionOverride;
    
    /// <summary>
    /// Set by the setters. WriteEncryptionDictionary reads it to reset the stored revision, version
    /// and key length before writing new values.
    /// </summary>
    bool needsRebuild;
    
    /// <summary>
    /// A 32-byte pad shared by all instances. PadBytes appends it to short passwords and
    /// DecodePassword searches for its first two bytes; each constructor assigns it again under
    /// terminatorLock.
    /// </summary>
    static byte[] terminatorBytes;
    
    static object terminatorLock = new object();
    
    bool handlerEnabled;
    
    /// <summary>
    /// The signed 32-bit value written to the dictionary and hashed into keys. SetPermissions
    /// derives it from permissions; LoadEncryptionDictionary keeps the file's raw value, so the
    /// hashed bytes match the file exactly.
    /// </summary>
    int permissionFlags;
    
    CipherMethod cipherMethod = CipherMethod.RC4;
    
    /// <summary>
    /// Four bytes appended to the per-object key input in TransformObjectData only when the cipher
    /// is AES with a legacy key length, which makes the AES object keys differ from the RC4 ones.
    /// </summary>
    private static readonly byte[] AesSalt = new byte[] {
            0x73,
            0x41,
            0x6C,
            0x54};
    
    /// <summary>
    /// userEncryptedKey and ownerEncryptedKey hold the 32-byte fileKey encrypted with AES-CBC, a
    /// zero IV and no padding, under keys derived from a password. They are written for the 256-bit
    /// modes and decrypted back into fileKey during authentication.
    /// </summary>
    byte[] userEncryptedKey;
    
    byte[] ownerEncryptedKey;
    
    /// <summary>
    /// A 16-byte AES-ECB block of the permission flags, built by ComputePermsEntry under fileKey.
    /// </summary>
    byte[] permsEntry;
    
    /// <summary>
    /// Thirty-two random bytes from GenerateFileKey when writing, or decrypted from a wrapped key
    /// when reading; it is the only data key for both 256-bit modes.
    /// </summary>
    byte[] fileKey;
    
    /// <summary>
    /// userSalts and ownerSalts each hold 16 bytes: the first 8 go into the entry hash that
    /// validates a password, the last 8 into the hash that wraps fileKey. DecryptFileKeyRevision5
    /// uses the owner salts whenever ownerSalts is non-null.
    /// </summary>
    byte[] userSalts;
    
    byte[] ownerSalts;
    
    /// <summary>
    /// When false, ComputeEncryptionKey adds four 0xFF bytes to the hash input from revision 4 up,
    /// ComputePermsEntry writes a different flag byte, and WriteEncryptionDictionary records the
    /// setting.
    /// </summary>
    bool encryptStrings = true;
    
    private static readonly System.Security.Cryptography.RandomNumberGenerator RandomSource = System.Security.Cryptography.RandomNumberGenerator.Create();
    
    System.Security.Cryptography.SHA256Managed sha256;
    
    int revision;
    
    int version;
    
    /// <summary>
    /// The key length in bits read from the dictionary. Zero means GetKeyLengthBytes falls back to
    /// keyLength.
    /// </summary>
    int keyBits;
    
    /// <summary>
    /// Indexed by a value reduced mod 3 in ComputeHardenedHash. A match with the first entry
    /// selects SHA-256, a match with the second selects SHA-384, and anything else selects SHA-512.
    /// </summary>
    string[] hashAlgorithmNames = new string[] {
            StringResolver.Decode(-75934110), 
            StringResolver.Decode(-75934084), 
            StringResolver.Decode(-75934194)};
    
    bool encryptMetadata;
    
    /// <summary>
    /// Controls PreparePasswordBytes. Mode 0 prepares the password with UnicodeLabelPreparer and
    /// cuts its UTF-8 form to 127 bytes; mode 1 skips preparation but still cuts; mode 2 skips
    /// preparation and keeps every byte. Only TryAuthenticatePassword sets a value other than 0.
    /// </summary>
    int passwordMode;
    
    /// <summary>
    /// Tells HasRestrictedPermissions whether permissions came from an explicit SetPermissions call
    /// rather than the constructor.
    /// </summary>
    bool permissionsSet;
    
    internal StandardSecurityHandler() {
        // The pad table must be in place before any password is padded, and the 256-byte RC4 table
        // before the first Rc4Init.
        SetTerminatorBytes(new byte[] {
                    40,
                    191,
                    78,
                    94,
                    78,
                    117,
                    138,
                    65,
                    100,
                    0,
                    78,
                    86,
                    255,
                    250,
                    1,
                    8,
                    46,
                    46,
                    0,
                    182,
                    208,
                    104,
                    62,
                    128,
                    47,
                    12,
                    169,
                    254,
                    100,
                    83,
                    105,
                    122});
        SetOwnerKey(new byte[256]);
        SetHandlerEnabled(true);
        SetPermissions(Permissions2.Default);
        // SetPermissions marks the value as explicitly chosen, so the flag is cleared again to
        // leave the constructor defaults counting as unset in HasRestrictedPermissions.
        permissionsSet = false;
        // Creating the MD5 provider can throw on platforms that block the algorithm. The exception
        // is swallowed and md5 stays null; the members that need MD5 check for null and throw
        // NotSupportedException.
        try {
            md5 = new System.Security.Cryptography.MD5CryptoServiceProvider();
        }
        catch (System.Exception) {
        }
    }
    
    private static void FillRandom(byte[] buffer) {
        // RandomSource is one static instance shared by every handler, so calls are serialised on
        // it.
        lock (RandomSource) {
            RandomSource.GetBytes(buffer);
        }
    }
    
    /// <summary>
    /// Caches one SHA-256 instance per handler for the revision 5 hashes. ComputeHardenedHash
    /// creates its own instances instead.
    /// </summary>
    private System.Security.Cryptography.SHA256Managed GetSha256Hasher() {
        if ((sha256 == null)) {
            sha256 = new System.Security.Cryptography.SHA256Managed();
        }
        return sha256;
    }
    
    /// <summary>
    /// Returns the same document identifier twice. Calling it creates the identifier if needed, so
    /// it must match the one used for key derivation.
    /// </summary>
    internal ObjectArray2 CreateIdentifiers() {
        TextValue id = new TextValue(GetDocumentId());
        ObjectArray2 array = new ObjectArray2();
        array.Add(id);
        array.Add(id);
        return array;
    }
    
    public string GetSecurityHandlerName() {
        return SecurityHandlerNames.Standard.ToString();
    }
    
    public KeyLength GetKeyLength() {
        return keyLength;
    }
    
    /// <summary>
    /// Only a real change marks the handler dirty; setting the current value again keeps the
    /// computed entries.
    /// </summary>
    public void SetKeyLength(KeyLength value) {
        if ((keyLength != value)) {
            keyLength = value;
            needsRebuild = true;
            entriesComputed = false;
        }
    }
    
    public CipherMethod GetCipherMethod() {
        return cipherMethod;
    }
    
    public void SetCipherMethod(CipherMethod value) {
        cipherMethod = value;
    }
    
    internal Permissions2 GetPermissions() {
        return permissions;
    }
    
    internal void SetPermissions(Permissions2 value) {
        needsRebuild = true;
        permissions = value;
        permissionsSet = true;
        // -3904 is the bitwise complement of 3903, so the OR sets every bit outside the permission
        // mask, and & -4 clears the two lowest bits. For example, Permissions2 value 0 gives -3904
        // and value 4 gives -3900.
        permissionFlags = (((int)(permissions) | -3904) & -4);
        entriesComputed = false;
    }
    
    /// <summary>
    /// Without an override, any key length other than 40-bit yields 3, and 40-bit yields the stored
    /// revision or at least 2. Examples: 128-bit gives 3; 40-bit with revision 0 gives 2; a loaded
    /// revisionOverride of 4 gives 4.
    /// </summary>
    public int GetEffectiveRevision() {
        if ((revisionOverride == 0)) {
            if ((GetKeyLength() != KeyLength.Key40Bit)) {
                return 3;
            }
            if ((revision <= 2)) {
                return 2;
            }
            else {
                return revision;
            }
        }
        else {
            return revisionOverride;
        }
    }
    
    internal string GetUserPassword() {
        if ((userPassword == null)) {
            return string.Empty;
        }
        return userPassword;
    }
    
    /// <summary>
    /// The MD5 check runs before the comparison, so without MD5 even an unchanged value throws, and
    /// the field stays as it was. A real change resets passwordMode to 0 and forces a rebuild.
    /// </summary>
    internal void SetUserPassword(string value) {
        if ((value == null)) {
            throw new System.ArgumentNullException(StringResolver.Decode(-75938511));
        }
        if ((GetMd5Hasher() == null)) {
            throw new System.NotSupportedException(StringResolver.Decode(-75939131));
        }
        if ((userPassword != value)) {
            needsRebuild = true;
            userPassword = value;
            passwordMode = 0;
            entriesComputed = false;
        }
    }
    
    internal string GetOwnerPassword() {
        return ownerPassword;
    }
    
    /// <summary>
    /// Follows the same rules as SetUserPassword: null throws, missing MD5 throws, and only a
    /// changed value marks the handler dirty.
    /// </summary>
    internal void SetOwnerPassword(string value) {
        if ((value == null)) {
            throw new System.ArgumentNullException(StringResolver.Decode(-75939188));
        }
        if ((GetMd5Hasher() == null)) {
            throw new System.NotSupportedException(StringResolver.Decode(-75939131));
        }
        if ((ownerPassword != value)) {
            needsRebuild = true;
            ownerPassword = value;
            passwordMode = 0;
            entriesComputed = false;
        }
    }
    
    /// <summary>
    /// Created lazily, then reused for the identifiers and every key computation until
    /// TryAuthenticatePassword replaces it.
    /// </summary>
    protected byte[] GetDocumentId() {
        if ((documentId == null)) {
            documentId = new byte[16];
            FillRandom(documentId);
        }
        return documentId;
    }
    
    internal bool GetEncryptMetadata() {
        return encryptMetadata;
    }
    
    /// <summary>
    /// The flag also chooses the crypt filter names, decides whether AES uses the per-object key,
    /// and is rejected by WriteEncryptionDictionary for RC4 or 40-bit keys.
    /// </summary>
    internal void SetEncryptMetadata(bool value) {
        encryptMetadata = value;
        entriesComputed = false;
    }
    
    protected byte[] GetOwnerKey() {
        return rc4Box;
    }
    
    protected void SetOwnerKey(byte[] value) {
        if ((rc4Box != value)) {
            rc4Box = value;
        }
    }
    
    protected System.Security.Cryptography.MD5CryptoServiceProvider GetMd5Hasher() {
        return md5;
    }
    
    protected System.Text.Encoding GetStringEncoding() {
        return System.Text.Encoding.Default;
    }
    
    protected byte[] GetEncryptionKey() {
        return encryptionKey;
    }
    
    protected void SetEncryptionKey(byte[] value) {
        if ((encryptionKey != value)) {
            encryptionKey = value;
        }
    }
    
    /// <summary>
    /// A disabled handler never asks for a password. Otherwise a nonempty owner or user password
    /// requires one, and with both empty the answer depends on HasRestrictedPermissions.
    /// </summary>
    internal bool RequiresPassword() {
        if ((handlerEnabled == false)) {
            return false;
        }
        if (((ownerPassword.Length > 0) 
                    || (userPassword.Length > 0))) {
            return true;
        }
        return HasRestrictedPermissions();
    }
    
    internal void SetHandlerEnabled(bool value) {
        handlerEnabled = value;
    }
    
    /// <summary>
    /// 3900 covers bits 2 to 5 and 8 to 11; permissions count as restricted when any of those bits
    /// is clear. Example: 3900 gives false and 3896 gives true. Constructor defaults equal to zero
    /// count as unrestricted.
    /// </summary>
    private bool HasRestrictedPermissions() {
        if (((permissionsSet == false) 
                    && ((int)(permissions) == 0))) {
            return false;
        }
        return (((int)(permissions) & 3900) != 3900);
    }
    
    /// <summary>
    /// Both entry getters rebuild the entries first if a setter has marked them stale.
    /// </summary>
    internal byte[] GetUserEntry() {
        EnsureEntries();
        return userEntry;
    }
    
    internal byte[] GetOwnerEntry() {
        EnsureEntries();
        return ownerEntry;
    }
    
    internal bool GetNeedsRebuild() {
        return needsRebuild;
    }
    
    internal bool GetEncryptStrings() {
        return encryptStrings;
    }
    
    internal void SetEncryptStrings(bool value) {
        entriesComputed = false;
        encryptStrings = value;
    }
    
    protected static byte[] GetTerminatorBytes() {
        return terminatorBytes;
    }
    
    /// <summary>
    /// The lock serialises constructors from several threads writing the shared table.
    /// </summary>
    protected static void SetTerminatorBytes(byte[] value) {
        lock (terminatorLock) {
            if ((terminatorBytes != value)) {
                terminatorBytes = value;
            }
        }
    }
    
    /// <summary>
    /// MemberwiseClone leaves the copy sharing every array and both hashers. The setters are
    /// replayed, then the byte arrays are duplicated so that RC4 state and keys used by one
    /// instance cannot change the other. Because the replayed setters change the flags,
    /// entriesComputed, needsRebuild and permissionsSet are restored last. Without MD5 the password
    /// setters throw, so the copy fails.
    /// </summary>
    internal StandardSecurityHandler CreateCopy() {
        StandardSecurityHandler copy;
        copy = (MemberwiseClone() as StandardSecurityHandler);
        copy.SetKeyLength(keyLength);
        copy.SetOwnerPassword(GetOwnerPassword());
        copy.SetUserPassword(GetUserPassword());
        copy.SetPermissions(GetPermissions());
        copy.documentId = ValueConversion.CopyBytes(documentId);
        copy.rc4Box = (rc4Box.Clone() as byte[]);
        copy.revisionOverride = revisionOverride;
        if ((encryptionKey != null)) {
            copy.encryptionKey = (encryptionKey.Clone() as byte[]);
        }
        copy.rc4Box = (rc4Box.Clone() as byte[]);
        copy.ownerEntry = ValueConversion.CopyBytes(ownerEntry);
        copy.userEntry = ValueConversion.CopyBytes(userEntry);
        copy.entriesComputed = entriesComputed;
        copy.needsRebuild = needsRebuild;
        copy.permissionsSet = permissionsSet;
        return copy;
    }
    
    /// <summary>
    /// Reads the handler settings, entries and key length from a dictionary loaded from a file. The
    /// name entry must equal the expected handler name, otherwise a LayoutException is thrown.
    /// </summary>
    internal void LoadEncryptionDictionary(PropertyBag3 value) {
        if ((value == null)) {
            throw new System.ArgumentNullException(StringResolver.Decode(-75939181));
        }
        PdfName name;
        name = (DocumentWriter2.UnwrapIndirect(value.GetValue(StringResolver.Decode(-75501114))) as PdfName);
        if ((name.GetName() != StringResolver.Decode(-75939154))) {
            throw new LayoutException((StringResolver.Decode(-75939143) + name.GetName()));
        }
        permissionFlags = value.GetInt(StringResolver.Decode(-75685735));
        // Only bits inside mask 3903 become permissions, while permissionFlags keeps the raw value
        // for hashing.
        permissions = (Permissions2)((permissionFlags & 3903));
        // keyLength is first cast from the same integer entry later read as version, then refined
        // below from keyBits and the revision.
        keyLength = (KeyLength)(value.GetInt(StringResolver.Decode(-75685825)));
        revision = value.GetInt(StringResolver.Decode(-75685821));
        version = value.GetInt(StringResolver.Decode(-75685825));
        // Pins GetEffectiveRevision to the file's revision, so key derivation follows the stored
        // revision rather than the defaults.
        revisionOverride = revision;
        if (((keyLength == KeyLength.Key256BitRevision6) 
                    && ((int)(keyLength) != value.GetInt(StringResolver.Decode(-75685821))))) {
            throw new LayoutException(StringResolver.Decode(-75939219));
        }
        // The three extra byte entries are read only when the initial cast gives Key256Bit.
        if ((keyLength == KeyLength.Key256Bit)) {
            userEncryptedKey = (value.GetText(StringResolver.Decode(-75939277)).acle());
            ownerEncryptedKey = (value.GetText(StringResolver.Decode(-75749107)).acle());
            permsEntry = (value.GetText(StringResolver.Decode(-75619217)).acle());
        }
        userEntry = (value.GetText(StringResolver.Decode(-75685872)).acle());
        ownerEntry = (value.GetText(StringResolver.Decode(-75685646)).acle());
        // Without an explicit length entry, keyBits defaults from the cast keyLength: 40, 128, or
        // 256 for anything else.
        if ((value.ContainsKey2(StringResolver.Decode(-75624396)) == true)) {
            keyBits = value.GetInt(StringResolver.Decode(-75624396));
        }
        else {
            if ((keyLength == KeyLength.Key40Bit)) {
                keyBits = 40;
            }
            else {
                if ((keyLength == KeyLength.Key128Bit)) {
                    keyBits = 128;
                }
                else {
                    keyBits = 256;
                }
            }
        }
        // Decision examples: keyBits 128 with revision 3 gives 128-bit RC4; 128 or 256 with
        // revision 4 or above takes the cipher from the crypt filter; 40 gives 40-bit; 64 with
        // revision 2 gives 128-bit RC4; 64 with revision 4, or any other size, gives 256-bit AES.
        if (((keyBits == 128) 
                    && (value.GetInt(StringResolver.Decode(-75685821)) < 4))) {
            keyLength = KeyLength.Key128Bit;
            cipherMethod = CipherMethod.RC4;
        }
        else if ((((keyBits == 128) 
                    || (keyBits == 256)) 
                    && (value.GetInt(StringResolver.Decode(-75685821)) >= 4))) {
            if ((keyBits == 128)) {
                keyLength = KeyLength.Key128Bit;
            }
            else {
                keyLength = KeyLength.Key256Bit;
            }
            PropertyBag3 filter;
            // The filter settings are read from a nested dictionary, one bag inside another, under
            // fixed names.
            filter = ((value.GetValue(StringResolver.Decode(-75519596)) as PropertyBag3).GetValue(StringResolver.Decode(-75582384)) as PropertyBag3);
            PdfName enable;
            enable = (filter[new PdfName(StringResolver.Decode(-75938872))] as PdfName);
            if (((enable != null) 
                        && (enable.GetName() == StringResolver.Decode(-75938856)))) {
                this.SetEncryptMetadata(true);
            }
            // One method name maps to RC4; any other name selects AES.
            if (((filter[new PdfName(StringResolver.Decode(-75938859))] as PdfName).GetName() == StringResolver.Decode(-75938845))) {
                cipherMethod = CipherMethod.RC4;
            }
            else {
                cipherMethod = CipherMethod.AES;
            }
        }
        else {
            if ((keyBits == 40)) {
                keyLength = KeyLength.Key40Bit;
            }
            else {
                if (((keyBits <= 128) 
                            && ((keyBits > 40) 
                            && ((keyBits % 8) == 0)))) {
                    if ((value.GetInt(StringResolver.Decode(-75685821)) < 4)) {
                        keyLength = KeyLength.Key128Bit;
                        cipherMethod = CipherMethod.RC4;
                    }
                    else {
                        keyLength = KeyLength.Key256Bit;
                        cipherMethod = CipherMethod.AES;
                    }
                }
                else {
                    keyLength = KeyLength.Key256Bit;
                    cipherMethod = CipherMethod.AES;
                }
            }
        }
        // Revision 6 overrides every earlier choice, because that mode uses the hardened hash.
        if ((revision == 6)) {
            keyLength = KeyLength.Key256BitRevision6;
            cipherMethod = CipherMethod.AES;
        }
        // A bit count that is not a whole number of bytes is rejected after the mapping. Example:
        // keyBits 44 maps to Key256Bit above, then throws here.
        if (((keyBits != 0) 
                    && ((keyBits % 8) != 0))) {
            if (((keyLength == KeyLength.Key40Bit) 
                        || ((keyLength == KeyLength.Key128Bit) 
                        || (keyLength == KeyLength.Key256Bit)))) {
                throw new LayoutException(StringResolver.Decode(-75938824));
            }
        }
        // Marks the loaded entries as current, so a later EnsureEntries does not overwrite them
        // with random salts and keys.
        entriesComputed = true;
    }
    
    /// <summary>
    /// Installs the given identifier for key derivation, tries the password as owner and then as
    /// user, and puts the previous identifier back if the attempt fails. The checks also leave the
    /// recovered keys in encryptionKey or fileKey for TransformObjectData.
    /// </summary>
    internal bool TryAuthenticatePassword(string password, TextValue documentIdValue, bool strict) {
        if ((password == null)) {
            throw new System.ArgumentNullException(StringResolver.Decode(-75938885));
        }
        if ((documentIdValue == null)) {
            throw new System.ArgumentNullException(StringResolver.Decode(-75938890));
        }
        bool flag;
        flag = false;
        byte[] previousId;
        previousId = (documentId);
        documentId = (documentIdValue.acle().Clone() as byte[]);
        passwordMode = 0;
        // For 256-bit keys, a password that UnicodeLabelPreparer changes or that exceeds 127 UTF-8
        // bytes is retried in other modes. Example: a 200-byte ASCII password fails in mode 0
        // because it is cut to 127 bytes, and since preparation did not change it, mode 2 keeps
        // all 200 bytes for the checks below.
        if (((keyLength == KeyLength.Key256Bit) 
                    || (keyLength == KeyLength.Key256BitRevision6))) {
            bool changedByPreparation;
            changedByPreparation = (UnicodeLabelPreparer.PrepareLabel(password) != password);
            bool tooLong;
            tooLong = (System.Text.Encoding.UTF8.GetByteCount(password) > 127);
            if (((changedByPreparation 
                        || tooLong) 
                        && ((CheckOwnerEntry(password) == false) 
                        && (CheckUserEntry(password) == false)))) {
                passwordMode = 1;
                if (((changedByPreparation == false) 
                            || ((CheckOwnerEntry(password) == false) 
                            && (CheckUserEntry(password) == false)))) {
                    if (tooLong) {
                        passwordMode = 2;
                    }
                    else {
                        passwordMode = 0;
                    }
                }
            }
        }
        if (CheckOwnerEntry(password)) {
            userPassword = password;
            flag = true;
        }
        else if (CheckUserEntry(password)) {
            ownerPassword = password;
            flag = true;
        }
        else if ((strict == false)) {
            flag = true;
        }
        else {
            // A strict failure clears the legacy key, so TransformObjectData cannot proceed with a
            // key from a rejected password.
            encryptionKey = null;
            flag = false;
        }
        if ((flag == false)) {
            documentId = previousId;
        }
        return flag;
    }
    
    /// <summary>
    /// The 256-bit modes encrypt every object with the same fileKey. The legacy modes build a
    /// per-object key from encryptionKey, the low three bytes of the object number and a generation
    /// fixed at 0, hash it with MD5, and then run RC4 or AES.
    /// </summary>
    internal byte[] TransformObjectData(long objectNumber, byte[] data, bool encrypt) {
        if ((data == null)) {
            throw new System.ArgumentNullException(StringResolver.Decode(-75938995));
        }
        if (((GetKeyLength() == KeyLength.Key256Bit) 
                    || (GetKeyLength() == KeyLength.Key256BitRevision6))) {
            if (encrypt) {
                // Encrypting needs a generated fileKey, so the entries are ensured first;
                // decrypting relies on the fileKey recovered during authentication.
                EnsureEntries();
                return AesEncryptWithFileKey(data);
            }
            else {
                return AesDecryptWithFileKey(data);
            }
        }
        else {
            EnsureEntries();
            byte[] objectKey;
            objectKey = null;
            int index;
            int keySize;
            int generation;
            generation = 0;
            keySize = 0;
            // For a 5-byte (40-bit) key the input has 10 bytes. HashObjectKey returns the full
            // 16-byte MD5 because the input is not longer than 16, and keySize 10 makes RC4 use
            // only the first 10 hash bytes.
            if ((GetEncryptionKey().Length == 5)) {
                objectKey = new byte[(GetEncryptionKey().Length + 5)];
                int position;
                position = 0;
                while ((position < GetEncryptionKey().Length)) {
                    objectKey[position] = GetEncryptionKey()[position];
                    position = (position + 1);
                }
                index = (GetEncryptionKey().Length - 1);
                objectKey[(index = (index + 1))] = ((byte)(objectNumber));
                objectKey[(index = (index + 1))] = ((byte)((objectNumber >> 8)));
                objectKey[(index = (index + 1))] = ((byte)((objectNumber >> 16)));
                objectKey[(index = (index + 1))] = ((byte)(generation));
                objectKey[(index = (index + 1))] = ((byte)((generation >> 8)));
                keySize = objectKey.Length;
                objectKey = HashObjectKey(objectKey);
            }
            else {
                // AES needs four extra bytes for the salt. Example: a 16-byte key gives a 25-byte
                // AES input or a 21-byte RC4 input, both hashed to a 16-byte key.
                if ((GetCipherMethod() == CipherMethod.AES)) {
                    objectKey = new byte[(GetEncryptionKey().Length + 9)];
                }
                else {
                    objectKey = new byte[(GetEncryptionKey().Length + 5)];
                }
                System.Array.Copy(GetEncryptionKey(), objectKey, GetEncryptionKey().Length);
                index = (GetEncryptionKey().Length - 1);
                objectKey[(index = (index + 1))] = ((byte)(objectNumber));
                objectKey[(index = (index + 1))] = ((byte)((objectNumber >> 8)));
                objectKey[(index = (index + 1))] = ((byte)((objectNumber >> 16)));
                objectKey[(index = (index + 1))] = ((byte)(generation));
                objectKey[(index = (index + 1))] = ((byte)((generation >> 8)));
                if ((GetCipherMethod() == CipherMethod.AES)) {
                    objectKey[(index = (index + 1))] = (AesSalt[0]);
                    objectKey[(index = (index + 1))] = (AesSalt[1]);
                    objectKey[(index = (index + 1))] = (AesSalt[2]);
                    objectKey[(index = (index + 1))] = (AesSalt[3]);
                }
                objectKey = GetMd5Hasher().ComputeHash(objectKey);
                keySize = objectKey.Length;
            }
            // This caps the RC4 key at the hash length; for the 40-bit path it keeps the 10-byte
            // limit set above.
            keySize = System.Math.Min(keySize, objectKey.Length);
            if ((GetCipherMethod() == CipherMethod.AES)) {
                if (encrypt) {
                    // When encryptMetadata is set, AES uses the file-level encryptionKey directly
                    // instead of the per-object key.
                    if (GetEncryptMetadata()) {
                        return AesEncrypt(data, GetEncryptionKey());
                    }
                    else {
                        return AesEncrypt(data, objectKey);
                    }
                }
                else {
                    if (GetEncryptMetadata()) {
                        return AesDecrypt(data, GetEncryptionKey());
                    }
                    else {
                        return AesDecrypt(data, objectKey);
                    }
                }
            }
            else {
                return Rc4Transform(data, objectKey, keySize);
            }
        }
    }
    
    /// <summary>
    /// Writes the handler settings and entries into the given dictionary. On a rebuild, stored
    /// revision, version and key size are cleared so they are recomputed from the current settings.
    /// RC4 without metadata encryption first removes the crypt filter entries and resets
    /// encryptStrings.
    /// </summary>
    internal void WriteEncryptionDictionary(PropertyBag3 value) {
        if (GetNeedsRebuild()) {
            revision = 0;
            version = 0;
            revisionOverride = 0;
            keyBits = 0;
            if (cipherMethod == CipherMethod.RC4) {
                if (((encryptMetadata == false) 
                            && ((GetKeyLength() != KeyLength.Key256Bit) 
                            && (GetKeyLength() != KeyLength.Key256BitRevision6)))) {
                    value.Remove(StringResolver.Decode(-75519596));
                    value.Remove(StringResolver.Decode(-75938984));
                    value.Remove(StringResolver.Decode(-75938985));
                    value.Remove(StringResolver.Decode(-75938974));
                    value.Remove(StringResolver.Decode(-75569477));
                    encryptStrings = true;
                }
            }
        }
        value.SetKeyText(StringResolver.Decode(-75501114), StringResolver.Decode(-75939154));
        value.SetInt(StringResolver.Decode(-75685735), permissionFlags);
        // The entry getters run EnsureEntries, so the owner and user entries reflect the current
        // passwords before they are written.
        value.SetEntry(StringResolver.Decode(-75685872), new TextValue(GetUserEntry()));
        value.SetEntry(StringResolver.Decode(-75685646), new TextValue(GetOwnerEntry()));
        // Both branches write the byte length times 8; the second clears keyBits first, so a
        // length read from a file is replaced by one derived from keyLength. Example: 128-bit
        // gives 128, and 40-bit gives 40.
        if ((value.ContainsKey2(StringResolver.Decode(-75624396)) == false)) {
            value.SetInt(StringResolver.Decode(-75624396), (GetKeyLengthBytes() * 8));
        }
        else {
            keyBits = 0;
            value.SetInt(StringResolver.Decode(-75624396), (GetKeyLengthBytes() * 8));
        }
        bool flag;
        flag = false;
        // flag becomes true when an existing crypt filter uses a method other than the one
        // LoadEncryptionDictionary maps to RC4. A filter with two filter-name entries and no known
        // revision or version gets 4 for both.
        if ((value.ContainsKey2(StringResolver.Decode(-75519596)) == true)) {
            PropertyBag3 filter;
            filter = ((value.GetValue(StringResolver.Decode(-75519596)) as PropertyBag3).GetValue(StringResolver.Decode(-75582384)) as PropertyBag3);
            if (((filter[new PdfName(StringResolver.Decode(-75938859))] as PdfName).GetName() != StringResolver.Decode(-75938845))) {
                flag = true;
            }
            if (((((value.ContainsKey2(StringResolver.Decode(-75938984)) == true) 
                        && (value.ContainsKey2(StringResolver.Decode(-75938985)) == true)) 
                        && ((version == 0) 
                        && (revision == 0))) == true)) {
                version = 4;
                revision = 4;
            }
        }
        // Metadata encryption is refused for RC4 and for 40-bit keys with a FontException.
        if ((encryptMetadata == true)) {
            if (((GetCipherMethod() == CipherMethod.RC4) 
                        || (GetKeyLength() == KeyLength.Key40Bit))) {
                throw new FontException(StringResolver.Decode(-75938952));
            }
        }
        // For AES or 256-bit keys, the revision and version kept from the file are reused only
        // when flag is true; otherwise both are derived as keyLength plus 2. The 256-bit modes
        // then force version 5 with revision 5 or 6.
        if ((((cipherMethod == CipherMethod.AES) 
                    || (GetKeyLength() == KeyLength.Key256Bit)) 
                    || (GetKeyLength() == KeyLength.Key256BitRevision6))) {
            if (((revision > 0) 
                        && (flag == true))) {
                value.SetInt(StringResolver.Decode(-75685821), revision);
            }
            else {
                value.SetInt(StringResolver.Decode(-75685821), ((int)(keyLength) + 2));
            }
            if (((version > 0) 
                        && (flag == true))) {
                value.SetInt(StringResolver.Decode(-75685825), version);
            }
            else {
                value.SetInt(StringResolver.Decode(-75685825), ((int)(keyLength) + 2));
            }
            if ((GetKeyLength() == KeyLength.Key256BitRevision6)) {
                value.SetInt(StringResolver.Decode(-75685825), 5);
                value.SetInt(StringResolver.Decode(-75685821), 6);
            }
            else if ((GetKeyLength() == KeyLength.Key256Bit)) {
                value.SetInt(StringResolver.Decode(-75685825), 5);
                value.SetInt(StringResolver.Decode(-75685821), 5);
            }
            // With metadata encryption both filter names refer to one filter name and the string
            // setting is written; otherwise both refer to another name and the third entry is
            // removed.
            if ((encryptMetadata == true)) {
                value.SetKeyText(StringResolver.Decode(-75938984), StringResolver.Decode(-75517994));
                value.SetKeyText(StringResolver.Decode(-75938985), StringResolver.Decode(-75517994));
                value.SetKeyText(StringResolver.Decode(-75938974), StringResolver.Decode(-75582384));
                value.SetBool(StringResolver.Decode(-75569477), encryptStrings);
            }
            else {
                value.SetKeyText(StringResolver.Decode(-75938984), StringResolver.Decode(-75582384));
                value.SetKeyText(StringResolver.Decode(-75938985), StringResolver.Decode(-75582384));
                if ((value.ContainsKey2(StringResolver.Decode(-75938974)) == true)) {
                    value.Remove(StringResolver.Decode(-75938974));
                }
            }
            // A false encryptStrings is recorded only if no entry exists yet. A true value removes
            // an existing entry unless metadata encryption wrote it.
            if ((encryptStrings == false)) {
                if ((value.ContainsKey3(new PdfName(StringResolver.Decode(-75569477))) == false)) {
                    value.SetBool(StringResolver.Decode(-75569477), encryptStrings);
                }
            }
            else if (((GetEncryptMetadata() == false) 
                        && (value.ContainsKey3(new PdfName(StringResolver.Decode(-75569477))) == true))) {
                value.Remove(StringResolver.Decode(-75569477));
            }
            // The crypt filter dictionary is rebuilt on every write from the current settings.
            value.SetEntry(StringResolver.Decode(-75519596), new PropertyBag3(CreateCryptFilters()));
            // Only the 256-bit modes store the wrapped file keys and the permissions block.
            if (((GetKeyLength() == KeyLength.Key256Bit) 
                        || (GetKeyLength() == KeyLength.Key256BitRevision6))) {
                value.SetEntry(StringResolver.Decode(-75939277), new TextValue(userEncryptedKey));
                value.SetEntry(StringResolver.Decode(-75749107), new TextValue(ownerEncryptedKey));
                value.SetEntry(StringResolver.Decode(-75619217), new TextValue(permsEntry));
            }
        }
        else {
            // The RC4 branch reuses stored values only when flag is false, and otherwise derives
            // revision as keyLength plus 1 and version as keyLength.
            if (((revision > 0) 
                        && (flag == false))) {
                value.SetInt(StringResolver.Decode(-75685821), revision);
            }
            else {
                value.SetInt(StringResolver.Decode(-75685821), ((int)(keyLength) + 1));
            }
            if (((version > 0) 
                        && (flag == false))) {
                value.SetInt(StringResolver.Decode(-75685825), version);
            }
            else {
                value.SetInt(StringResolver.Decode(-75685825), (int)(keyLength));
            }
        }
        value.SetVisible(false);
    }
    
    /// <summary>
    /// Converts each character to one byte and pads or cuts the result to 32 bytes. Example: "abc"
    /// becomes 3 bytes followed by the first 29 pad bytes.
    /// </summary>
    private byte[] PadPassword(string password) {
        if ((password == null)) {
            throw new System.ArgumentNullException(StringResolver.Decode(-75939627));
        }
        byte[] array;
        array = GetLatin1Bytes(password);
        return PadBytes(array);
    }
    
    /// <summary>
    /// Each character keeps only its low byte, so U+0100 becomes 0 and characters beyond Latin-1
    /// lose information. Null input returns null.
    /// </summary>
    private byte[] GetLatin1Bytes(string text) {
        if ((text == null)) {
            return null;
        }
        int length;
        length = text.Length;
        byte[] array;
        array = new byte[length];
        int num;
        num = 0;
        while ((num < length)) {
            array[num] = ((byte)(text[num]));
            num = (num + 1);
        }
        return array;
    }
    
    /// <summary>
    /// Inputs of 32 bytes or more are cut to 32 bytes; shorter ones are followed by the start of
    /// the pad table. Example: an empty array yields the whole 32-byte table.
    /// </summary>
    private byte[] PadBytes(byte[] bytes) {
        if ((bytes == null)) {
            throw new System.ArgumentNullException(StringResolver.Decode(-75939616));
        }
        byte[] array;
        array = new byte[32];
        int num;
        num = bytes.Length;
        if ((0 < num)) {
            System.Array.Copy(bytes, 0, array, 0, System.Math.Min(num, 32));
        }
        if ((num < 32)) {
            System.Array.Copy(GetTerminatorBytes(), 0, array, num, (32 - num));
        }
        return array;
    }
    
    private byte[] Rc4Transform(byte[] data, byte[] key) {
        return Rc4Transform(data, key, key.Length);
    }
    
    /// <summary>
    /// length limits how many key bytes Rc4Init cycles through, and the parameter is then reused as
    /// the data length. The output has the same length as the input, and encrypting and decrypting
    /// are the same operation.
    /// </summary>
    private byte[] Rc4Transform(byte[] data, byte[] key, int length) {
        byte[] array;
        array = new byte[data.Length];
        Rc4Init(key, length);
        length = data.Length;
        int num;
        num = 0;
        int num2;
        num2 = 0;
        int num3;
        num3 = 0;
        while ((num3 < length)) {
            num = ((num + 1) 
                        % 256);
            num2 = ((num2 + GetOwnerKey()[num]) 
                        % 256);
            byte num4;
            num4 = GetOwnerKey()[num];
            GetOwnerKey()[num] = GetOwnerKey()[num2];
            GetOwnerKey()[num2] = num4;
            int num5;
            num5 = ((GetOwnerKey()[num] + GetOwnerKey()[num2]) 
                        % 256);
            byte num6;
            num6 = GetOwnerKey()[num5];
            array[num3] = ((byte)((data[num3] ^ num6)));
            num3 = (num3 + 1);
        }
        return array;
    }
    
    /// <summary>
    /// Output is a fresh random 16-byte IV followed by the CBC output of Update and Finish, so
    /// every call gives different bytes for the same data.
    /// </summary>
    private byte[] AesEncrypt(byte[] data, byte[] key) {
        System.IO.MemoryStream stream;
        stream = new System.IO.MemoryStream();
        byte[] array;
        array = null;
        byte[] array2;
        array2 = CreateInitVector();
        CbcCipher engine;
        engine = new CbcCipher(key, array2, true);
        stream.Write(array2, 0, array2.Length);
        array = new byte[engine.GetUpdateLength(data.Length)];
        engine.Update(data, 0, data.Length, array, 0);
        stream.Write(array, 0, array.Length);
        array = new byte[engine.GetOutputLength()];
        engine.Finish(array);
        stream.Write(array, 0, array.Length);
        stream.Dispose();
        byte[] array3;
        array3 = stream.ToArray();
        return array3;
    }
    
    /// <summary>
    /// The first 16 bytes are taken as the IV. Input of 16 bytes or fewer is returned unchanged,
    /// without decryption.
    /// </summary>
    private byte[] AesDecrypt(byte[] data, byte[] key) {
        System.IO.MemoryStream stream;
        stream = new System.IO.MemoryStream();
        byte[] array;
        array = new byte[16];
        int num;
        num = data.Length;
        int num2;
        num2 = 0;
        int num3;
        num3 = System.Math.Min((array.Length - num2), num);
        System.Array.Copy(data, 0, array, num2, num3);
        num = (num - num3);
        num2 = (num2 + num3);
        if (((num2 == array.Length) 
                    && (num > 0))) {
            CbcCipher engine;
            engine = new CbcCipher(key, array, false);
            byte[] array2;
            array2 = new byte[engine.GetUpdateLength(num)];
            engine.Update(data, num2, num, array2, 0);
            stream.Write(array2, 0, array2.Length);
            array2 = new byte[engine.GetOutputLength()];
            // Finish reports how many bytes it really produced, so the buffer is trimmed when that
            // is fewer than GetOutputLength().
            num = engine.Finish(array2);
            if ((array2.Length != num)) {
                byte[] array3;
                array3 = new byte[num];
                System.Array.Copy(array2, 0, array3, 0, num);
                stream.Write(array3, 0, array3.Length);
            }
            else {
                stream.Write(array2, 0, array2.Length);
            }
        }
        else {
            return data;
        }
        stream.Dispose();
        return stream.ToArray();
    }
    
    private byte[] AesEncryptWithFileKey(byte[] data) {
        byte[] array;
        array = AesEncrypt(data, fileKey);
        return array;
    }
    
    private byte[] AesDecryptWithFileKey(byte[] data) {
        byte[] array;
        array = AesDecrypt(data, fileKey);
        return array;
    }
    
    private byte[] CreateInitVector() {
        byte[] array;
        array = new byte[16];
        FillRandom(array);
        return array;
    }
    
    /// <summary>
    /// Builds the RC4 state in the shared table by repeating the first length key bytes over 256
    /// positions and swapping entries. Example: with length 10, positions 0, 10, 20 and so on take
    /// key byte 0.
    /// </summary>
    private void Rc4Init(byte[] key, int length) {
        byte[] array;
        array = new byte[256];
        int j;
        for (j = 0; (j < 256); j = (j + 1)) {
            array[j] = key[(j % length)];
            GetOwnerKey()[j] = ((byte)(j));
        }
        int index;
        index = 0;
        int k;
        for (k = 0; (k < 256); k = (k + 1)) {
            index = (((index + GetOwnerKey()[k]) 
                        + array[k]) 
                        % 256);
            byte num3;
            num3 = GetOwnerKey()[k];
            GetOwnerKey()[k] = GetOwnerKey()[index];
            GetOwnerKey()[index] = num3;
        }
    }
    
    /// <summary>
    /// A length read from a file wins: keyBits 128 gives 16. Otherwise 40-bit gives 5, 128-bit
    /// gives 16, and both 256-bit modes give 32.
    /// </summary>
    protected internal int GetKeyLengthBytes() {
        if ((keyBits != 0)) {
            return (keyBits / 8);
        }
        else {
            if ((GetKeyLength() == KeyLength.Key40Bit)) {
                return 5;
            }
            else if ((GetKeyLength() == KeyLength.Key128Bit)) {
                return 16;
            }
            else {
                return 32;
            }
        }
    }
    
    /// <summary>
    /// Encrypts the padded owner password with RC4 under a key from ComputeOwnerRc4Key, built from
    /// the user password or, if that is empty, the owner password. From revision 3 on it adds 19
    /// passes with the key XORed by 1 to 19.
    /// </summary>
    private byte[] ComputeOwnerEntryLegacy() {
        string text;
        text = ((GetUserPassword() == null) 
                    || (GetUserPassword().Length == 0)) 
                    ? GetOwnerPassword() : GetUserPassword();
        byte[] key;
        key = ComputeOwnerRc4Key(text);
        byte[] padded;
        padded = PadPassword(GetOwnerPassword());
        byte[] array;
        array = Rc4Transform(padded, key, key.Length);
        if ((GetEffectiveRevision() > 2)) {
            byte[] roundKey;
            roundKey = key;
            byte b;
            b = 1;
            while ((b < 20)) {
                roundKey = XorBytes(key, b);
                array = Rc4Transform(array, roundKey, roundKey.Length);
                b = ((byte)((b + 1)));
            }
        }
        return array;
    }
    
    /// <summary>
    /// A null password is treated as empty. The UTF-8 bytes are cut to 127 unless passwordMode is
    /// 2.
    /// </summary>
    private byte[] PreparePasswordBytes(string pass) {
        if ((pass == null)) {
            pass = string.Empty;
        }
        if ((passwordMode == 0)) {
            pass = UnicodeLabelPreparer.PrepareLabel(pass);
        }
        byte[] array;
        array = System.Text.Encoding.UTF8.GetBytes(pass);
        if ((array.Length > 127)) {
            if ((passwordMode != 2)) {
                byte[] array2 = new byte[127];
                System.Array.Copy(array, array2, 127);
                array = array2;
            }
        }
        return array;
    }
    
    /// <summary>
    /// Each round repeats password, current hash and, when a 48-byte user key is given, those 48
    /// bytes 64 times, then encrypts the sequence with AES-CBC using the first 16 hash bytes as key
    /// and the next 16 as IV. The result picks the next hash. The loop runs at least 64 rounds, and
    /// the output is cut to 32 bytes.
    /// </summary>
    private byte[] ComputeHardenedHash(byte[] input, byte[] password, byte[] userKey) {
        byte[] result;
        try {
            byte[] hash;
            hash = new System.Security.Cryptography.SHA256Managed().ComputeHash(input);
            byte[] encrypted;
            encrypted = null;
            int round;
            round = 0;
            // On the first pass round is 0, so the null encrypted array is never read. From round
            // 64 on, the loop continues while the last encrypted byte exceeds round minus 32; for
            // example, after round 64 it stops once that byte is 32 or less.
            while (((round < 64) 
                        || ((encrypted[(encrypted.Length - 1)] & 255) > (round - 32)))) {
                bool withUserKey;
                withUserKey = ((userKey != null) 
                            && (userKey.Length >= 48));
                byte[] sequence;
                if (withUserKey) {
                    sequence = new byte[(64 * ((password.Length + hash.Length) + 48))];
                }
                else {
                    sequence = new byte[(64 * (password.Length + hash.Length))];
                }
                int offset;
                offset = 0;
                try {
                    int repeat;
                    for (repeat = 0; (repeat < 64); repeat = (repeat + 1)) {
                        Array.Copy(password, 0, sequence, offset, password.Length);
                        offset = (offset + password.Length);
                        Array.Copy(hash, 0, sequence, offset, hash.Length);
                        offset = (offset + hash.Length);
                        if (withUserKey) {
                            Array.Copy(userKey, 0, sequence, offset, 48);
                            offset = (offset + 48);
                        }
                    }
                }
                catch (System.Exception ex) {
                    throw new System.Exception(ex.Message);
                }
                byte[] matrix;
                matrix = new byte[16];
                byte[] chainBlock;
                chainBlock = new byte[16];
                Array.Copy(hash, 0, matrix, 0, 16);
                Array.Copy(hash, 16, chainBlock, 0, 16);
                Rijndael cryptor;
                cryptor = Rijndael.Create();
                cryptor.Mode = CipherMode.CBC;
                // Assigning the 16-byte Key afterwards resets the algorithm to a 128-bit key size,
                // so this KeySize line does not decide the cipher strength.
                cryptor.KeySize = 256;
                cryptor.Key = matrix;
                cryptor.IV = chainBlock;
                // No padding is needed, because the 64 repetitions make the sequence length a
                // multiple of 16 bytes.
                cryptor.Padding = PaddingMode.None;
                MemoryStream memory;
                memory = new System.IO.MemoryStream();
                CryptoStream aes;
                aes = new CryptoStream(memory, cryptor.CreateEncryptor(matrix,
                    chainBlock), CryptoStreamMode.Write);
                aes.Write(sequence, 0, sequence.Length);
                aes.Close();
                memory.Dispose();
                encrypted = memory.ToArray();
                byte[] buffer;
                buffer = new byte[16];
                Array.Copy(encrypted, 0, buffer, 0, 16);
                LargeInteger number;
                // The first 16 encrypted bytes are read as a LargeInteger and reduced mod 3. Abs
                // keeps a negative remainder within index 0 to 2 of hashAlgorithmNames.
                number = new LargeInteger(buffer);
                LargeInteger divisor;
                divisor = new LargeInteger(3L);
                LargeInteger remainder;
                remainder = number % divisor;
                string algorithm;
                algorithm = hashAlgorithmNames[System.Math.Abs(remainder.ToInt32())];
                if ((algorithm == StringResolver.Decode(-75934110))) {
                    SHA256Managed sha2;
                    sha2 = new System.Security.Cryptography.SHA256Managed();
                    hash = sha2.ComputeHash(encrypted);
                }
                else if ((algorithm == StringResolver.Decode(-75934084))) {
                    SHA384Managed sha384;
                    sha384 = new System.Security.Cryptography.SHA384Managed();
                    hash = sha384.ComputeHash(encrypted);
                }
                else {
                    SHA512Managed sha5;
                    sha5 = new System.Security.Cryptography.SHA512Managed();
                    hash = sha5.ComputeHash(encrypted);
                }
                round = (round + 1);
            }
            // SHA-384 and SHA-512 results are cut to 32 bytes, so the caller gets an AES-256 key
            // size in every case.
            if ((hash.Length > 32)) {
                byte[] key;
                key = new byte[32];
                Array.Copy(hash, 0, key, 0, 32);
                result = key;
            }
            else {
                result = hash;
            }
        }
        catch (System.Exception ex) {
            throw new System.IO.IOException(ex.Message);
        }
        return result;
    }
    
    /// <summary>
    /// Builds the 48-byte revision 5 owner entry: SHA-256 of the prepared password, the first 8
    /// fresh owner salt bytes and the whole userEntry, followed by both 8-byte salts. userEntry
    /// must already be computed, which EnsureEntries ensures by calling the user entry first.
    /// </summary>
    private byte[] ComputeOwnerEntryRevision5() {
        byte[] vs;
        vs = new byte[8];
        byte[] validationSalt;
        validationSalt = new byte[8];
        ownerSalts = new byte[16];
        FillRandom(ownerSalts);
        // An empty user password is replaced by the owner password through the setter, which
        // clears entriesComputed; EnsureEntries sets it again once all entries are built.
        if (string.IsNullOrEmpty(GetUserPassword())) {
            SetUserPassword(GetOwnerPassword());
        }
        string text;
        text = ((GetUserPassword() == null) 
                    || (GetUserPassword().Length == 0)) 
                    ? GetOwnerPassword() : GetUserPassword();
        byte[] password;
        password = PreparePasswordBytes(text);
        Array.Copy(ownerSalts, 0, vs, 0, 8);
        Array.Copy(ownerSalts, 8, validationSalt, 0, 8);
        byte[] array2;
        array2 = new byte[password.Length + vs.Length + userEntry.Length];
        Array.Copy(password, 0, array2, 0, password.Length);
        Array.Copy(vs, 0, array2, password.Length, vs.Length);
        Array.Copy(userEntry, 0, array2, password.Length + vs.Length, userEntry.Length);
        byte[] array3;
        array3 = GetSha256Hasher().ComputeHash(array2);
        byte[] array4;
        array4 = new byte[array3.Length + vs.Length + validationSalt.Length];
        Array.Copy(array3, 0, array4, 0, array3.Length);
        Array.Copy(vs, 0, array4, array3.Length, vs.Length);
        Array.Copy(validationSalt, 0, array4, array3.Length + vs.Length, validationSalt.Length);
        return array4;
    }
    
    /// <summary>
    /// Builds the revision 6 owner entry from a hardened hash over password, hash salt and
    /// userEntry, stored as 32 hash bytes and two 8-byte salts. It then wraps fileKey under a
    /// second hardened hash over password, key salt and userEntry. EnsureEntries calls it after
    /// GenerateFileKey and the user entries, whose results it reads.
    /// </summary>
    private void ComputeOwnerEntriesRevision6() {
        byte[] hashSalt;
        hashSalt = new byte[8];
        byte[] keySalt;
        keySalt = new byte[8];
        byte[] hash;
        hash = null;
        if (string.IsNullOrEmpty(GetUserPassword())) {
            SetUserPassword(GetOwnerPassword());
        }
        string text;
        text = ((GetUserPassword() == null) 
                    || (GetUserPassword().Length == 0)) 
                    ? GetOwnerPassword() : GetUserPassword();
        byte[] array2;
        array2 = PreparePasswordBytes(text);
        FillRandom(hashSalt);
        FillRandom(keySalt);
        byte[] array4;
        array4 = new byte[array2.Length + hashSalt.Length + userEntry.Length];
        Array.Copy(array2, 0, array4, 0, array2.Length);
        Array.Copy(hashSalt, 0, array4, array2.Length, hashSalt.Length);
        Array.Copy(userEntry, 0, array4, array2.Length + hashSalt.Length, userEntry.Length);
        hash = ComputeHardenedHash(array4, array2, userEntry);
        ownerEntry = new byte[hash.Length + hashSalt.Length + keySalt.Length];
        Array.Copy(hash, 0, ownerEntry, 0, hash.Length);
        Array.Copy(hashSalt, 0, ownerEntry, hash.Length, hashSalt.Length);
        Array.Copy(keySalt, 0, ownerEntry, hash.Length + hashSalt.Length, keySalt.Length);
        hash = new byte[array2.Length + keySalt.Length + userEntry.Length];
        Array.Copy(array2, 0, hash, 0, array2.Length);
        Array.Copy(keySalt, 0, hash, array2.Length, keySalt.Length);
        Array.Copy(userEntry, 0, hash, array2.Length + keySalt.Length, userEntry.Length);
        hash = ComputeHardenedHash(hash, array2, userEntry);
        Rijndael cryptor;
        cryptor = Rijndael.Create();
        cryptor.Mode = CipherMode.CBC;
        cryptor.KeySize = 256;
        cryptor.Key = hash;
        // A zero IV with no padding is allowed here because fileKey is exactly 32 bytes, two whole
        // AES blocks, so the wrapped key is also 32 bytes.
        cryptor.IV = new byte[16];
        cryptor.Padding = PaddingMode.None;
        MemoryStream writeStream;
        writeStream = new System.IO.MemoryStream();
        CryptoStream aes;
        aes = new CryptoStream(writeStream, cryptor.CreateEncryptor(
            cryptor.Key, cryptor.IV), CryptoStreamMode.Write);
        aes.Write(fileKey, 0, fileKey.Length);
        aes.Close();
        writeStream.Dispose();
        ownerEncryptedKey = writeStream.ToArray();
    }
    
    /// <summary>
    /// The wrapping key is SHA-256 of the prepared user password, the last 8 owner salt bytes and
    /// userEntry. It needs ownerSalts from ComputeOwnerEntryRevision5 and the fileKey generated
    /// just before.
    /// </summary>
    private byte[] ComputeOwnerEncryptedKey() {
        byte[] vs;
        vs = new byte[8];
        byte[] buf;
        buf = new byte[8];
        byte[] array2;
        array2 = PreparePasswordBytes(userPassword);
        Array.Copy(ownerSalts, 0, vs, 0, 8);
        Array.Copy(ownerSalts, 8, buf, 0, 8);
        byte[] array4;
        array4 = new byte[array2.Length + vs.Length + userEntry.Length];
        Array.Copy(array2, 0, array4, 0, array2.Length);
        Array.Copy(buf, 0, array4, array2.Length, vs.Length);
        Array.Copy(userEntry, 0, array4, array2.Length + vs.Length, userEntry.Length);
        byte[] hash;
        hash = GetSha256Hasher().ComputeHash(array4);
        Rijndael cryptor;
        cryptor = Rijndael.Create();
        cryptor.Mode = CipherMode.CBC;
        cryptor.KeySize = 256;
        cryptor.Key = hash;
        cryptor.IV = new byte[16];
        cryptor.Padding = PaddingMode.None;
        MemoryStream writeStream;
        writeStream = new System.IO.MemoryStream();
        CryptoStream aes;
        aes = new CryptoStream(writeStream, cryptor.CreateEncryptor(), CryptoStreamMode.Write);
        aes.Write(fileKey, 0, fileKey.Length);
        aes.Close();
        writeStream.Dispose();
        return writeStream.ToArray();
    }
    
    /// <summary>
    /// MD5 of the padded password, hashed 50 more times from revision 3 on, then cut to the key
    /// length. Example: a 40-bit key keeps the first 5 of the 16 hash bytes.
    /// </summary>
    private byte[] ComputeOwnerRc4Key(string password) {
        byte[] array;
        array = PadPassword(password);
        byte[] array2;
        array2 = null;
        array2 = GetMd5Hasher().ComputeHash(array);
        if ((GetEffectiveRevision() > 2)) {
            int num;
            for (num = 0; (num < 50); num = (num + 1)) {
                array2 = GetMd5Hasher().ComputeHash(array2);
            }
        }
        byte[] array3;
        array3 = new byte[GetKeyLengthBytes()];
        System.Array.Copy(array2, array3, array3.Length);
        return array3;
    }
    
    /// <summary>
    /// Recovers fileKey for revision 5. With ownerSalts set, the key is SHA-256 of password, the
    /// last 8 owner salt bytes and the first 48 userEntry bytes, and ownerEncryptedKey is
    /// decrypted; otherwise userSalts and userEncryptedKey are used. Callers clear ownerSalts to
    /// force the user path.
    /// </summary>
    private void DecryptFileKeyRevision5(string password) {
        byte[] keyHash;
        keyHash = null;
        byte[] encrypted;
        encrypted = null;
        if ((ownerSalts != null)) {
            byte[] vs;
            vs = new byte[8];
            byte[] buf;
            buf = new byte[8];
            byte[] passwordBytes;
            passwordBytes = PreparePasswordBytes(password);
            byte[] userKey;
            userKey = new byte[48];
            Array.Copy(userEntry, 0, userKey, 0, 48);
            Array.Copy(ownerSalts, 0, vs, 0, 8);
            Array.Copy(ownerSalts, 8, buf, 0, 8);
            byte[] array2;
            array2 = new byte[passwordBytes.Length + vs.Length + userKey.Length];
            Array.Copy(passwordBytes, 0, array2, 0, passwordBytes.Length);
            Array.Copy(buf, 0, array2, passwordBytes.Length, buf.Length);
            Array.Copy(userKey, 0, array2, passwordBytes.Length + vs.Length, userKey.Length);
            keyHash = GetSha256Hasher().ComputeHash(array2);
            encrypted = ownerEncryptedKey;
        }
        else if ((userSalts != null)) {
            byte[] vs;
            vs = new byte[8];
            byte[] buf;
            buf = new byte[8];
            byte[] passwordBytes;
            passwordBytes = PreparePasswordBytes(password);
            Array.Copy(userSalts, 0, vs, 0, 8);
            Array.Copy(userSalts, 8, buf, 0, 8);
            byte[] array2;
            array2 = new byte[passwordBytes.Length + buf.Length];
            Array.Copy(passwordBytes, 0, array2, 0, passwordBytes.Length);
            Array.Copy(buf, 0, array2, passwordBytes.Length, buf.Length);
            keyHash = GetSha256Hasher().ComputeHash(array2);
            encrypted = userEncryptedKey;
        }
        Rijndael cryptor;
        cryptor = Rijndael.Create();
        cryptor.Mode = CipherMode.CBC;
        cryptor.KeySize = 256;
        cryptor.Key = keyHash;
        cryptor.IV = new byte[16];
        cryptor.Padding = PaddingMode.None;
        MemoryStream writeStream;
        writeStream = new System.IO.MemoryStream();
        CryptoStream aes;
        aes = new CryptoStream(writeStream, cryptor.CreateDecryptor(), CryptoStreamMode.Write);
        aes.Write(encrypted, 0, encrypted.Length);
        aes.Close();
        writeStream.Dispose();
        fileKey = writeStream.ToArray();
    }
    
    /// <summary>
    /// Takes the key salt from ownerEntry bytes 40 to 47, hashes it with up to 48 userEntry bytes
    /// through ComputeHardenedHash, and decrypts ownerEncryptedKey into fileKey. It runs even for a
    /// wrong password, so fileKey then holds unusable bytes.
    /// </summary>
    private void DecryptFileKeyWithOwnerRevision6(string password) {
        byte[] validationSalt;
        validationSalt = new byte[8];
        byte[] pass;
        pass = PreparePasswordBytes(password);
        Array.Copy(ownerEntry, 40, validationSalt, 0, 8);
        int userKeyLength;
        userKeyLength = 48;
        if ((userEntry.Length < 48)) {
            userKeyLength = userEntry.Length;
        }
        byte[] array3;
        array3 = new byte[pass.Length + validationSalt.Length + userKeyLength];
        Array.Copy(pass, 0, array3, 0, pass.Length);
        Array.Copy(validationSalt, 0, array3, pass.Length, validationSalt.Length);
        Array.Copy(userEntry, 0, array3, (pass.Length + validationSalt.Length), userKeyLength);
        byte[] key;
        key = ComputeHardenedHash(array3, pass, userEntry);
        byte[] array5;
        array5 = ownerEncryptedKey;
        try {
            Rijndael cryptor;
            cryptor = Rijndael.Create();
            cryptor.Mode = CipherMode.CBC;
            cryptor.KeySize = 256;
            cryptor.Key = key;
            cryptor.IV = new byte[16];
            cryptor.Padding = PaddingMode.None;
            MemoryStream writeStream;
            writeStream = new System.IO.MemoryStream();
            CryptoStream aes;
            aes = new CryptoStream(writeStream, cryptor.CreateDecryptor(cryptor.Key, cryptor.IV),
                CryptoStreamMode.Write);
            aes.Write(array5, 0, array5.Length);
            aes.Close();
            writeStream.Dispose();
            fileKey = writeStream.ToArray();
        }
        catch (System.Exception ex) {
            throw new System.Exception(ex.Message);
        }
    }
    
    /// <summary>
    /// Same as the owner version but with the salt from userEntry bytes 40 to 47 and no user-key
    /// bytes in the hardened hash; the result replaces fileKey.
    /// </summary>
    private void DecryptFileKeyWithUserRevision6(string password) {
        byte[] pass;
        pass = null;
        byte[] array2;
        array2 = new byte[8];
        Array.Copy(userEntry, 40, array2, 0, 8);
        pass = PreparePasswordBytes(password);
        byte[] array3;
        array3 = new byte[pass.Length + array2.Length];
        Array.Copy(pass, 0, array3, 0, pass.Length);
        Array.Copy(array2, 0, array3, pass.Length, array2.Length);
        byte[] key;
        key = ComputeHardenedHash(array3, pass, null);
        byte[] array4;
        array4 = userEncryptedKey;
        try {
            Rijndael cryptor;
            cryptor = Rijndael.Create();
            cryptor.Mode = CipherMode.CBC;
            cryptor.KeySize = 256;
            cryptor.Key = key;
            cryptor.IV = new byte[16];
            cryptor.Padding = PaddingMode.None;
            MemoryStream writeStream;
            writeStream = new System.IO.MemoryStream();
            CryptoStream aes;
            aes = new CryptoStream(writeStream, cryptor.CreateDecryptor(cryptor.Key, cryptor.IV),
                CryptoStreamMode.Write);
            aes.Write(array4, 0, array4.Length);
            aes.Close();
            writeStream.Dispose();
            fileKey = writeStream.ToArray();
        }
        catch (System.Exception ex) {
            throw new System.Exception(ex.Message);
        }
    }
    
    /// <summary>
    /// XORs every byte with the same value. Example: {0x10, 0x20} with 3 gives {0x13, 0x23}. The
    /// RC4 loops use it to vary the key in each pass.
    /// </summary>
    private byte[] XorBytes(byte[] bytes, byte value) {
        if ((bytes == null)) {
            throw new System.ArgumentNullException(StringResolver.Decode(-75939585));
        }
        byte[] array;
        array = new byte[bytes.Length];
        int num;
        int num2;
        num = 0;
        num2 = bytes.Length;
        while ((num < num2)) {
            array[num] = ((byte)((bytes[num] ^ value)));
            num = (num + 1);
        }
        return array;
    }
    
    /// <summary>
    /// MD5 over the padded password (32 bytes), ownerValue, permissionFlags as four little-endian
    /// bytes and the 16-byte document ID, plus four 0xFF bytes when strings are not encrypted from
    /// revision 4 on. Example: flags -3904 add C0 F0 FF FF. From revision 3 on, the first n bytes
    /// are hashed 50 more times; the key is the first n bytes.
    /// </summary>
    private byte[] ComputeEncryptionKey(string password, byte[] ownerValue) {
        if ((password == null)) {
            throw new System.ArgumentNullException(StringResolver.Decode(-75939702));
        }
        if ((ownerValue == null)) {
            throw new System.ArgumentNullException(StringResolver.Decode(-75939711));
        }
        byte[] array;
        array = PadPassword(password);
        var buffer = new System.Collections.Generic.List<byte>();
        buffer.AddRange(array);
        buffer.AddRange(ownerValue);
        byte[] array4;
        array4 = new byte[] {
                ((byte)(permissionFlags)),
                ((byte)((permissionFlags >> 8))),
                ((byte)((permissionFlags >> 16))),
                ((byte)((permissionFlags >> 24)))};
        buffer.AddRange(array4);
        buffer.AddRange(GetDocumentId());
        int num;
        // The revision that decides the 0xFF bytes comes from the file override if present;
        // otherwise it is derived from keyLength, one higher for AES.
        if ((revisionOverride != 0)) {
            num = GetEffectiveRevision();
        }
        else {
            if ((cipherMethod == CipherMethod.AES)) {
                num = ((int)(keyLength) + 2);
            }
            else {
                num = ((int)(keyLength) + 1);
            }
        }
        if (((num > 3) 
                    && (GetEncryptStrings() == false))) {
            buffer.Add(255);
            buffer.Add(255);
            buffer.Add(255);
            buffer.Add(255);
        }
        byte[] sum;
        sum = buffer.ToArray();
        array = null;
        if ((GetMd5Hasher() == null)) {
            throw new System.NotSupportedException(StringResolver.Decode(-75939131));
        }
        array = GetMd5Hasher().ComputeHash(sum);
        int num2;
        num2 = GetKeyLengthBytes();
        if ((GetEffectiveRevision() > 2)) {
            int num3;
            for (num3 = 0; (num3 < 50); num3 = (num3 + 1)) {
                byte[] array6;
                array6 = new byte[num2];
                System.Array.Copy(array, array6, array6.Length);
                array = GetMd5Hasher().ComputeHash(array6);
            }
        }
        SetEncryptionKey(new byte[GetKeyLengthBytes()]);
        System.Array.Copy(array, GetEncryptionKey(), GetEncryptionKey().Length);
        return GetEncryptionKey();
    }
    
    /// <summary>
    /// A new fileKey is made on every rebuild, so the wrapped keys and the permissions block must
    /// be computed after it each time.
    /// </summary>
    private void GenerateFileKey() {
        fileKey = new byte[32];
        FillRandom(fileKey);
    }
    
    /// <summary>
    /// Revision 2 encrypts the pad directly; every other revision uses the 20-pass scheme with the
    /// document ID.
    /// </summary>
    private byte[] ComputeUserEntry() {
        byte[] array;
        array = null;
        if ((GetEffectiveRevision() == 2)) {
            array = ComputeUserEntryRevision2();
        }
        else {
            array = ComputeUserEntryRevision3();
        }
        return array;
    }
    
    /// <summary>
    /// Builds the 48-byte revision 5 user entry: SHA-256 of the prepared ownerPassword field and
    /// the first 8 fresh user salt bytes, followed by both 8-byte salts.
    /// </summary>
    private byte[] ComputeUserEntryRevision5() {
        byte[] vs;
        vs = new byte[8];
        byte[] validationSalt;
        validationSalt = new byte[8];
        userSalts = new byte[16];
        FillRandom(userSalts);
        byte[] array4;
        array4 = PreparePasswordBytes(ownerPassword);
        Array.Copy(userSalts, 0, vs, 0, 8);
        Array.Copy(userSalts, 8, validationSalt, 0, 8);
        byte[] array5;
        array5 = new byte[array4.Length + vs.Length];
        Array.Copy(array4, 0, array5, 0, array4.Length);
        Array.Copy(vs, 0, array5, array4.Length, vs.Length);
        byte[] array6;
        array6 = GetSha256Hasher().ComputeHash(array5);
        byte[] array7;
        array7 = new byte[array6.Length + vs.Length + validationSalt.Length];
        Array.Copy(array6, 0, array7, 0, array6.Length);
        Array.Copy(vs, 0, array7, array6.Length, vs.Length);
        Array.Copy(validationSalt, 0, array7, array6.Length + vs.Length, validationSalt.Length);
        return array7;
    }
    
    /// <summary>
    /// Builds userEntry as a 32-byte hardened hash followed by the hash salt and the key salt, then
    /// wraps fileKey under a hardened hash of the password and key salt. fileKey must exist first.
    /// </summary>
    private void ComputeUserEntriesRevision6() {
        byte[] hashsalt;
        hashsalt = new byte[8];
        byte[] keysalt;
        keysalt = new byte[8];
        byte[] pass;
        pass = PreparePasswordBytes(ownerPassword);
        FillRandom(hashsalt);
        FillRandom(keysalt);
        byte[] array3;
        array3 = new byte[pass.Length + keysalt.Length];
        Array.Copy(pass, 0, array3, 0, pass.Length);
        Array.Copy(hashsalt, 0, array3, pass.Length, hashsalt.Length);
        array3 = ComputeHardenedHash(array3, pass, null);
        userEntry = new byte[array3.Length + hashsalt.Length + keysalt.Length];
        Array.Copy(array3, 0, userEntry, 0, array3.Length);
        Array.Copy(hashsalt, 0, userEntry, array3.Length, hashsalt.Length);
        Array.Copy(keysalt, 0, userEntry, array3.Length + hashsalt.Length, keysalt.Length);
        array3 = new byte[pass.Length + keysalt.Length];
        Array.Copy(pass, 0, array3, 0, pass.Length);
        Array.Copy(keysalt, 0, array3, pass.Length, keysalt.Length);
        array3 = ComputeHardenedHash(array3, pass, null);
        Rijndael cryptor;
        cryptor = Rijndael.Create();
        cryptor.Mode = CipherMode.CBC;
        cryptor.KeySize = 256;
        cryptor.Key = array3;
        cryptor.IV = new byte[16];
        cryptor.Padding = PaddingMode.None;
        MemoryStream writeStream;
        writeStream = new System.IO.MemoryStream();
        CryptoStream aes;
        aes = new CryptoStream(writeStream, cryptor.CreateEncryptor(), CryptoStreamMode.Write);
        aes.Write(fileKey, 0, fileKey.Length);
        aes.Close();
        writeStream.Dispose();
        userEncryptedKey = writeStream.ToArray();
    }
    
    /// <summary>
    /// Wraps fileKey under SHA-256 of the prepared ownerPassword field and the last 8 user salt
    /// bytes, using userSalts from ComputeUserEntryRevision5.
    /// </summary>
    private byte[] ComputeUserEncryptedKey() {
        byte[] vs;
        vs = new byte[8];
        byte[] buf;
        buf = new byte[8];
        byte[] pass;
        pass = PreparePasswordBytes(ownerPassword);
        Array.Copy(userSalts, 0, vs, 0, 8);
        Array.Copy(userSalts, 8, buf, 0, 8);
        byte[] array4;
        array4 = new byte[pass.Length + buf.Length];
        Array.Copy(pass, 0, array4, 0, pass.Length);
        Array.Copy(buf, 0, array4, pass.Length, buf.Length);
        byte[] array5;
        array5 = GetSha256Hasher().ComputeHash(array4);
        Rijndael cryptor;
        cryptor = Rijndael.Create();
        cryptor.Mode = CipherMode.CBC;
        cryptor.KeySize = 256;
        cryptor.Key = array5;
        cryptor.IV = new byte[16];
        cryptor.Padding = PaddingMode.None;
        MemoryStream writeStream;
        writeStream = new System.IO.MemoryStream();
        CryptoStream aes;
        aes = new CryptoStream(writeStream, cryptor.CreateEncryptor(), CryptoStreamMode.Write);
        aes.Write(fileKey, 0, fileKey.Length);
        aes.Close();
        writeStream.Dispose();
        byte[] array;
        array = writeStream.ToArray();
        return array;
    }
    
    /// <summary>
    /// Builds one 16-byte block: four little-endian flag bytes, four 0xFF bytes, one byte chosen by
    /// GetEncryptStrings, and seven fixed bytes. It encrypts the block with AES-ECB under fileKey;
    /// exactly one block, so no padding is needed. Example: flags -3904 start the block with C0 F0
    /// FF FF.
    /// </summary>
    private byte[] ComputePermsEntry() {
        byte[] vs;
        vs = new byte[16];
        byte[] sign;
        sign = new byte[4] {
                ((byte)(permissionFlags)),
                ((byte)((permissionFlags >> 8))),
                ((byte)((permissionFlags >> 16))),
                ((byte)((permissionFlags >> 24)))};
        Array.Copy(sign, 0, vs, 0, sign.Length);
        int num;
        num = sign.Length;
        vs[num++] = 255;
        vs[num++] = 255;
        vs[num++] = 255;
        vs[num++] = 255;
        if (GetEncryptStrings()) {
            vs[num++] = 84;
        }
        else {
            vs[num++] = 70;
        }
        vs[num++] = 97;
        vs[num++] = 100;
        vs[num++] = 98;
        vs[num++] = 98;
        vs[num++] = 98;
        vs[num++] = 98;
        vs[num++] = 98;
        Rijndael cryptor;
        cryptor = Rijndael.Create();
        cryptor.Mode = CipherMode.ECB;
        cryptor.KeySize = 256;
        cryptor.Key = fileKey;
        cryptor.IV = new byte[16];
        cryptor.Padding = PaddingMode.None;
        MemoryStream writeStream;
        writeStream = new System.IO.MemoryStream();
        CryptoStream aes;
        aes = new CryptoStream(writeStream, cryptor.CreateEncryptor(), CryptoStreamMode.Write);
        aes.Write(vs, 0, vs.Length);
        aes.Close();
        writeStream.Close();
        byte[] array5;
        array5 = writeStream.ToArray();
        return array5;
    }
    
    /// <summary>
    /// RC4-encrypts the 32-byte pad with encryptionKey, so ComputeEncryptionKey must run first; the
    /// result is 32 bytes.
    /// </summary>
    private byte[] ComputeUserEntryRevision2() {
        if ((GetEncryptionKey() == null)) {
            throw new System.ArgumentNullException(StringResolver.Decode(-75939684));
        }
        byte[] array;
        array = PadPassword(string.Empty);
        byte[] array2;
        array2 = Rc4Transform(array, GetEncryptionKey());
        return array2;
    }
    
    /// <summary>
    /// MD5 of the pad and the document ID, encrypted with RC4 once and then 19 more times with the
    /// key XORed by 1 to 19. PadBytes extends the 16-byte result to 32 with pad bytes, and
    /// CheckUserEntry compares only the first 16.
    /// </summary>
    private byte[] ComputeUserEntryRevision3() {
        if ((GetEncryptionKey() == null)) {
            throw new System.ArgumentNullException(StringResolver.Decode(-75939684));
        }
        var buffer = new System.Collections.Generic.List<byte>();
        byte[] array;
        array = PadPassword(string.Empty);
        buffer.AddRange(array);
        buffer.AddRange(GetDocumentId());
        byte[] sum;
        sum = buffer.ToArray();
        byte[] hash;
        hash = GetMd5Hasher().ComputeHash(sum);
        byte[] truncated;
        truncated = new byte[16];
        Array.Copy(hash, 0, truncated, 0, truncated.Length);
        byte[] array4;
        array4 = Rc4Transform(truncated, GetEncryptionKey());
        byte[] array5;
        array5 = GetEncryptionKey();
        byte a;
        a = 1;
        while ((a < 20)) {
            array5 = XorBytes(GetEncryptionKey(), a);
            array4 = Rc4Transform(array4, array5, array5.Length);
            a = ((byte)((a + 1)));
        }
        return PadBytes(array4);
    }
    
    /// <summary>
    /// Rebuilds every entry when stale. With no passwords, restricted permissions and no metadata
    /// encryption, a random user password is first generated from 16 random bytes in hex form, so
    /// restrictions still lead to encrypted output.
    /// </summary>
    private void EnsureEntries() {
        if ((entriesComputed == false)) {
            passwordMode = 0;
            if ((ownerPassword.Length == 0)) {
                if (((userPassword.Length == 0) 
                            && ((encryptMetadata == false) 
                            && (HasRestrictedPermissions() == true)))) {
                    byte[] array2;
                    array2 = new byte[16];
                    FillRandom(array2);
                    userPassword = System.BitConverter.ToString(array2).Replace(StringResolver.Decode(-75688555), string.Empty);
                }
            }
            // Revision 5 order matters: the owner entry hashes userEntry, and both wrapped keys
            // and the permissions block need the fileKey generated in between.
            if ((GetKeyLength() == KeyLength.Key256Bit)) {
                userEntry = ComputeUserEntryRevision5();
                ownerEntry = ComputeOwnerEntryRevision5();
                GenerateFileKey();
                userEncryptedKey = ComputeUserEncryptedKey();
                ownerEncryptedKey = ComputeOwnerEncryptedKey();
                permsEntry = ComputePermsEntry();
            }
            else if ((GetKeyLength() == KeyLength.Key256BitRevision6)) {
                GenerateFileKey();
                ComputeUserEntriesRevision6();
                ComputeOwnerEntriesRevision6();
                permsEntry = ComputePermsEntry();
            }
            else {
                if ((GetMd5Hasher() == null)) {
                    throw new System.NotSupportedException(StringResolver.Decode(-75939131));
                }
                // Legacy order matters: the encryption key hashes ownerEntry, and the user entry
                // is encrypted with that key.
                ownerEntry = ComputeOwnerEntryLegacy();
                encryptionKey = ComputeEncryptionKey(GetOwnerPassword(), ownerEntry);
                userEntry = ComputeUserEntry();
            }
            entriesComputed = true;
        }
    }
    
    /// <summary>
    /// Returns the full 16-byte MD5 for inputs of 16 bytes or fewer. Longer inputs are cut to the
    /// key length plus 5, capped at 16; for example, 21 bytes with a 16-byte key still give 16.
    /// </summary>
    private byte[] HashObjectKey(byte[] key) {
        if ((key == null)) {
            throw new System.ArgumentNullException(StringResolver.Decode(-75939680));
        }
        int num;
        num = key.Length;
        byte[] array;
        array = GetMd5Hasher().ComputeHash(key);
        byte[] array4;
        array4 = null;
        if ((num > 16)) {
            int num2;
            num2 = System.Math.Min((GetKeyLengthBytes() + 5), 16);
            array4 = new byte[num2];
            System.Array.Copy(array, 0, array4, 0, num2);
        }
        else {
            array4 = array;
        }
        return array4;
    }
    
    /// <summary>
    /// For legacy keys, derives encryptionKey from the candidate and compares the recomputed user
    /// entry: all 32 bytes at revision 2, the first 16 later. The derived key stays in
    /// encryptionKey, where TransformObjectData uses it after success.
    /// </summary>
    private bool CheckUserEntry(string pass) {
        if (((keyLength == KeyLength.Key256Bit) 
                    || (keyLength == KeyLength.Key256BitRevision6))) {
            return CheckUserEntryAes(pass);
        }
        else {
            encryptionKey = ComputeEncryptionKey(pass, ownerEntry);
            byte[] array2;
            array2 = ComputeUserEntry();
            bool flag;
            if ((GetEffectiveRevision() == 2)) {
                flag = BytesEqual(array2, userEntry);
            }
            else {
                flag = BytesEqualPrefix(array2, userEntry, 16);
            }
            return flag;
        }
    }
    
    /// <summary>
    /// For revision 6, compares a hardened hash of the password and userEntry bytes 32 to 39 with
    /// the first 32 bytes, unwrapping fileKey either way. For revision 5, compares SHA-256 of the
    /// password and the first 8 salt bytes, and unwraps only on a match.
    /// </summary>
    private bool CheckUserEntryAes(string pass) {
        byte[] vs;
        vs = new byte[8];
        byte[] validationSalt;
        validationSalt = new byte[8];
        byte[] array2;
        array2 = new byte[32];
        userSalts = new byte[16];
        if ((keyLength == KeyLength.Key256BitRevision6)) {
            byte[] array3;
            array3 = PreparePasswordBytes(pass);
            Array.Copy(userEntry, 0, array2, 0, 32);
            Array.Copy(userEntry, 32, vs, 0, 8);
            byte[] array5;
            array5 = new byte[array3.Length + vs.Length];
            Array.Copy(array3, 0, array5, 0, array3.Length);
            Array.Copy(vs, 0, array5, array3.Length, vs.Length);
            byte[] array4;
            array4 = ComputeHardenedHash(array5, array3, null);
            DecryptFileKeyWithUserRevision6(pass);
            return BytesEqual(array4, array2);
        }
        else {
            byte[] array6;
            array6 = PreparePasswordBytes(pass);
            Array.Copy(userEntry, 0, array2, 0, array2.Length);
            Array.Copy(userEntry, 32, userSalts, 0, 16);
            Array.Copy(userSalts, 0, vs, 0, vs.Length);
            Array.Copy(userSalts, vs.Length, validationSalt, 0, validationSalt.Length);
            byte[] array7;
            array7 = new byte[array6.Length + vs.Length];
            Array.Copy(array6, 0, array7, 0, array6.Length);
            Array.Copy(vs, 0, array7, array6.Length, vs.Length);
            byte[] array8;
            array8 = new byte[32];
            array8 = GetSha256Hasher().ComputeHash(array7);
            bool result;
            result = false;
            int num;
            if ((array8.Length == array2.Length)) {
                // The loop stops at the first differing byte, so reaching the full length means
                // every byte matched.
                for (num = 0; ((num < array8.Length) 
                            && (array8[num] == array2[num])); num = (num + 1)) {
                }
                if ((num == array8.Length)) {
                    result = true;
                }
            }
            if (result) {
                DecryptFileKeyRevision5(pass);
            }
            return result;
        }
    }
    
    /// <summary>
    /// For legacy keys, decrypts ownerEntry with an RC4 key derived from the candidate: once at
    /// revision 2, or 20 passes with the key XORed by 19 down to 0. It reads the result as a
    /// password and accepts the candidate only if that password passes CheckUserEntry.
    /// </summary>
    private bool CheckOwnerEntry(string pass) {
        if (((keyLength == KeyLength.Key256Bit) 
                    || (keyLength == KeyLength.Key256BitRevision6))) {
            return CheckOwnerEntryAes(pass);
        }
        encryptionKey = ComputeOwnerRc4Key(pass);
        byte[] array2;
        array2 = ownerEntry;
        if ((GetEffectiveRevision() == 2)) {
            array2 = Rc4Transform(array2, encryptionKey);
        }
        else if ((GetEffectiveRevision() > 2)) {
            array2 = ownerEntry;
            int num;
            for (num = 0; (num < 20); num = (num + 1)) {
                byte[] array;
                // Runs the encryption passes in reverse: num 0 uses XOR 19, and num 19 uses XOR 0,
                // the unchanged key.
                array = XorBytes(encryptionKey, ((byte)(((20 - num) 
                                - 1))));
                array2 = Rc4Transform(array2, array);
            }
        }
        encryptionKey = null;
        string text;
        text = DecodePassword(array2);
        if ((CheckUserEntry(text) == true)) {
            ownerPassword = text;
            userPassword = pass;
            return true;
        }
        return false;
    }
    
    /// <summary>
    /// Revision 6 compares a hardened hash of the password, ownerEntry bytes 32 to 39 and up to 48
    /// userEntry bytes with the first 32 owner bytes. On a match, the password is also tried as a
    /// user password with ownerSalts cleared; if that fails, the owner-derived fileKey is restored.
    /// Revision 5 does the same with SHA-256.
    /// </summary>
    private bool CheckOwnerEntryAes(string password) {
        byte[] vs;
        vs = new byte[8];
        byte[] keySalt;
        keySalt = new byte[8];
        byte[] array3;
        array3 = new byte[32];
        ownerSalts = new byte[16];
        if ((keyLength == KeyLength.Key256BitRevision6)) {
            byte[] array4;
            array4 = PreparePasswordBytes(password);
            Array.Copy(ownerEntry, 0, array3, 0, 32);
            Array.Copy(ownerEntry, 32, vs, 0, 8);
            int num;
            num = 48;
            if ((userEntry.Length < 48)) {
                num = userEntry.Length;
            }
            byte[] array5;
            array5 = new byte[array4.Length + vs.Length + num];
            Array.Copy(array4, 0, array5, 0, array4.Length);
            Array.Copy(vs, 0, array5, array4.Length, vs.Length);
            Array.Copy(userEntry, 0, array5, (array4.Length + vs.Length), num);
            byte[] array6;
            array6 = ComputeHardenedHash(array5, array4, userEntry);
            DecryptFileKeyWithOwnerRevision6(password);
            bool result;
            result = BytesEqual(array6, array3);
            if (result) {
                byte[] storedKey;
                storedKey = fileKey;
                string candidate;
                candidate = password;
                ownerSalts = null;
                if (CheckUserEntry(candidate)) {
                    ownerPassword = candidate;
                    userPassword = password;
                    return result;
                }
                fileKey = storedKey;
                return result;
            }
            ownerSalts = null;
            return result;
        }
        byte[] array7;
        array7 = new byte[48];
        Array.Copy(userEntry, 0, array7, 0, 48);
        byte[] array8;
        array8 = PreparePasswordBytes(password);
        Array.Copy(ownerEntry, 0, array3, 0, array3.Length);
        Array.Copy(ownerEntry, 32, ownerSalts, 0, 16);
        Array.Copy(ownerSalts, 0, vs, 0, vs.Length);
        Array.Copy(ownerSalts, vs.Length, keySalt, 0, keySalt.Length);
        byte[] array9;
        array9 = new byte[array8.Length + vs.Length + array7.Length];
        Array.Copy(array8, 0, array9, 0, array8.Length);
        Array.Copy(vs, 0, array9, array8.Length, vs.Length);
        Array.Copy(array7, 0, array9, (array8.Length + vs.Length), array7.Length);
        byte[] array10;
        array10 = GetSha256Hasher().ComputeHash(array9);
        bool result1;
        result1 = false;
        if ((array10.Length == array3.Length)) {
            int num2;
            for (num2 = 0; ((num2 < array10.Length) 
                        && (array10[num2] == array3[num2])); num2 = (num2 + 1)) {
            }
            if ((num2 == array10.Length)) {
                result1 = true;
            }
        }
        // Runs while ownerSalts is still set, so DecryptFileKeyRevision5 takes the owner path and
        // unwraps ownerEncryptedKey.
        DecryptFileKeyRevision5(password);
        if (result1) {
            ownerSalts = null;
            string owner;
            owner = password;
            if (CheckUserEntry(owner)) {
                ownerPassword = owner;
                userPassword = password;
            }
        }
        else {
            ownerSalts = null;
        }
        return result1;
    }
    
    /// <summary>
    /// Cuts the bytes at the first position where two consecutive bytes equal the first two pad
    /// bytes; without such a match, the whole array is converted.
    /// </summary>
    private string DecodePassword(byte[] bytes) {
        int num;
        num = bytes.Length;
        int num2;
        num2 = 0;
        while ((num2 < num)) {
            if (((bytes[num2] == terminatorBytes[0]) 
                        && ((num2 < (num - 1)) 
                        && (bytes[(num2 + 1)] == terminatorBytes[1])))) {
                num = num2;
                break;
            }
            num2 = (num2 + 1);
        }
        return TextValue.ackz(bytes, num);
    }
    
    /// <summary>
    /// Two nulls are equal; one null, or arrays of different length, are not. Otherwise every byte
    /// is compared.
    /// </summary>
    private bool BytesEqual(byte[] first, byte[] second) {
        bool flag;
        flag = true;
        if (((first == null) 
                    || (second == null))) {
            flag = (first == second);
        }
        else if ((first.Length != second.Length)) {
            flag = false;
        }
        else {
            int num;
            int num2;
            for (num = 0, num2 = first.Length; (num < num2); num = (num + 1)) {
                if ((first[num] != second[num])) {
                    flag = false;
                    break;
                }
            }
        }
        return flag;
    }
    
    /// <summary>
    /// Compares only the first num bytes, but arrays of different total length never match. Arrays
    /// shorter than num throw ArgumentException. Example: two 32-byte user entries match when their
    /// first 16 bytes agree.
    /// </summary>
    private bool BytesEqualPrefix(byte[] first, byte[] second, int num) {
        bool flag;
        flag = true;
        if (((first == null) 
                    || (second == null))) {
            flag = (first == second);
        }
        else {
            if (((first.Length < num) 
                        || (second.Length < num))) {
                throw new System.ArgumentException(StringResolver.Decode(-75939649));
            }
            if ((first.Length != second.Length)) {
                flag = false;
            }
            else {
                int num2;
                num2 = 0;
                while ((num2 < num)) {
                    if ((first[num2] != second[num2])) {
                        flag = false;
                        break;
                    }
                    num2 = (num2 + 1);
                }
            }
        }
        return flag;
    }
    
    /// <summary>
    /// Builds a new crypt filter dictionary from encryptMetadata and keyLength, so existence checks
    /// run against a freshly created bag. The length entry is 32 for both 256-bit modes, 16 for
    /// 128-bit and 128 otherwise.
    /// </summary>
    private PropertyBag3 CreateCryptFilters() {
        PropertyBag3 array;
        array = new PropertyBag3();
        PropertyBag3 stdCF;
        stdCF = new PropertyBag3();
        if ((stdCF.ContainsKey3(new PdfName(StringResolver.Decode(-75938859))) == false)) {
            if ((encryptMetadata == true)) {
                stdCF[new PdfName(StringResolver.Decode(-75527449))] = new PdfName(StringResolver.Decode(-75939720));
                stdCF[new PdfName(StringResolver.Decode(-75938859))] = new PdfName(StringResolver.Decode(-75939826));
            }
            else if (((GetKeyLength() == KeyLength.Key256Bit) 
                        || (GetKeyLength() == KeyLength.Key256BitRevision6))) {
                stdCF[new PdfName(StringResolver.Decode(-75938859))] = new PdfName(StringResolver.Decode(-75939814));
            }
            else {
                stdCF[new PdfName(StringResolver.Decode(-75938859))] = new PdfName(StringResolver.Decode(-75939826));
            }
        }
        if ((stdCF.ContainsKey3(new PdfName(StringResolver.Decode(-75938872))) == false)) {
            if ((encryptMetadata == true)) {
                stdCF[new PdfName(StringResolver.Decode(-75938872))] = new PdfName(StringResolver.Decode(-75938856));
            }
            else {
                stdCF[new PdfName(StringResolver.Decode(-75938872))] = new PdfName(StringResolver.Decode(-75939818));
            }
        }
        if ((stdCF.ContainsKey3(new PdfName(StringResolver.Decode(-75624396))) == false)) {
            if (((GetKeyLength() == KeyLength.Key256Bit) 
                        || (GetKeyLength() == KeyLength.Key256BitRevision6))) {
                stdCF[new PdfName(StringResolver.Decode(-75624396))] = new NumericValue(32);
            }
            else if ((GetKeyLength() == KeyLength.Key128Bit)) {
                stdCF[new PdfName(StringResolver.Decode(-75624396))] = new NumericValue(16);
            }
            else {
                stdCF[new PdfName(StringResolver.Decode(-75624396))] = new NumericValue(128);
            }
        }
        // The filter is placed under one fixed name in the outer dictionary, the name that
        // LoadEncryptionDictionary and WriteEncryptionDictionary look up.
        if ((array.ContainsKey3(new PdfName(StringResolver.Decode(-75582384))) == false)) {
            array[new PdfName(StringResolver.Decode(-75582384))] = stdCF;
        }
        return array;
    }
}
