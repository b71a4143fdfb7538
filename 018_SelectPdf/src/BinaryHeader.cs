/// <summary>
/// Holds a header record as mutable short and int fields, including Left, Top, Right and Bottom,
/// and has no behaviour of its own.
/// </summary>
internal sealed class BinaryHeader
{
    internal short	Major;
    internal int	Offset;
    internal short	Minor;
    internal int	Size;
    internal short	Left;
    internal short	Top;
    internal short	Right;
    internal short	Bottom;
    internal short	Reserved1;
    internal short	Reserved2;
}
