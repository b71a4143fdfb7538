/// <summary>
/// Abstract base for nodes read from a binary reader. Create reads a 16-bit selector: 0 makes a
/// NameTable2 and 1 makes a NullMetadata, and each then reads its own data from the same reader.
/// Any other selector returns null after consuming only those two bytes. GetHandle gives every
/// subclass the same fixed key.
/// </summary>
internal abstract class StructureNode : NativeHandleBase
{
    public abstract string GetDisplayName();

    internal abstract string GetDisplayNameFor(ushort first, ushort second);

    [System.Runtime.CompilerServices.SpecialName]
    internal override uint GetHandle()
    {
        return KeyTable.HashKey012;
    }

    internal static StructureNode Create(FontBase2 font, BinaryPacketReader reader)
    {
        StructureNode node;
        switch (reader.ReadUInt16())
        {
            case 0:
                {
                    node = new NameTable2(font);
                    break;
                }

            case 1:
                {
                    node = new NullMetadata(font);
                    break;
                }

            default:
                {
                    return null;
                }
        }

        node.ReadFrom(reader);
        return node;
    }
}
