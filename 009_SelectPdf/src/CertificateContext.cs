/*
 * Reads the version, serial number, issuer and subject names and validity dates of a native
 * certificate context when the object is built. Signing hashes a list of byte arrays with SHA-256
 * and builds a set of signed attributes. It signs them with the certificate's RSA private key,
 * trying the .NET key first and falling back to the CryptoAPI provider. It then assembles a DER
 * ContentInfo wrapping SignedData by hand. GetSignatureSize measures one trial signature so
 * callers can reserve space, and PadToSignatureSize zero-fills each real signature to that
 * reserved size. Dispose frees the native context, and Clone duplicates it so each copy owns its
 * own reference.
 */
using System;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Runtime.InteropServices;
using System.Security;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using System.Text;

internal sealed class CertificateContext : DocumentModel, ICloneable, IDisposable
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
private SignedEncodeInfo m_sign_params;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
private int m_version;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
private byte[] m_serial_number;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
private string m_issuer;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
private string m_subject;
    /// <summary>
    /// Native certificate context pointer, owned by this instance and released in Dispose.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
private IntPtr m_cert;
    /// <summary>
    /// Cached reserved signature size; zero means it has not been measured yet.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
private uint m_cert_size;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
private DateTime m_valid_from;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
private DateTime m_valid_to;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
private bool m_disposed;

    [DllImport("crypt32.dll", EntryPoint = "CryptAcquireCertificatePrivateKey", SetLastError = true)]
    private static extern bool CryptAcquireCertificatePrivateKey(IntPtr pCert, uint dwFlags, IntPtr pvReserved, out IntPtr phCryptProv, out uint pdwKeySpec, out bool pfCallerFreeProv);

    [DllImport("advapi32.dll", EntryPoint = "CryptGetProvParam", SetLastError = true)]
    private static extern bool CryptGetProvParam(IntPtr hProv, uint dwParam, byte[] pbData, ref uint pdwDataLen, uint dwFlags);

    [DllImport("advapi32.dll", EntryPoint = "CryptReleaseContext", SetLastError = true)]
    private static extern bool CryptReleaseContext(IntPtr hProv, uint dwFlags);

    /// <summary>
    /// The instance takes over the pointer without duplicating it, so the caller must not free it
    /// separately.
    /// </summary>
    public CertificateContext(IntPtr pCertCtx)
    {
        if (pCertCtx == IntPtr.Zero)
            throw new Exception("Certificate is not specified");

        _LoadCertificate(pCertCtx);
    }

    public int Version { get { return m_version; } }

    public byte[] SerialNumber { get { return m_serial_number; } }

    public string Issuer { get { return m_issuer; } }

    public string Subject { get { return m_subject; } }

    public DateTime NotBefore { get { return m_valid_from; } }

    public DateTime NotAfter { get { return m_valid_to; } }

    protected internal IntPtr GetHandle() { return m_cert; }

    [SecuritySafeCritical]
    public void Dispose()
    {
        // The flag stops a second call from freeing the native context twice.
        if (!m_disposed)
        {
            if (m_cert != IntPtr.Zero)
                CryptApi.CertFreeCertificateContext(this.GetHandle());
            if (m_serial_number != null)
                m_serial_number = null;
            if (m_issuer != null)
                m_issuer = null;
            if (m_subject != null)
                m_subject = null;

            m_disposed = true;

            GC.SuppressFinalize(this);
        }
    }

    [SecuritySafeCritical]
    protected internal uint GetSignatureSize()
    {
        // Runs one full trial signature over a 16-byte zero message and adds 64 bytes of headroom,
        // so a 1500-byte trial reserves 1564 bytes. The digest is always 32 bytes and the signing
        // time has a fixed length, so later signatures differ mainly in the RSA signature and DER
        // length octets.
        if (m_cert_size == 0)
            m_cert_size = (uint)(this.SignCms(new byte[][] { new byte[16] }).Length + 64);

        return m_cert_size;
    }

    [SecuritySafeCritical]
    protected internal byte[] PadToSignatureSize(byte[][] messages)
    {
        if (messages == null)
            throw new Exception("Cannot sign, message not set");

        // The signature is built before the size is read, so the first call signs twice, once here
        // and once for the trial in GetSignatureSize.
        var cert = SignCms(messages);
        var size = this.GetSignatureSize();

        if (cert.Length > size)
            throw new Exception("Size of signature = " + cert.Length + ", exceeds reserved size = " + size + StringResolver.Decode(-75902952));

        // The trailing bytes stay zero; the outer ContentInfo length still marks where the encoded
        // structure ends.
        var resized = new byte[size];
        Array.Copy(cert, resized, cert.Length);
        return resized;
    }

    [SecuritySafeCritical]
    byte[] SignCms(byte[][] messages)
    {
        var m_x509 = new X509Certificate2(m_cert);
        var certRawData = m_x509.RawData;

        // All messages are hashed in order as one continuous stream, and the empty final block
        // only completes the hash.
        var sha = new SHA256Managed();
        for (var i = 0; i < messages.Length; i++)
            sha.TransformBlock(messages[i], 0, messages[i].Length, null, 0);
        sha.TransformFinalBlock(new byte[0], 0, 0);
        var digest = sha.Hash;

        // attributes are ordered
        //    The Attributes MUST be DER encoded, even if the rest of the structure is BER encoded
        var attributes = new byte[][]
        {
            TLVs_(new byte[][] { TLV_(StringResolver.Decode(-75938659)), TLV_(new byte[][] { TLV_(StringResolver.Decode(-75935219)) }) }),
            TLVs_(new byte[][] { TLV_(StringResolver.Decode(-75902933)), TLV_(new byte[][] { TLVtime_(DateTime.UtcNow) }) }),
            TLVs_(new byte[][] { TLV_(StringResolver.Decode(-75934891)), TLV_(new byte[][] { TLV_(4, digest) }) })
        };
        // DER requires the members of a SET OF to be in ascending order of their encodings, and
        // ByteCompare supplies that unsigned byte order.
        Array.Sort<byte[]>(attributes, ByteCompare);
        var attributeBytes = Array2Array(attributes);

        // The same attribute bytes are wrapped twice: the signature covers the SET (0x31) form,
        // while SignerInfo carries the [0] (0xA0) form.
        var signedAttributes = TLV_(0x31, attributeBytes);
        var authenticatedAttributes = TLV_(0xA0, attributeBytes);
        byte[] signature;
        try
        {
            signature = Sign(m_x509, signedAttributes);
        }
        finally
        {
            m_x509.Dispose();
        }

        byte[] issuer, serial;
        // Copies the complete issuer Name and serial INTEGER encodings out of the certificate to
        // form IssuerAndSerialNumber.
        Der2TLV(certRawData, out issuer, out serial);

        // An AlgorithmIdentifier is an OID followed by a DER NULL (05 00); this one is reused in
        // SignerInfo and in SignedData's digest set.
        var digestAlgorithm = TLVs_(new byte[][] { TLV_(StringResolver.Decode(-75933431)), new byte[] { 5, 0 } });

        // Fields run in order: version 1, issuer and serial, digest algorithm, [0] attributes,
        // signature algorithm, then the signature as an OCTET STRING.
        var SignerInfo =
            TLVs_(new byte[][]
            {
                TLV_(1),
                TLVs_(new byte[][] { issuer, serial }),
                digestAlgorithm,
                authenticatedAttributes,
                TLVs_(new byte[][] { TLV_(StringResolver.Decode(-75933012)), new byte[] { 5, 0 } }),
                TLV_(4, signature)
            });

        // The encapsulated content holds only a content-type OID and no content, so the signed
        // data itself travels separately. The certificate goes under [0] as raw DER.
        var SignedData =
            TLVs_(new byte[][]
            {
                TLV_(1),
                TLV_(new byte[][] { digestAlgorithm }),
                TLVs_(new byte[][] { TLV_(StringResolver.Decode(-75935219)) }),
                TLV_(0xA0, certRawData),
                TLV_(new byte[][] { SignerInfo })
            });

        var ContentInfo =
            TLVs_(new byte[][]
            {
                TLV_(StringResolver.Decode(-75935192)),
                TLV_(0xA0, SignedData)
            });

        return ContentInfo;
    }

    [SecuritySafeCritical]
    byte[] Sign(X509Certificate2 m_x509, byte[] toBeSigned)
    {
        RSA rsa = null;

        try
        {
            // A null key or a CryptographicException both fall through to the CryptoAPI path
            // below. The finally block disposes the key even after a successful return.
            rsa = m_x509.GetRSAPrivateKey();
            if (rsa != null)
            {   
                return rsa.SignData(toBeSigned, HashAlgorithmName.SHA256, RSASignaturePadding.Pkcs1);
            }
        }
        catch (CryptographicException)
        {}
        finally
        {
            rsa?.Dispose();
        }

        IntPtr hProv;
        int cLastError;
        uint dwKeySpec;
        bool fDesiredKeyFreeFlag;
        // Flags 0 ask for the certificate's CryptoAPI provider handle and key spec; failure throws
        // with the Win32 error code.
        if (!CryptAcquireCertificatePrivateKey(m_cert, 0U, IntPtr.Zero,
            out hProv, out dwKeySpec, out fDesiredKeyFreeFlag))
        {
            cLastError = Marshal.GetLastWin32Error();
            throw new Exception("CAPI 'CryptAcquireCertificatePrivateKey' exception: " + cLastError + StringResolver.Decode(-75727644));
        }
        string prov_name;
        bool isMachineKeyStore;
        try
        {
            // The string read for parameter 6 becomes the key container name passed to
            // CspParameters below.
            prov_name = get_provider_params(hProv, 6U);
            var key_info = new byte[4];
            var key_infoSize = 4U;
            // Bit 32 in the value read for parameter 27 selects the machine key store; a failed
            // read counts as the user store.
            isMachineKeyStore = CryptGetProvParam(hProv, 27U, key_info, ref key_infoSize, 0U) &&
                (BitConverter.ToUInt32(key_info, 0) & 32U) != 0;
        }
        finally
        {
            // The handle is released only when the API reports that the caller must free it. This
            // happens before the CSP object reopens the key by container name.
            if (fDesiredKeyFreeFlag)
                CryptReleaseContext(hProv, 0);
        }

        var x509Feisty = new CspParameters(24, null, prov_name);
        x509Feisty.KeyNumber = (int)dwKeySpec;
        // UseExistingKey makes the constructor fail instead of creating a new key when the
        // container has none.
        x509Feisty.Flags = CspProviderFlags.UseExistingKey;
        if (isMachineKeyStore)
            x509Feisty.Flags |= CspProviderFlags.UseMachineKeyStore;

        using (var feisty = new RSACryptoServiceProvider(x509Feisty))
        {
            // Keeps the existing key in its container when this provider object is disposed or
            // finalized.
            feisty.PersistKeyInCsp = true;

            // Signs with SHA-256 and PKCS#1 v1.5 padding, matching the first path.
            return feisty.SignData(toBeSigned, "SHA256");
        }
    }

    [SecuritySafeCritical]
    static string get_provider_params(IntPtr hProv, uint dwParam)
    {
        uint prov_name_size = 0;
        // The first call passes a null buffer to learn the size; a zero size is treated as an
        // error as well.
        if ((!CryptGetProvParam(hProv, dwParam, null, ref prov_name_size, 0U)) || (prov_name_size == 0))
        {
            var cLastError = Marshal.GetLastWin32Error();
            throw new Exception("CAPI 'CryptGetProvParam' exception: " + cLastError + StringResolver.Decode(-75727644));
        }

        var prov_name = new byte[prov_name_size];
        if (!CryptGetProvParam(hProv, dwParam, prov_name, ref prov_name_size, 0U))
        {
            var cLastError = Marshal.GetLastWin32Error();
            throw new Exception("CAPI 'CryptGetProvParam' exception: " + cLastError + StringResolver.Decode(-75727644));
        }

        // Cuts the string at the first NUL byte, or uses the whole buffer if there is none.
        var cr = Array.IndexOf(prov_name, (byte)0);
        return System.Text.Encoding.ASCII.GetString(prov_name, 0, cr < 0 ? (int)prov_name_size : cr);
    }

    static void Der2TLV(byte[] der, out byte[] issuer, out byte[] serial)
    {
        var pos = 0;
        // A header-only step lands on the first byte of the element's contents, so these two calls
        // step into the Certificate and tbsCertificate SEQUENCEs rather than over them.
        pos = Der2TLV_(der, pos, out _);   //the whole cert
        pos = Der2TLV_(der, pos, out _);   //tbsCertificate
        // The version field is present only as an explicit [0] element, so it is skipped only when
        // that tag is seen.
        if (der[pos] == 0xA0)
            pos = Der2TLV_(der, pos);         // skip Version
        // The two-argument overload returns the offset just past the whole element, so the slice
        // keeps tag, length and value together.
        serial = CloneArray(der, pos, Der2TLV_(der, pos) - pos);     //CertificateSerialNumber
        pos = Der2TLV_(der, pos);         //skip SerialNumber
        pos = Der2TLV_(der, pos);         //skip Algorithm
        issuer = CloneArray(der, pos, Der2TLV_(der, pos) - pos);     //Issuer
    }

    /// <summary>
    /// Assumes a one-byte tag and reads the length at pos+1. Short form is the byte itself; long
    /// form gives the count of big-endian length bytes. For 30 82 04 A1 the length is 1185 and
    /// pos+4 is returned.
    /// </summary>
    static int Der2TLV_(byte[] buffer, int pos, out int length)
    {
        var pos1 = pos + 1;
        int first = buffer[pos1++];
        if (first >= 0x80)
        {
            int nLenOfLen = first & 0x7F;
            length = 0;
            for (var i = 0; i < nLenOfLen; i++)
                length = (length << 8) | buffer[pos1++];
        }
        else
            length = first;
        return pos1;
    }

    static int Der2TLV_(byte[] buffer, int pos) => Der2TLV_(buffer, pos, out int length) + length;

    static byte[] CloneArray(byte[] buffer, int start, int length)
    {
        var bytes = new byte[length];
        Array.Copy(buffer, start, bytes, 0, length);

        return bytes;
    }

    //      10.1   TLV (Tag-Length-Value) form that the ASN.1 ECNODING RULES
    static byte[] TLV_(byte TLV_T, byte[] TLV_V)
    {
        byte[] TLV_L;
        var Len = TLV_V.Length;
        if (Len < 128)
            TLV_L = new byte[] { (byte)Len };
        else if (Len < 0x100)
            TLV_L = new byte[] { 0x81, (byte)Len };
        else if (Len < 0x10000)
            TLV_L = new byte[] { 0x82, (byte)(Len >> 8), (byte)Len };
        else
            TLV_L = new byte[] { 0x83, (byte)(Len >> 16), (byte)(Len >> 8), (byte)Len };
        // Values of 16 MiB or more cannot be represented by this three-byte long form.
        var result = new byte[1 + TLV_L.Length + Len];

        result[0] = TLV_T;
        Array.Copy(TLV_L, 0, result, 1, TLV_L.Length);
        Array.Copy(TLV_V, 0, result, 1 + TLV_L.Length, Len);

        return result;
    }

    /// <summary>
    /// Builds a SEQUENCE (0x30) from already encoded elements, concatenated in the given order.
    /// </summary>
    static byte[] TLVs_(byte[][] nDepth2)
    {
        return TLV_(0x30, Array2Array(nDepth2));
    }

    /// <summary>
    /// Builds a SET (0x31) in the given order; only the signed attributes are sorted beforehand.
    /// </summary>
    static byte[] TLV_(byte[][] nDepth2)
    {
        return TLV_(0x31, Array2Array(nDepth2));
    }

    /// <summary>
    /// Builds a one-byte INTEGER, so only 0 to 127 encode as the intended positive value.
    /// </summary>
    static byte[] TLV_(int nDepth1)
    {
        var nDepth2 = new byte[1];
        nDepth2[0] = (byte)nDepth1;
        return TLV_(2, nDepth2);
    }

    static byte[] TLVtime_(DateTime thetime)
    {
        // UTCTime as YYMMDDHHMMSSZ, always 13 bytes; the caller passes a UTC time, so the Z suffix
        // matches.
        return TLV_(
            0x17, /* UtcTime */
            Encoding.ASCII.GetBytes(thetime.ToString(@"yyMMddHHmmss", CultureInfo.InvariantCulture) + "Z"));
    }

    static byte[] TLV_(string TLV_V)
    {
        // Encodes a dotted OID. The first two arcs combine into one byte, 40*a+b (1.2 gives 0x2A).
        // Each later arc is base-128 big-endian, with the high bit set on every byte except the
        // last.
        string[] components = TLV_V.Split('.');
        var ms = new MemoryStream();
        ms.WriteByte((byte)(int.Parse(components[0]) * 40 + int.Parse(components[1])));
        for (var i = 2; i < components.Length; i++)
        {
            var value = long.Parse(components[i]);
            int n;
            byte[] bytes = new byte[10];
            // The n == 0 condition makes an arc of 0 still write one zero byte. 840 splits into 6
            // and 72 and is written as 0x86 0x48.
            for (n = 0; value > 0 || n == 0; value >>= 7)
                bytes[n++] = (byte)(value & 0x7F);
            for (var j = n - 1; j >= 0; j--)
                ms.WriteByte((byte)(bytes[j] | (j > 0 ? 0x80 : 0x00)));
        }
        return TLV_(6, ms.ToArray());
    }

    /// <summary>
    /// Concatenates the arrays in order into one buffer sized to their total length.
    /// </summary>
    static byte[] Array2Array(byte[][] nDepth2)
    {
        var nLength = 0;
        foreach (var buffer in nDepth2)
            nLength += buffer.Length;
        var nDepth1 = new byte[nLength];
        var nStart = 0;
        foreach (var buffer in nDepth2)
        {
            Array.Copy(buffer, 0, nDepth1, nStart, buffer.Length);
            nStart += buffer.Length;
        }
        return nDepth1;
    }

    /// <summary>
    /// Compares as unsigned bytes; when one array is a prefix of the other, the shorter sorts
    /// first.
    /// </summary>
    static int ByteCompare(byte[] l_value, byte[] r_value)
    {
        var size = Math.Min(l_value.Length, r_value.Length);

        for (var i = 0; i < size; i++)
        {
            if (l_value[i] != r_value[i])
                return l_value[i].CompareTo(r_value[i]);
        }

        return l_value.Length.CompareTo(r_value.Length);
    }

    [SecuritySafeCritical]
    void _LoadCertificate(IntPtr pCertCtx)
    {
        m_cert = pCertCtx;
        var pCertCtxStruct = (CertContextStruct)Marshal.PtrToStructure(pCertCtx, typeof(CertContextStruct));
        var pCertInfoStruct = (CertInfo)Marshal.PtrToStructure(pCertCtxStruct.pCertInfo, typeof(CertInfo));

        m_version = pCertInfoStruct.dwVersion;

        // Copies the serial bytes out of native memory so the property does not depend on the
        // native buffer.
        m_serial_number = new byte[pCertInfoStruct.SerialNumber.cbData];
        Marshal.Copy(pCertInfoStruct.SerialNumber.pbData, m_serial_number, 0, m_serial_number.Length);

        var algo = pCertInfoStruct.SignatureAlgorithm.pszObjId;
        m_issuer = _DecodeName(pCertInfoStruct.Issuer);
        m_subject = _DecodeName(pCertInfoStruct.Subject);

        m_valid_from = _FileTimeToDateTime(pCertInfoStruct.NotBefore);
        m_valid_to = _FileTimeToDateTime(pCertInfoStruct.NotAfter);

        // Fills a CryptoAPI signed-encode parameter block with one message certificate and no CRLs
        // or attributes; none of this is read by SignCms.
        m_sign_params = new SignedEncodeInfo();
        m_sign_params.cbSize = (uint)Marshal.SizeOf(typeof(SignedEncodeInfo));
        m_sign_params.dwMsgEncodingType = 0x10001U; // PKCS_7_ASN_ENCODING | X509_ASN_ENCODING
        m_sign_params.pSigningCert = m_cert;
        // The hash OID is derived from the certificate's signature-algorithm OID through _MapOID.
        m_sign_params.HashAlgorithm.pszObjId = _MapOID(algo);
        m_sign_params.HashAlgorithm.Parameters.cbData = 0;
        m_sign_params.pvHashAuxInfo = new IntPtr(0);
        m_sign_params.cMsgCert = 1;
        // Allocates a single pointer-sized slot that holds the certificate context pointer as a
        // one-element array.
        m_sign_params.rgpMsgCert = Marshal.AllocCoTaskMem(Marshal.SizeOf(typeof(IntPtr)));
        Marshal.StructureToPtr(m_cert, m_sign_params.rgpMsgCert, true);
        m_sign_params.cMsgCrl = 0;
        m_sign_params.rgpMsgCrl = new IntPtr(0);
        m_sign_params.cAuthAttr = 0;
        m_sign_params.rgAuthAttr = new IntPtr(0);
        m_sign_params.cUnauthAttr = 0;
        m_sign_params.rgUnauthAttr = new IntPtr(0);
        m_sign_params.dwFlags = 0x0;
        m_sign_params.dwInnerContentType = 0;
    }

    static string _MapOID(string hashAlgorithmName)
    {
        // Dispatches on the length and one distinguishing character, then requires an exact full
        // match. A null input returns null, and any unmatched OID is returned unchanged.
        switch (hashAlgorithmName?.Length)
        {
            case 17:
                switch (hashAlgorithmName[12])
                {
                    case '0':
                        if (StringResolver.Decode(-75932764) == hashAlgorithmName)
                            return StringResolver.Decode(-75933330);
                        break;
                    case '5':
                        if (StringResolver.Decode(-75937803) == hashAlgorithmName)
                            return StringResolver.Decode(-75933330);
                        break;
                }
                break;
            case 19:
                switch (hashAlgorithmName[18])
                {
                    case '2':
                        if (StringResolver.Decode(-75937891) == hashAlgorithmName)
                            return StringResolver.Decode(-75933431);
                        break;
                    case '3':
                        if (StringResolver.Decode(-75937861) == hashAlgorithmName)
                            return StringResolver.Decode(-75933398);
                        break;
                    case '4':
                        if (StringResolver.Decode(-75937983) == hashAlgorithmName)
                            return StringResolver.Decode(-75934016);
                        break;
                }
                break;
            case 20:
                if ('5' == hashAlgorithmName[19])
                {
                    if ("1.2.840.113549.1.1.5" == hashAlgorithmName)
                        return StringResolver.Decode(-75933330);
                }
                else if ('4' == hashAlgorithmName[19] && "1.2.840.113549.1.1.4" == hashAlgorithmName)
                    return StringResolver.Decode(-75933375);
                break;
            case 21:
                switch (hashAlgorithmName[20])
                {
                    // For example, "1.2.840.113549.1.1.11" has length 21 and ends in '1', so it
                    // maps to the same string SignCms uses for digestAlgorithm.
                    case '1':
                        if ("1.2.840.113549.1.1.11" == hashAlgorithmName)
                            return StringResolver.Decode(-75933431);
                        break;
                    case '2':
                        if ("1.2.840.113549.1.1.12" == hashAlgorithmName)
                            return StringResolver.Decode(-75933398);
                        break;
                    case '3':
                        if ("1.2.840.113549.1.1.13" == hashAlgorithmName)
                            return StringResolver.Decode(-75934016);
                        break;
                    case '4':
                        if (StringResolver.Decode(-75933132) == hashAlgorithmName)
                            return StringResolver.Decode(-75937937);
                        break;
                }
                break;
        }
        return hashAlgorithmName;
    }

    [SecuritySafeCritical]
    DateTime _FileTimeToDateTime(System.Runtime.InteropServices.ComTypes.FILETIME winTime)
    {
        // The FILETIME is copied to unmanaged memory because the conversion call takes a pointer.
        var ftPtr = Marshal.AllocCoTaskMem(Marshal.SizeOf(typeof(System.Runtime.InteropServices.ComTypes.FILETIME)));
        Marshal.StructureToPtr(winTime, ftPtr, true);

        SystemTime stUniversalTime = default(SystemTime);
        // The result is not checked; if conversion fails, the fields stay zero and the DateTime
        // constructor throws on year 0.
        Kernel32.FileTimeToSystemTime(ftPtr, ref stUniversalTime);
        Marshal.FreeCoTaskMem(ftPtr);

        // The resulting DateTime holds UTC values but has an unspecified Kind.
        return new DateTime(
            stUniversalTime.wYear,
            stUniversalTime.wMonth,
            stUniversalTime.wDay,
            stUniversalTime.wHour,
            stUniversalTime.wMinute,
            stUniversalTime.wSecond,
            stUniversalTime.wMilliseconds
        );
    }

    [SecuritySafeCritical]
    string _DecodeName(CryptBlob blob)
    {
        var ptr = IntPtr.Zero;

        var decodedSize = 0;
        // Structure type 7 is decoded with the usual two-call pattern: the first call passes a
        // null output buffer and only reports the needed size.
        CryptApi.CryptDecodeObject(0x10001U, 7U, blob.pbData,
            blob.cbData, 0U, ptr, ref decodedSize);

        ptr = Marshal.AllocHGlobal(decodedSize);

        CryptApi.CryptDecodeObject(0x10001U, 7U, blob.pbData,
            blob.cbData, 0U, ptr, ref decodedSize);

        var decodedName = (CertNameInfo)Marshal.PtrToStructure(ptr, typeof(CertNameInfo));

        var pOID = string.Empty;
        var i = 0;
        var currentPtr = decodedName.rgRDN;
        CryptAttribute rdnAttr9 = default(CryptAttribute);
        // Walks the RDNs until an attribute OID matches the resolved one, or the RDNs run out.
        // Only the first attribute of each RDN is examined, and with no match the last RDN's first
        // attribute is used.
        while (StringResolver.Decode(-75938040) != pOID && i < decodedName.cRDN)
        {
            var rdn = (CertRdn)Marshal.PtrToStructure(currentPtr, typeof(CertRdn));
            rdnAttr9 = (CryptAttribute)Marshal.PtrToStructure(rdn.rgRDNAttr, typeof(CryptAttribute));
            pOID = rdnAttr9.pszObjId;
            // Advances by the marshaled size of one CertRdn entry.
            currentPtr = new IntPtr(currentPtr.ToInt64() + Marshal.SizeOf<CertRdn>(rdn));

            i++;
        }

        var arrayData = new byte[rdnAttr9.Value.cbData];

        // Zero RDNs leave the default attribute with no data, which makes the result null.
        if (arrayData.Length == 0)
        {
            Marshal.FreeHGlobal(ptr);
            return null;
        }

        string stringData = null;

        Marshal.Copy(rdnAttr9.Value.pbData, arrayData, 0, arrayData.Length);
        Marshal.FreeHGlobal(ptr);

        // Value type 4 is read byte per character as Latin-1 and type 12 as UTF-16LE; any other
        // type returns null.
        if (rdnAttr9.dwValueType == 4)
            stringData = DrawingHelpers.BytesToLatin1String(arrayData);
        else if (rdnAttr9.dwValueType == 12)
            stringData = Encoding.Unicode.GetString(arrayData, 0, arrayData.Length);

        return stringData;
    }

    [SecuritySafeCritical]
    public object Clone()
    {
        // MemberwiseClone shares every field. The native context is then duplicated so each
        // instance's Dispose frees only its own reference, and the serial array is copied so the
        // instances do not share it.
        var clone = MemberwiseClone() as CertificateContext;

        clone.m_cert = CryptApi.CertDuplicateCertificateContext(m_cert);
        clone.m_serial_number = new byte[m_serial_number.Length];
        m_serial_number.CopyTo(clone.m_serial_number, 0);

        return clone;
    }
}
