/*
 * Wraps an X509 certificate and signs given bytes with its private key. The constructor normalizes
 * the hash algorithm name through ResourceReader and picks the signature algorithm name from the
 * key type, so only RSA and DSA service provider keys are accepted. SignData2 branches on the same
 * key type. RSA keys are exported when possible and then signed by Signer or by a fresh provider;
 * otherwise the certificate's own provider signs. DSA keys sign directly.
 */
using System;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;

/// <summary>
/// The actual certificate and hash algorithm needed for signing data
/// </summary>
internal sealed class CertificateSigner
{
    X509Certificate2 _certificate;
    string _digestAlgorithm;
    string _signatureAlgorithm;

    /// <summary>
    /// Holds the certificate used for signing
    /// </summary>
    internal CertificateSigner(
        X509Certificate2 certificate, string hashAlgorithm)
    {
        _certificate = certificate;
        var digestHelper = new ResourceReader();
        // The name goes through MapNameUpper and then MapName, and the result is what SignData2
        // compares against and passes on as the hash algorithm.
        _digestAlgorithm = digestHelper.MapName(digestHelper.MapNameUpper(hashAlgorithm));

        // A certificate without a private key has a null PrivateKey, so it matches neither type
        // and throws here, with nothing appended to the message.
        if (certificate.PrivateKey is RSACryptoServiceProvider)
            _signatureAlgorithm = StringResolver.Decode(-75933109);
        else if (certificate.PrivateKey is DSACryptoServiceProvider)
            _signatureAlgorithm = StringResolver.Decode(-75933079);
        else
            throw new ArgumentException(
                "Certificate keyAlgorithm is not implemented " + certificate.PrivateKey?.ToString());
    }

    /// <summary>
    /// Returns whether the private key can be exported; false if that cannot be determined.
    /// </summary>
    bool CertificatePrivateKeyIsExportable(CspKeyContainerInfo cspKeyContainerInfo)
    {
        // Reading Exportable can throw when the key container cannot be accessed; treating that as
        // false sends SignData2 to the non-exporting path.
        try
        {
            return cspKeyContainerInfo.Exportable;
        }
        catch
        {
            return false;
        }
    }

    /// <summary>
    /// Signs the specified data.
    /// </summary>
    public byte[] SignData2(byte[] hash)
    {
        if (_certificate.PrivateKey is RSACryptoServiceProvider)
        {
            var rsaCsp = (RSACryptoServiceProvider)_certificate.PrivateKey;
            if (rsaCsp != null)
            {
                if (rsaCsp.CspKeyContainerInfo != null)
                    if (CertificatePrivateKeyIsExportable(rsaCsp.CspKeyContainerInfo))
                    {
                        var parms = rsaCsp.ExportParameters(true);

                        // Only for this one digest name is the key rebuilt as a CompositeKey and
                        // signed by Signer; every other name uses the framework provider.
                        if (_digestAlgorithm == StringResolver.Decode(-75934067))
                        {
                            var modulus = new BigInteger(1, parms.Modulus);
                            var pubExp = new BigInteger(1, parms.Exponent);

                            var rsaParameters = new CompositeKey(
                                modulus,
                                pubExp,
                                new BigInteger(1, parms.D),
                                new BigInteger(1, parms.P),
                                new BigInteger(1, parms.Q),
                                new BigInteger(1, parms.DP),
                                new BigInteger(1, parms.DQ),
                                new BigInteger(1, parms.InverseQ));
                            var dSigner = new Signer(rsaParameters, _digestAlgorithm);
                            var hashedBytes = dSigner.Sign(hash);
                            return hashedBytes;
                        }
                        else
                        {
                            using (var rsaCsp2 = new RSACryptoServiceProvider())
                            {
                                rsaCsp2.ImportParameters(parms);
                                // SignData computes the digest of the given bytes with
                                // _digestAlgorithm itself before signing.
                                var signedHashValue = rsaCsp2.SignData(hash, _digestAlgorithm);
                                return signedHashValue;
                            }
                        }
                    }

                // Reached when the container info is missing or the key is not exportable, so the
                // certificate's own provider signs in place.
                return rsaCsp.SignData(hash, _digestAlgorithm);
            }
        }
        else
        {
            // The constructor accepted only RSA or DSA keys, so this branch expects a DSA
            // provider, whose SignData(byte[]) hashes with SHA-1 whatever _digestAlgorithm is.
            var dsaCsp = (DSACryptoServiceProvider)_certificate.PrivateKey;
            return dsaCsp.SignData(hash);
        }
        return null;
    }

    /// <summary>
    /// Gets the hash algorithm name
    /// </summary>
    internal string HashName() { return _digestAlgorithm; }

    /// <summary>
    /// Gets the signature algorithm name
    /// </summary>
    internal string SignatureAlgorithm() { return _signatureAlgorithm; }
}
