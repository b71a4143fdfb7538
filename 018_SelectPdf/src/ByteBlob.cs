/// <summary>
/// A byte count paired with a native pointer to that many bytes.
/// </summary>
internal struct ByteBlob {
    public int cbData;
    public nint pbData;
}
