/// <summary>
/// The parameter block for signing a message through the Windows crypto API. Each c-prefixed count
/// gives the length of the array addressed by the pointer field after it, and cbSize holds this
/// structure's size in bytes.
/// </summary>
internal struct SignedMessageParams {
    public uint cbSize;
    public uint dwMsgEncodingType;
    public nint pSigningCert;
    public AlgorithmId HashAlgorithm;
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
    public AlgorithmId HashEncryptionAlgorithm;
    public nint pvHashEncryptionAuxInfo;
}
