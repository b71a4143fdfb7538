/// <summary>
/// Reads a packet's first body byte as a boolean, where any non-zero byte counts as true.
/// </summary>
internal sealed class BooleanValue3 : Packet {
    public bool AsBoolean()
    {
        return Body[0] != 0;
    }
}
