/// <summary>
/// A signing attribute made of an object identifier, a value type and a blob holding its value.
/// </summary>
internal struct CryptAttribute {
    public string pszObjId;
    public int dwValueType;
    public ByteBlob Value;
}
