/// <summary>
/// An algorithm given by its object identifier, with an encoded parameters blob.
/// </summary>
internal struct AlgorithmId {
    public string pszObjId;
    public ByteBlob Parameters;
}
