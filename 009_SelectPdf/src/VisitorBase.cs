/// <summary>
/// A record with no content: reading consumes nothing, ParseCode always returns -1, and writing
/// emits only the 16-bit value 1.
/// </summary>
sealed class VisitorBase : TaggedRecord {
    public override void ReadFrom(BinaryPacketReader reader) {
    }

    public override int ParseCode(ushort h) {
        return -1;
    }

    internal override void WriteTo(BinarySerializer seq) {
        seq.WriteUInt16((ushort)1);
    }
}
