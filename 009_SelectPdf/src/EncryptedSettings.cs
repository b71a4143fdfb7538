using System;
using System.Collections.Generic;
using System.Security.Cryptography;
using System.Text;

/// <summary>
/// Represents an object for encrypting information according to the PDF standard algorithms.	
/// </summary>
internal sealed partial class EncryptedSettings : NamedObjectTable {
    private bool keysReady;
    private Document2 document;
    private MD5CryptoServiceProvider md5;
    private byte[] rc4State, documentId, secondaryKey, primaryKey, activeKey;
    private string primaryPassword = string.Empty, secondaryPassword = string.Empty;
    private int version;
    private bool modified;
    private int defaultMethod, alternateMethod;
    private static byte[] padding;
    private static readonly byte[] salt = new byte[] { 0x73, 0x41, 0x6C, 0x54 };
    private ContentType keySize = ContentType.Key128Bit;
    private EditFlags protectionLevel = EditFlags.Default;
    private int cryptKeyLength = 16;
    private bool legacyFlag = true;


    #region Object Model

    /// <summary>
    /// Initializes an instance of the <see cref="EncryptedSettings"/> class.
    /// </summary>
    /// <param name="o">A reference to a PDF document.</param>
    public EncryptedSettings(Document2 o)
    {
        if (o == null) throw new Exception(StringResolver.Decode(-75901179));
        try
        {
            md5 = new MD5CryptoServiceProvider();
        }
        catch
        {
        }
        document = o;
        document.AddObject(this);
        SetRc4State(new byte[256]);
    }

    /// <summary>
    /// Initializes an instance of the <see cref="EncryptedSettings"/> class using an already existing one.
    /// </summary>
    /// <param name="doc">A PDF document.</param>
    /// <param name="encr">An encryptor.</param>
    /// <param name="password">The password.</param>
    /// <param name="idArray">The PDF document id.</param>
    public EncryptedSettings(Document2 doc, NamedObjectTable encr, string password, TextString idArray)
        : base(encr)
    {
        if (doc == null) throw new Exception(StringResolver.Decode(-75901179));
        if (encr == null) throw new Exception(StringResolver.Decode(-75901179));
        if (password == null) throw new Exception(StringResolver.Decode(-75901179));
        if (idArray == null) throw new Exception(StringResolver.Decode(-75901179));
        try
        {
            md5 = new MD5CryptoServiceProvider();
        }
        catch
        {
        }
        document = doc;
        SetRc4State(new byte[256]);
        PdfObject v = GetItem(StringResolver.Decode(-75685821));
        version = (int)(doc.ResolveObjectAuto(v) as FixedValue).Value();
        if ((this.version == 0) || (this.version > 6)) throw new Exception(StringResolver.Decode(-75892597));
        v = GetItem(StringResolver.Decode(-75685735));

        protectionLevel = (EditFlags)(int)(doc.ResolveObjectAuto(v) as FixedValue).Value();
        documentId = ToRawBytes(idArray.xoq());

        if (this.version >= 4)
            ReadCryptFilters();
        if (this.version >= 5)
        {
            if (!ValidatePasswordV5(password))
                throw new Exception(StringResolver.Decode(-75895713));
        }
        else
        {
            if (!ValidatePassword(password))
                throw new Exception(StringResolver.Decode(-75895713));
        }

        // Calculate initial key length.
        int keyLength = GetEffectiveVersion();
        if (keyLength > 2)
            keySize = ContentType.Key128Bit;
        else
            keySize = ContentType.Key40Bit;

        keysReady = true;
    }

    /// <summary>
    /// Gets PDF encryption padding.
    /// </summary>
    /// <returns>The padding bytes.</returns>
    protected static byte[] GetTerminator()
    {
        return EncryptedSettings.padding;
    }

    /// <summary>
    /// Sets PDF encryption padding.
    /// </summary>
    /// <param name="a">The padding bytes.</param>
    protected static void SetTerminator(byte[] a)
    {
        if (EncryptedSettings.padding != a)
            EncryptedSettings.padding = a;
    }

    /// <summary>
    /// Gets PDF document identifier.
    /// </summary>
    /// <returns>A document identifier.</returns>
    public PdfArray CreateItemList()
    {
        TextString docID = new TextString(GetSeedBytes());
        docID.xor(false);
        PdfArray doc_ids = new PdfArray();
        doc_ids.AddItem(docID);
        doc_ids.AddItem(docID);
        return doc_ids;
    }

    /// <summary>
    /// Returns the filter name.
    /// </summary>
    /// <returns>A string.</returns>
    public string GetStandardName()
    {
        return CryptoStandard.Standard.ToString(); // "Standard"
    }

    /// <summary>
    /// Gets encryption strength.
    /// </summary>
    public ContentType GetKeySize()
    {
        return this.keySize;
    }

    /// <summary>
    /// Sets encryption strength.
    /// </summary>
    public void SetKeySize(ContentType a)
    {
        if (this.keySize != a)
        {
            this.keySize = a;
            this.modified = true;
            this.keysReady = false;
        }
    }

    /// <summary>
    /// Gets the encryption algorithm type.
    /// </summary>
    internal EditFlags GetProtectionLevel()
    {
        return this.protectionLevel;
    }

    /// <summary>
    /// Sets the encryption algorithm type.
    /// </summary>
    internal void SetProtectionLevel(EditFlags a)
    {
        if (this.protectionLevel != a)
        {
            this.modified = true;
            this.protectionLevel = a;
            this.keysReady = false;
        }
    }

    /// <summary>
    /// Gets PDF encryption revision number.
    /// </summary>
    public int GetEffectiveVersion()
    {
        if (this.version == 0)
        {
            if (this.GetKeySize() == ContentType.Key40Bit)
                return 0x2;
            else
                return 0x3;
        }
        else
        {
            return this.version;
        }
    }

    /// <summary>
    /// Gets owner password.
    /// </summary>
    internal string GetPasswordPrimary()
    {
        return this.primaryPassword;
    }

    /// <summary>
    /// Sets owner password.
    /// </summary>
    internal void SetPasswordPrimary(string a)
    {
        if (a == null) throw new Exception(StringResolver.Decode(-75895686));
        if (this.primaryPassword != a)
        {
            this.modified = true;
            this.primaryPassword = a;
            this.keysReady = false;
        }
    }

    /// <summary>
    /// Gets user password.
    /// </summary>
    internal string GetPasswordSecondary()
    {
        return this.secondaryPassword;
    }

    /// <summary>
    /// Sets user password.
    /// </summary>
    internal void SetPasswordSecondary(string a)
    {
        if (a == null) throw new Exception(StringResolver.Decode(-75895804));
        if (this.secondaryPassword != a)
        {
            this.modified = true;
            this.secondaryPassword = a;
            this.keysReady = false;
        }
    }

    /// <summary>
    /// Gets the PDF document identifier bytes.
    /// </summary>
    /// <returns>An array of Bytes.</returns>
    protected byte[] GetSeedBytes()
    {
        if (this.documentId == null)
        {
            byte[] id = new byte[16];
            using (RNGCryptoServiceProvider rng = new RNGCryptoServiceProvider())
            {
                rng.GetBytes(id);
            }
            this.documentId = id;
        }
        return this.documentId;
    }

    /// <summary>
    /// Gets the RC4 state table.
    /// </summary>
    /// <returns>An array of bytes.</returns>
    protected byte[] GetRc4State()
    {
        return this.rc4State;
    }

    /// <summary>
    /// Sets the RC4 state table.
    /// </summary>
    /// <param name="a">An array of bytes.</param>
    protected void SetRc4State(byte[] a)
    {
        if (this.rc4State != a)
            this.rc4State = a;
    }

    /// <summary>
    /// Gets the PDF document object.
    /// </summary>
    /// <returns>A document.</returns>
    protected Document2 GetContainer()
    {
        return this.document;
    }

    /// <summary>
    /// Sets a PDF document object.
    /// </summary>
    /// <param name="a">A document object.</param>
    protected void SetContainer(Document2 a)
    {
        if (this.document != a)
            this.document = a;
    }

    /// <summary>
    /// Gets the MD5 Cryptographic Service object
    /// </summary>
    /// <returns>An instance of the <see cref="MD5CryptoServiceProvider"/> class.</returns>
    protected MD5CryptoServiceProvider GetMd5Hasher()
    {
        if (this.md5 == null)
            throw new Exception(StringResolver.Decode(-75895775));
        return this.md5;
    }

    /// <summary>
    /// Gets the default encoder.
    /// </summary>
    protected Encoding GetTextEncoding()
    {
        return Encoding.Default;
    }

    /// <summary>
    /// Gets a key.
    /// </summary>
    /// <returns>An array of bytes.</returns>
    protected byte[] GetActiveKey()
    {
        return this.activeKey;
    }

    /// <summary>
    /// Sets a key.
    /// </summary>
    /// <param name="a">An array of bytes.</param>
    protected void SetActiveKey(byte[] a)
    {
        if (this.activeKey != a)
            this.activeKey = a;
    }

    /// <summary>
    /// Gets whether the PDF password is present or not.
    /// </summary>
    /// <returns>True if the password is set.</returns>
    internal bool HasPasswords()
    {
        if ((GetProtectionLevel() == EditFlags.Default) && (secondaryPassword.Length <= 0) && (primaryPassword.Length <= 0))
            return false;
        return true;
    }

    /// <summary>
    /// Gets the primary encryption key.
    /// </summary>
    /// <returns>An array of Bytes.</returns>
    internal byte[] GetPrimaryKey()
    {
        EnsureKeys();
        return this.primaryKey;
    }

    /// <summary>
    /// Gets the secondary encryption key.
    /// </summary>
    /// <returns>An array of Bytes.</returns>
    internal byte[] GetSecondaryKey()
    {
        EnsureKeys();
        return this.secondaryKey;
    }

    /// <summary>
    /// Gets whether the encryption has changed.
    /// </summary>
    /// <returns>True is the encryption has changed.</returns>
    internal bool GetIsModified()
    {
        return this.modified;
    }

    /// <summary>
    /// Determines whether the current encryption dictionary is standard dictionary.
    /// </summary>
    private bool IsStandardHandler()
    {
        return true;
    }

    /// <summary>
    /// Returns a new encryption dictionary.
    /// </summary>
    /// <param name="a">A PDF document where the encryption dictionary will be added.</param>
    /// <returns>An encryption dictionary.</returns>
    public EncryptedSettings CloneWithContainer(Document2 a)
    {
        EncryptedSettings encryptionDict = new EncryptedSettings(a);
        encryptionDict.SetKeySize(this.keySize);
        encryptionDict.SetPasswordSecondary(this.GetPasswordSecondary());
        encryptionDict.SetPasswordPrimary(this.GetPasswordPrimary());
        encryptionDict.SetProtectionLevel(this.GetProtectionLevel());

        return encryptionDict;
    }

    #endregion
    #region Methods

    /// <summary>
    /// Encrypts an array of bytes.
    /// </summary>
    /// <param name="a">The PDF object number.</param>
    /// <param name="b">The set of bytes to encrypt.</param>
    /// <returns>An array of bytes.</returns>
    public byte[] ApplyKeystream(long a, byte[] b)
    {
        if (b == null) throw new Exception(StringResolver.Decode(-75901179));

        EnsureKeys();

        int extraLen = 5;
        byte[] gk = new byte[GetActiveKey().Length + extraLen];

        int j;
        int i;
        for (j = 0; j < GetActiveKey().Length; ++j)
            gk[j] = GetActiveKey()[j];

        i = GetActiveKey().Length - 1;



        gk[++i] = (byte)a;
        gk[++i] = (byte)(a >> 8);
        gk[++i] = (byte)(a >> 16);
        gk[++i] = (byte)0x00;
        gk[++i] = (byte)0x00;
        i = gk.Length;
        gk = HashObjectKey(gk);
        i = System.Math.Min(i, gk.Length);

        return Rc4Transform(b, gk, i);
    }

    /// <summary>
    /// Writes the encryption dictionary.
    /// </summary>
    /// <param name="a">The writer.</param>
    public override void WriteTo(CompressingWriter a)
    {
        if (this.version >= 4)
        {
            NormalizeStrings();
        }
        else
        {
            EnsureKeys();
            WriteEncryptionEntries();
        }
        base.WriteTo(a);
    }


    public byte[] DecryptBlock(long a, byte[] b, bool c)
    {
        int k;

        if (c)
            k = alternateMethod;
        else
            k = defaultMethod;

        if (k == 0)
            return ApplyKeystream(a, b);
        else if (k == 3 || b == null)
            return b;

        return AesDecrypt(ComputeObjectKey(a, k), b);
    }

    public byte[] EncryptBlock(long objNum, byte[] data, bool useID)
    {
        int k;

        if (useID)
            k = alternateMethod;
        else
            k = defaultMethod;

        if (k == 0)
            return ApplyKeystream(objNum, data);
        else if (k == 3 || data == null)
            return data;

        return AesEncrypt(ComputeObjectKey(objNum, k), data);
    }

    internal bool GetLegacyFlag()
    {
        return this.legacyFlag;
    }
    /// <summary>
    /// Resolves a referenced object.
    /// </summary>
    /// <param name="d">The object or reference.</param>
    /// <returns>The resolved object.</returns>
    private PdfObject Resolve(PdfObject d)
    {
        if (d == null) return null;
        return document.ResolveObjectAuto(d);
    }

    /// <summary>
    /// Reads the crypt filter settings.
    /// </summary>
    private void ReadCryptFilters()
    {
        ConfigEntry stream = Resolve(GetItem(StringResolver.Decode(-75569477))) as ConfigEntry;
        if (stream != null)
            legacyFlag = stream.IsEnabled();

        NamedObjectTable cryptFilter = Resolve(GetItem(StringResolver.Decode(-75519596))) as NamedObjectTable;

        defaultMethod = GetCryptMethod(cryptFilter, Resolve(GetItem(StringResolver.Decode(-75938984))) as ObjectUri);
        alternateMethod = GetCryptMethod(cryptFilter, Resolve(GetItem(StringResolver.Decode(-75938985))) as ObjectUri);

        if (this.version >= 5)
            cryptKeyLength = 32;
    }

    /// <summary>
    /// Gets "StdCF" dictionary information.
    /// </summary>
    /// <param name="cryptFilter">The storage "CF" dictionary object.</param>
    /// <param name="name">Encryption name.</param>
    /// <returns>An encryption method.</returns>
    private int GetCryptMethod(NamedObjectTable cryptFilter, ObjectUri name)
    {
        if ((name == null) || (name.GetPath() == StringResolver.Decode(-75517994)))
            return 3;
        NamedObjectTable stdCryptFilter = cryptFilter == null ? null : Resolve(cryptFilter.GetItem(name.GetPath())) as NamedObjectTable;
        if (stdCryptFilter == null)
            throw new Exception(StringResolver.Decode(-75895385) + name.GetPath() + StringResolver.Decode(-75678977));
        ObjectUri cfm = Resolve(stdCryptFilter.GetItem(StringResolver.Decode(-75938859))) as ObjectUri;
        FixedValue length = Resolve(stdCryptFilter.GetItem(StringResolver.Decode(-75624396))) as FixedValue;
        if (length != null)
        {
            if (length.Value() > 0)
            {
                int kl = (int)((length.Value() >= 40) ? length.Value() / 8 : length.Value());
                if ((kl >= 5) && (kl <= 16))
                    cryptKeyLength = kl;
            }
        }
        string cfmType = (cfm == null) ? StringResolver.Decode(-75522985) : cfm.GetPath();
        if (cfmType == StringResolver.Decode(-75938845))
            return 0;
        else if (cfmType == StringResolver.Decode(-75939826))
        {
            cryptKeyLength = 16;
            return 1;
        }
        else if (cfmType == StringResolver.Decode(-75939814))
            return 2;
        if (cfmType == StringResolver.Decode(-75522985))
            return 3;
        throw new System.Exception(StringResolver.Decode(-75895460) + cfmType + StringResolver.Decode(-75678977));
    }

    /// <summary>
    /// Calculates the object encryption key.
    /// </summary>
    /// <param name="a">Object number.</param>
    /// <param name="c">Depend on the crypt filter algorithm.</param>
    /// <returns>The object key.</returns>
    private byte[] ComputeObjectKey(long a, int c)
    {
        if (c == 2)
            return activeKey;
        int n = 0;
        byte[] key = new byte[activeKey.Length + 5 + salt.Length];
        System.Array.Copy(activeKey, key, activeKey.Length);
        int j = activeKey.Length;
        key[j++] = (byte)a;
        key[j++] = (byte)(a >> 8);
        key[j++] = (byte)(a >> 16);
        key[j++] = (byte)n;
        key[j++] = (byte)(n >> 8);
        System.Array.Copy(salt, 0, key, j, salt.Length);
        byte[] hash;
        using (MD5CryptoServiceProvider hasher = new MD5CryptoServiceProvider())
            hash = hasher.ComputeHash(key);
        int len = System.Math.Min(activeKey.Length + 5, 16);
        byte[] ekey = new byte[len];
        System.Array.Copy(hash, ekey, len);
        return ekey;
    }

    /// <summary>
    /// Makes a SymmetricAlgorithm class instance for using in both encryption and decryption.
    /// </summary>
    /// <param name="a">An encryption key.</param>
    /// <param name="b">An initial encryption vector.</param>
    /// <param name="c">Padding mode.</param>
    /// <returns>A SymmetricAlgorithm object.</returns>
    private static SymmetricAlgorithm CreateAes(byte[] a, byte[] b, PaddingMode c)
    {
        RijndaelManaged alg = (new RijndaelManaged() { BlockSize = 128, Mode = CipherMode.CBC });
        alg.Padding = c;
        alg.Key = a;
        alg.IV = b;
        return alg;
    }

    /// <summary>
    /// Decrypts data with a key using AES algorithm
    /// </summary>
    /// <param name="a">An encryption key.</param>
    /// <param name="b">An encrypted data to be decrypted.</param>
    /// <returns>A decrypted array of bytes from an encrypted stream.</returns>
    private static byte[] AesDecrypt(byte[] a, byte[] b)
    {
        if (b.Length < 16) return new byte[0];
        byte[] dt;

        byte[] iv = new byte[16];
        // первые 16 байтов - это синхропосылка
        System.Array.Copy(b, iv, 16);
        int length = ((b.Length - 16) / 16) * 16;
        // проверка длины
        if (length == 0)
            return new byte[0];

        using (var alg = CreateAes(a, iv, PaddingMode.None))
        {
            using (ICryptoTransform decryptor = alg.CreateDecryptor())
            {
                dt = decryptor.TransformFinalBlock(b, 16, length);
            }
        }
        // уделяем PKCS7 дополнение, если оно есть
        int vPadding = dt[dt.Length - 1];
        // Sanity check
        if (vPadding >= 1 && vPadding <= 16 && vPadding <= dt.Length)
        {
            bool vOk = true;

            for (int i = dt.Length - vPadding; i < dt.Length; i++)
                if (dt[i] != vPadding)
                {
                    vOk = false;
                    break;
                }
            if (vOk)
            {
                byte[] vResult = new byte[dt.Length - vPadding];
                System.Array.Copy(dt, vResult, vResult.Length);
                return vResult;
            }
        }
        return dt;
    }

    /// <summary>
    /// Encrypts data with a key using AES algorithm. 
    /// </summary>
    /// <param name="a">An encryption key.</param>
    /// <param name="b">A given data to be encrypted</param>
    /// <returns>An encrypted array of bytes.</returns>
    private static byte[] AesEncrypt(byte[] a, byte[] b)
    {
        // собираем рандомный 128bit salt - IV
        byte[] iv = new byte[16];
        using (RNGCryptoServiceProvider rng = new RNGCryptoServiceProvider())
            rng.GetBytes(iv); //gen rand salt
        byte[] xf;

        using (var alg = CreateAes(a, iv, PaddingMode.PKCS7))
        {
            using (ICryptoTransform encryptor = alg.CreateEncryptor())
            {
                xf = encryptor.TransformFinalBlock(b, 0, b.Length);
            }
        }
        // осталось упаковать все это в массив
        byte[] buffer = new byte[16 + xf.Length];

        System.Array.Copy(iv, buffer, 16);
        System.Array.Copy(xf, 0, buffer, 16, xf.Length);
        return buffer;
    }

    /// <summary>
    /// Constructs an array of bytes from an encrypted array using AES256 algorithm.
    /// </summary>
    /// <param name="a">An encryption key.</param>
    /// <param name="b">An encrypted array of bytes.</param>
    /// <returns>An array of bytes.</returns>
    private static byte[] AesDecryptRaw(byte[] a, byte[] b)
    {
        byte[] df;

        // синхропосылка нам не нужна, собственно поэтому здесь она нулевая
        using (var alg = CreateAes(a, new byte[16], PaddingMode.None))
        {
            using (ICryptoTransform decryptor = alg.CreateDecryptor())
            {
                df = decryptor.TransformFinalBlock(b, 0, b.Length);
            }
        }

        // тут уже не надо убирать допы. и длину сверять тоже не надо - они не известны
        return df;
    }

    /// <summary>
    /// Constructs an array from 3 arrays.
    /// </summary>
    /// <param name="a">The first array.</param>
    /// <param name="b">The second array.</param>
    /// <param name="c">The third array.</param>
    /// <returns>An array of bytes.</returns>
    private static byte[] Concat(byte[] a, byte[] b, byte[] c)
    {
        byte[] r = new byte[a.Length + b.Length + (c == null ? 0 : c.Length)];
        System.Array.Copy(a, r, a.Length);
        System.Array.Copy(b, 0, r, a.Length, b.Length);
        if (c != null)
            System.Array.Copy(c, 0, r, a.Length + b.Length, c.Length);
        return r;
    }

    /// <summary>
    /// Creates a new array of bytes.
    /// </summary>
    /// <param name="arr">A source array of bytes.</param>
    /// <param name="startFrom">A start index search.</param>
    /// <param name="length">An array length.</param>
    /// <returns>An array of bytes.</returns>
    private static byte[] SubArray(byte[] arr, int startFrom, int length)
    {
        byte[] r = new byte[length];
        System.Array.Copy(arr, startFrom, r, 0, length);
        return r;
    }

    /// <summary>
    /// Alignes hash array for the AES algorithm.
    /// </summary>
    /// <param name="a">The password.</param>
    /// <param name="b">The salt.</param>
    /// <param name="c">Additional data, or null.</param>
    /// <returns>A 32-byte hashing code.</returns>
    private byte[] ComputeHashV5(byte[] a, byte[] b, byte[] c)
    {
        byte[] hash;
        byte[] btArray = Concat(a, b, c);
        hash = new SHA256Managed().ComputeHash(btArray);
        if (this.version < 6)
            return hash;
        byte[] K = hash;
        byte[] udataNotNull = c ?? new byte[0];
        int vaildationSalt = 0;
        while (true)
        {
            byte[] itemArray = Concat(a, K, udataNotNull);
            byte[] K1 = new byte[(itemArray.Length) * 64];//take 64 repetitions of combination of password, K and udata
            for (int i = 0; i < 64; i++)
            {
                System.Array.Copy(itemArray, 0, K1, i * itemArray.Length, itemArray.Length);
            }

            SymmetricAlgorithm aes = CreateAes(SubArray(K, 0, 16), SubArray(K, 16, 16), PaddingMode.None);
            byte[] E;
            using (ICryptoTransform encryptor = aes.CreateEncryptor())
            {
                E = encryptor.TransformFinalBlock(K1, 0, K1.Length);
            }
            int E_mod_3 = 0;
            for (int i = 0; i < 16; i++)//E mod 3. (remainder of division)
            {
                E_mod_3 += E[i];
            }
            switch (E_mod_3 % 3)
            {
                case 0:
                    K = new SHA256Managed().ComputeHash(E);
                    break;
                case 1:
                    K = new SHA384Managed().ComputeHash(E);
                    break;
                default:
                    K = new SHA512Managed().ComputeHash(E);
                    break;
            }
            if ((vaildationSalt >= 63) && (E[E.Length - 1] <= (vaildationSalt + 1 - 32))) break;
            vaildationSalt++;
        }
        return SubArray(K, 0, 32);

    }

    /// <summary>
    /// Validates SHA256 hash code with padded password and key salts
    /// </summary>
    /// <param name="a">The passcode.</param>
    /// <returns>True if the password is validated.</returns>
    private bool ValidatePasswordV5(string a)
    {
        byte[] password = System.Text.Encoding.UTF8.GetBytes(a);
        if (password.Length > 127) password = SubArray(password, 0, 127);

        byte[] O = GetBytesEntry(StringResolver.Decode(-75685872));
        byte[] U = GetBytesEntry(StringResolver.Decode(-75685646));
        byte[] OE = GetBytesEntry(StringResolver.Decode(-75939277));
        byte[] UE = GetBytesEntry(StringResolver.Decode(-75749107));
        
        if (O == null || U == null || O.Length < 48 || U.Length < 48 || OE == null || UE == null || OE.Length < 32 || UE.Length < 32)
            throw new Exception(StringResolver.Decode(-75895552));
        byte[] oData = SubArray(O, 0, 48);
        primaryKey = O;
        secondaryKey = U;
        if (EqualPrefix(ComputeHashV5(password, SubArray(U, 32, 8), oData), U, 32))//check usersPassword
        {
            activeKey = AesDecryptRaw(ComputeHashV5(password, SubArray(U, 40, 8), oData), SubArray(UE, 0, 32));
            primaryPassword = a;
            return true;
        }

        if (EqualPrefix(ComputeHashV5(password, SubArray(O, 32, 8), null), O, 32))//check ownerPassword
        {
            activeKey = AesDecryptRaw(ComputeHashV5(password, SubArray(O, 40, 8), null), SubArray(OE, 0, 32));
            secondaryPassword = a;
            return true;
        }
        activeKey = null;
        return false;

    }


    /// <summary>
    /// Compare given and original hash code results.
    /// </summary>
    /// <param name="a">A calculated hash code.</param>
    /// <param name="b">A hash code to be compared with.</param>
    /// <param name="c">A number of bytes to be compared.</param>
    /// <returns>True if the bytes are equal.</returns>
    private static bool EqualPrefix(byte[] a, byte[] b, int c)
    {
        if (a.Length < c || b.Length < c)
            return false;
        for (int i = 0; i < c; ++i)
            if (a[i] != b[i])
                return false;
        // there is no break so arrays are equal
        return true;
    }

    /// <summary>
    /// Rewrites the encryption strings of the current object as raw byte strings.
    /// </summary>
    private void NormalizeStrings()
    {
        string[] encryptItems = { StringResolver.Decode(-75685872), StringResolver.Decode(-75685646), StringResolver.Decode(-75939277), StringResolver.Decode(-75749107), StringResolver.Decode(-75619217) };

        foreach (string item in encryptItems)
        {
            TextString o = Resolve(GetItem(item)) as TextString;
            if (o != null)
            {
                TextString ng = new TextString(ToRawBytes(o.xoq()));
                ng.xor(false);
                SetNamed(item, ng);
            }
        }
    }

    /// <summary>
    /// General method for running passwords validation.
    /// </summary>
    /// <param name="a">A password.</param>
    private bool ValidatePassword(string a)
    {

        primaryKey = GetBytesEntry(StringResolver.Decode(-75685872));
        secondaryKey = GetBytesEntry(StringResolver.Decode(-75685646));
        if (CheckUserPassword(a))
        {
            secondaryPassword = a;
            return true;
        }
        else if (CheckOwnerPassword(a))
        {
            primaryPassword = a;
            return true;
        }
        activeKey = null;
        return false;

    }

    /// <summary>
    /// Gets an array of bytes by key.
    /// </summary>
    /// <param name="a"> A key</param>
    /// <returns>An array of bytes.</returns>
    private byte[] GetBytesEntry(string a)
    {
        PdfObject po = GetItem(a);
        if (po == null) return null;
        TextString os = document.ResolveObjectAuto(po) as TextString;
        return ToRawBytes(os.xoq());
    }

    /// <summary>
    /// Get bytes array from an escaped string.
    /// </summary>
    /// <param name="a">A string to be converted.</param>
    /// <returns>An array of bytes.</returns>
    private byte[] ParseBytes(string a)
    {
        return DrawingHelpers.ParseEscapedBytes(a);
    }

    /// <summary>
    /// Get an array of bytes from a string.
    /// </summary>
    /// <param name="a">A string to be converted.</param>
    /// <returns>An array of bytes.</returns>
    private byte[] ToRawBytes(string a)
    {
        return DrawingHelpers.ToByteArrayRaw(a);
    }

    /// <summary>
    /// Validates hash code received from user password result and secured data document.
    /// </summary>
    /// <param name="a"> A password.</param>
    private bool CheckUserPassword(string a)
    {
        activeKey = aoat(a, secondaryKey);
        byte[] userKeyGen = ComputePrimaryKey();
        bool isEqual;
        if (GetEffectiveVersion() == 2)
        {
            isEqual = ArraysEqual(userKeyGen, primaryKey);
        }
        else
        {
            isEqual = CompareBytes(userKeyGen, primaryKey, 16);
        }
        return isEqual;
    }

    /// <summary>
    /// Validates hash code received from owner password result and secured data document.
    /// </summary>
    /// <param name="a"> A password.</param>
    private bool CheckOwnerPassword(string a)
    {
        activeKey = HashPassword(a);
        byte[] oKeyGen = secondaryKey;

        if (GetEffectiveVersion() == 2) { oKeyGen = Rc4(oKeyGen, activeKey); }
        else if (GetEffectiveVersion() > 2)
        {
            oKeyGen = secondaryKey;

            for (int i = 0; i < 20; i++)
            {
                //As stated in Algorithm 3.2 if At revision number 3 or greater
                //the input file key is looped through to encrypt the hash of
                //password 20 times and then pass it as key to the decryption engine.
                byte[] tempOwnerPasswordMD5 = this.XorBytes(activeKey, (byte)(20 - i - 1));

                //now we have the hash code and the key generated through a 
                //iteration therefore we'll now pass these values to the 
                //decryption engine and take the output as input for the next
                //cycle through the loop.
                oKeyGen = Rc4(oKeyGen, tempOwnerPasswordMD5);
            }
        }
        activeKey = null;

        //now we pass the 32 or 16 byte result obtained through the iterations
        //on the key and pass it as key to the decryption engine.
        string uString;

        uString = BytesToPassword(oKeyGen);

        if (CheckUserPassword(uString))
        {
            secondaryPassword = uString;
            primaryPassword = a;
            return true;
        }

        return false;
    }

    /// <summary>
    /// Gets a string representation of a data array.
    /// </summary>
    /// <param name="a">An array of bytes.</param>
    /// <returns>A string.</returns>
    private string BytesToPassword(byte[] a)
    {
        int size = a.Length;
        for (int i = 0; i < size; i++)
        {
            if (a[i] == padding[0] && i < size - 1 && a[i + 1] == padding[1])
            {
                size = i;
                break;
            }
        }
        return this.BytesToString(a, size);
    }

    /// <summary>
    /// Gets a string representation of a data array.
    /// </summary>
    /// <param name="a">An array of bytes.</param>
    /// <param name="c">A string length.</param>
    /// <returns>A string.</returns>
    private string BytesToString(byte[] a, int c)
    {
        c = System.Math.Min(c, a.Length);
        char[] chArray = new char[c];
        for (int i = 0; i < c; i++)
            chArray[i] = (char)(a[i]);
        return new string(chArray);
    }

    /// <summary>
    /// Compares two arrays of bytes.
    /// </summary>
    /// <param name="a">A source array of bytes.</param>
    /// <param name="b">An array of bytes to be compared with.</param>
    /// <returns>True if all bytes are equal.</returns>
    private bool ArraysEqual(byte[] a, byte[] b)
    {
        bool result = true;
        if (a == null || b == null)
            result = a == b;
        else if (a.Length != b.Length)
            result = false;
        else
        {
            for (int i = 0, len = a.Length; i < len; i++)
                if (a[i] != b[i])
                {
                    result = false;
                    break;
                }
        }
        return result;

    }

    /// <summary>
    /// Compares two arrays of bytes.
    /// </summary>
    /// <param name="a">A source array of bytes.</param>
    /// <param name="b">An array of bytes to be compared with.</param>
    /// <param name="c">A number of bytes to be compared.</param>
    /// <returns>True if all 'count' bytes are equal.</returns>
    private bool CompareBytes(byte[] a, byte[] b, int c)
    {
        bool result = true;
        if (a == null || b == null)
            result = a == b;
        else
        {
            if (a.Length < c || b.Length < c)
                throw new Exception(StringResolver.Decode(-75896114));
            if (a.Length != b.Length)
                result = false;
            else
            {
                for (int i = 0; i < c; i++)
                    if (a[i] != b[i])
                    {
                        result = false;
                        break;
                    }
            }
        }
        return result;
    }

    /// <summary>
    /// Sets PDF document encryption dictionary.
    /// </summary>
    private void WriteEncryptionEntries()
    {
        WriteFilter();
        WriteKeySize();
        WriteVersion();
        WriteProtectionLevel();
        WriteSecondaryKey();
        WritePrimaryKey();
        WriteLength();
    }

    /// <summary>
    /// Sets encryption filter.
    /// </summary>
    private void WriteFilter()
    {
        ObjectUri key = ToKey(this.GetStandardName());
        SetNamed(StringResolver.Decode(-75501114), key);
    }

    /// <summary>
    /// Puts an encryption strength to a PDF encryption dictionary.
    /// </summary>
    private void WriteKeySize()
    {
        FixedValue number = new FixedValue((long)(int)GetKeySize());
        SetNamed(StringResolver.Decode(-75685825), number);
    }

    /// <summary>
    /// Puts a PDF encryption version number to PDF encryption dictionary.
    /// </summary>
    private void WriteVersion()
    {
        FixedValue number = new FixedValue((long)GetEffectiveVersion());
        SetNamed(StringResolver.Decode(-75685821), number);
    }

    /// <summary>
    /// Adds encryption data length to the document.
    /// </summary>
    private void WriteLength()
    {
        FixedValue number = new FixedValue((long)(GetKeyLength() * 8));
        SetNamed(StringResolver.Decode(-75624396), number);
    }

    /// <summary>
    /// Adds an encryption algorithm type.
    /// </summary>
    private void WriteProtectionLevel()
    {
        FixedValue number = new FixedValue((long)(int)GetProtectionLevel());
        SetNamed(StringResolver.Decode(-75685735), number);
    }

    /// <summary>
    /// Sets the primary encryption key entry to the document.
    /// </summary>
    private void WritePrimaryKey()
    {
        TextString strObject = new TextString(GetPrimaryKey());
        strObject.xor(false);
        SetNamed(StringResolver.Decode(-75685872), strObject);
    }

    /// <summary>
    /// Sets the secondary encryption key entry to the document.
    /// </summary>
    private void WriteSecondaryKey()
    {
        TextString strObject = new TextString(GetSecondaryKey());
        strObject.xor(false);
        SetNamed(StringResolver.Decode(-75685646), strObject);

    }

    /// <summary>
    /// Gets a padded byte array from string.
    /// </summary>
    /// <param name="a">A string that need to get an array of bytes.</param>
    /// <returns>An array of bytes.</returns>
    private byte[] PadPassword(string a)
    {
        if (a == null) throw new Exception(StringResolver.Decode(-75901179));
        byte[] d = ToLatin1Bytes(a);
        return PadBytes(d);
    }

    /// <summary>
    /// Gets a byte array from string, one byte per character.
    /// </summary>
    /// <param name="a">A string that need to get an arrat of bytes.</param>
    /// <returns>An array of bytes.</returns>
    private byte[] ToLatin1Bytes(string a)
    {
        if (a == null) return null;
        else
        {
            int stringLength = a.Length;
            byte[] byteArray = new byte[stringLength];
            for (int i = 0; i < stringLength; i++)
                byteArray[i] = (byte)a[i];
            return byteArray;
        }
    }

    /// <summary>
    /// Gets the 32 bytes of effective data of the given array, padded if shorter.
    /// </summary>
    /// <param name="a">An array of bytes.</param>
    /// <returns>A truncated, if so, array of bytes.</returns>
    private byte[] PadBytes(byte[] a)
    {
        if (a == null) throw new Exception(StringResolver.Decode(-75901179));
        byte[] ret_val = new byte[32];
        int len = a.Length;

        if (len > 0)
            System.Array.Copy(a, 0, ret_val, 0, System.Math.Min(len, 32));

        if (len < 32)
            System.Array.Copy(GetTerminator(), 0, ret_val, len, 32 - len);
        return ret_val;
    }

    /// <summary>
    /// Gets an encrypted or decrypted byte array.
    /// </summary>
    /// <param name="a">A source array of bytes.</param>
    /// <param name="b">A key of bytes.</param>
    /// <returns>An array of bytes.</returns>
    private byte[] Rc4(byte[] a, byte[] b)
    {
        return this.Rc4Transform(a, b, b.Length);
    }

    /// <summary>
    /// Creates a new array from source with the specified length.
    /// </summary>
    /// <param name="a">A source array of bytes.</param>
    /// <param name="b">A key.</param>
    /// <param name="c">The length of the key.</param>
    /// <returns>An array of bytes.</returns>
    private byte[] Rc4Transform(byte[] a, byte[] b, int c)
    {
        byte[] r = new byte[a.Length];

        this.InitRc4(b, c);

        c = a.Length;
        int i, j = 0, k = 0;

        for (i = 0; i < c; ++i)
        {
            j = (j + 1) % 256;
            k = (k + GetRc4State()[j]) % 256;
            byte a1 = GetRc4State()[j];
            GetRc4State()[j] = GetRc4State()[k];
            GetRc4State()[k] = a1;

            int wik = (GetRc4State()[j] + GetRc4State()[k]) % 256;
            byte a2 = GetRc4State()[wik];
            r[i] = (byte)(a[i] ^ (a2));
        }

        return r;

    }

    /// <summary>
    /// Initializes the RC4 state with a key.
    /// </summary>
    /// <param name="key">An array of bytes.</param>
    /// <param name="length">The key length.</param>
    private void InitRc4(byte[] key, int length)
    {
        byte[] k = new byte[256];
        int i;
        for (i = 0; i < 256; i++)
        {
            k[i] = key[i % length]; GetRc4State()[i] = (byte)i;
        }

        int j = 0;
        for (i = 0; i < 256; i++)
        {
            j = (j + GetRc4State()[i] + k[i]) % 256;
            byte a = GetRc4State()[i];
            GetRc4State()[i] = GetRc4State()[j];
            GetRc4State()[j] = a;
        }
    }

    /// <summary>
    /// Gets the encryption key length.
    /// </summary>
    protected internal int GetKeyLength()
    {
        int l = 0;
        if (this.version == 0)
        {
            if (this.GetKeySize() == ContentType.Key40Bit)
                l = 5;
            else if (this.GetKeySize() == ContentType.Key128Bit)
                l = 16;
        }
        else if (this.version == 2)
        {
            l = 5;
        }
        else if (this.version >= 4)
        {
            l = this.cryptKeyLength;
        }
        else
        {
            l = (int)((GetItem(StringResolver.Decode(-75624396)) as FixedValue)).Value() / 8;
        }
        return l;
    }

    /// <summary>
    /// Calculates the secondary encryption key.
    /// </summary>
    private byte[] ComputeSecondaryKey()
    {
        string uString = (this.GetPasswordPrimary() == null || this.GetPasswordPrimary().Length == 0) ? this.GetPasswordSecondary() : this.GetPasswordPrimary();
        byte[] u = HashPassword(uString);
        byte[] userBytes = PadPassword(this.GetPasswordSecondary());
        byte[] data = this.Rc4Transform(userBytes, u, u.Length);
        if (this.GetEffectiveVersion() > 2)
        {
            byte[] workingKey;
            for (byte i = 1; i < 20; ++i)
            {
                workingKey = this.XorBytes(u, i);
                data = this.Rc4Transform(data, workingKey, workingKey.Length);
            }
        }
        return data;
    }

    /// <summary>
    /// Gets a key from a password.
    /// </summary>
    /// <param name="a">The password.</param>
    /// <returns>An array of bytes.</returns>
    private byte[] HashPassword(string a)
    {
        byte[] pwd = PadPassword(a);
        GetMd5Hasher().ComputeHash(pwd);
        if (this.GetEffectiveVersion() > 2)
        {
            int i = 0;

            while (i < 50)
            {
                byte[] hash = GetMd5Hasher().Hash;
                GetMd5Hasher().ComputeHash(hash);
                ++i;
            }
        }
        byte[] ret_val = new byte[GetKeyLength()];
        System.Array.Copy(GetMd5Hasher().Hash, ret_val, ret_val.Length);
        return ret_val;
    }

    /// <summary>
    /// Gets an array of bytes from the original array with each byte XORed with a value.
    /// </summary>
    /// <param name="a">A source array of bytes.</param>
    /// <param name="b">The value to XOR with.</param>
    /// <returns>An array of bytes.</returns>
    private byte[] XorBytes(byte[] a, byte b)
    {
        if (a == null) throw new Exception(StringResolver.Decode(-75901179));
        byte[] new_arr = new byte[a.Length];

        for (int i = 0, len = a.Length; i < len; ++i)
            new_arr[i] = (byte)(a[i] ^ b);

        return new_arr;
    }

    /// <summary>
    /// Calculates the primary encryption key.
    /// </summary>
    /// <returns>An array of bytes.</returns>
    private byte[] ComputePrimaryKey()
    {
        byte[] userKeyGen = null;
        if (this.GetEffectiveVersion() == 2)
        {
            userKeyGen = ComputePrimaryKeyV2();
        }
        else
        {
            userKeyGen = ComputePrimaryKeyV3();
        }
        return userKeyGen;
    }

    /// <summary>
    /// Calculates a user key.
    /// </summary>
    /// <returns>An array of bytes.</returns>
    private byte[] ComputePrimaryKeyV2()
    {
        if (this.GetActiveKey() == null)
            throw new Exception(StringResolver.Decode(-75901179));
        byte[] pad = PadPassword(string.Empty);
        return Rc4(pad, this.GetActiveKey());
    }

    /// <summary>
    /// Calculates a user key.
    /// </summary>
    private byte[] ComputePrimaryKeyV3()
    {
        if (this.GetActiveKey() == null)
            throw new Exception(StringResolver.Decode(-75901179));
        System.Collections.ArrayList kv = new System.Collections.ArrayList();
        byte[] passwordpad = PadPassword(string.Empty);
        kv.AddRange(passwordpad);
        kv.AddRange(GetSeedBytes());
        byte[] hashobj = GetMd5Hasher().ComputeHash((byte[])kv.ToArray(typeof(byte)));
        byte[] mash = new byte[16];
        System.Array.Copy(hashobj, 0, mash, 0, mash.Length);
        byte[] ugenNew = Rc4(mash, this.GetActiveKey());
        byte[] workingKey = this.GetActiveKey();
        for (byte i = 1; i < 20; i++)
        {
            workingKey = this.XorBytes(this.GetActiveKey(), i);
            ugenNew = this.Rc4Transform(ugenNew, workingKey, workingKey.Length);
        }
        return PadBytes(ugenNew);
    }

    /// <summary>
    /// Initializes an encryption process with a user or owner name.
    /// </summary>
    private void EnsureKeys()
    {
        if (this.keysReady == false)
        {
            secondaryKey = ComputeSecondaryKey();
            activeKey = this.aoat(this.GetPasswordSecondary(), this.secondaryKey);
            primaryKey = ComputePrimaryKey();
            keysReady = true;
        }
    }

    /// <summary>
    /// Gets a hashed object key from the source data.
    /// </summary>
    /// <param name="a">An array of bytes.</param>
    /// <returns>An array of bytes.</returns>
    private byte[] HashObjectKey(byte[] a)
    {
        if (a == null) throw new Exception(StringResolver.Decode(-75901179));
        int dataLen = a.Length;
        byte[] hash = GetMd5Hasher().ComputeHash(a);
        byte[] hashNew = hash;
        if (dataLen > 0x10)
        {
            int ln = System.Math.Min(GetKeyLength() + 5, 16);
            hashNew = new byte[ln];
            System.Array.Copy(hash, 0, hashNew, 0, ln);
        }
        return hashNew;
    }
    #endregion
}
