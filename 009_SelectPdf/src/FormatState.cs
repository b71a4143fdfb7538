/// <summary>
/// Reads a small header record from a BinaryPacketReader. The first 32-bit value sets the enabled
/// flag only when it equals KeyTable.HashKey015. A 16-bit level follows, then three 16-bit values
/// that are read and dropped. A null reader leaves both fields unchanged.
/// </summary>
internal sealed class FormatState {
    private ushort level;
    private bool enabled;

    public ushort GetLevel() {
        return level;
    }
    private void SetLevel(ushort value) { level = value; }

    public bool IsEnabled() {
        return enabled;
    }
    private void SetEnabled(bool value) { enabled = value; }

    public void ApplyFrom(BinaryPacketReader reader) {
        if (reader != null) {
            SetEnabled(KeyTable.HashKey015 == reader.ReadUInt32());
            SetLevel(reader.ReadUInt16());
            reader.ReadUInt16();
            reader.ReadUInt16();
            reader.ReadUInt16();
        }
    }
}
