/// <summary>
/// Carries a flat record made of short and int fields plus two byte arrays, Payload and Data, with
/// no logic. Because it is a class, every copy of a reference shares one instance, and both arrays
/// stay null until something assigns them.
/// </summary>
internal sealed class PackedRecord
{
    public short Id;	

    public int Count;	

    public byte[] Payload;

    public short Kind;	

    public byte[] Data;

    public int Length;	

    public short Flags;	

    public int Position;	

    public short Type;	

    public int Extra;	

    public short Tag;	

    public int Stride;	

    public short Mode;	

    public int Index;	

    public short Level;	

    public int Weight;	

    public short Channel;	

    public int Depth;	

    public short Rank;	

    public int Span;	

    public short Mark;	

    public short Group;	

    public int Serial;	

    public short Slot;	

    public short Gate;	

    public short Bank;	

    public short Port;	

    public short Pin;	

    public short Code;

}
