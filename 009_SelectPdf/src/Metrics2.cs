/// <summary>
/// Plain mutable record of integers; the constructor sets only Count and Index, leaving Depth,
/// Flags and Tag at zero and Values null, and ToString joins Index, Count, Depth, Flags and Tag
/// between decoded labels.
/// </summary>
internal sealed class Metrics2
{
    public int Index;
    public int Count;
    public int Depth;
    public int Flags;

    public int[] Values;

    public int Tag;
    public Metrics2(int count, int index)
    {
        this.Count = count;
        this.Index = index;
    }

    public override string ToString()
    {
        string temp = StringResolver.Decode(-75580469) + this.Index + StringResolver.Decode(-75580475) + this.Count + StringResolver.Decode(-75580458) + this.Depth + StringResolver.Decode(-75499827) + this.Flags + StringResolver.Decode(-75580445) + this.Tag + StringResolver.Decode(-75510304);
        return temp;
    }
}
