/// <summary>
/// Peeks the buffer's first byte as a type tag and lets the matching trailer entry build the object
/// from this reader.
/// </summary>
internal sealed class ValueReader2 : BufferReaderBase {
    private readonly KeyedItemList trailer;

    public ValueReader2(byte[] b, KeyedItemList trailer)
        : base(b) {
        this.trailer = trailer;
    }

    public object CreateObject() {
        byte type = PeekByteAt(0);
        return trailer.FindMatch(type).CreateObject(this);
    }
}
