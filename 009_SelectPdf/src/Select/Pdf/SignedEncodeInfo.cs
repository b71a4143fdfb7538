/*
 * Native signing parameters: size, encoding type, signing certificate, and the hash and
 * hash-encryption algorithms. It also holds counted pointer arrays of certificates, CRLs and
 * attributes, with each c-prefixed count placed directly before the rg-prefixed pointer it sizes.
 */
namespace Select.Pdf
{
    using System;

    internal struct SignedEncodeInfo
    {
        public uint cbSize;
        public uint dwMsgEncodingType;
        public nint pSigningCert;
        public CryptAlgorithmId HashAlgorithm;
        public nint pvHashAuxInfo;
        public uint cMsgCert;
        public nint rgpMsgCert;
        public uint cMsgCrl;
        public nint rgpMsgCrl;
        public uint cAuthAttr;
        public nint rgAuthAttr;
        public uint cUnauthAttr;
        public nint rgUnauthAttr;
        public uint dwFlags;
        public uint dwInnerContentType;
        public CryptAlgorithmId HashEncryptionAlgorithm;
        public nint pvHashEncryptionAuxInfo;
    }
}
