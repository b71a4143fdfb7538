/// <summary>
/// Returns code 0 for every name and reads nothing from the packet reader.
/// </summary>
internal sealed class NullVisitor2 : CodeReader
{
    public override ushort GetCode(string name)
	{
        return 0;
    }

    public override void ReadFrom(BinaryPacketReader reader)
	{
    }
}
