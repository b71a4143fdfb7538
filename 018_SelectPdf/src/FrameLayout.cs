/*
 * Lays out a fixed-order record for marshalling. It embeds a FontMetrics value inline among
 * integer, byte and pointer-sized fields, and every field is hidden from debugger views. The
 * record's shape depends only on field order and field widths; it has no methods.
 */
using System.Runtime.InteropServices;

using System.Diagnostics;


/// <summary>
/// Sequential layout ties each field's offset to declaration order. Inserting, removing or
/// reordering a field moves every later offset. CharSet.Ansi controls how any string data in the
/// layout is marshalled.
/// </summary>
[StructLayout(LayoutKind.Sequential, CharSet=CharSet.Ansi)]
internal struct FrameLayout
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] public uint	Flags;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] public FontMetrics	Metrics;
    /// <summary>
    /// This is a single byte between larger fields, so padding may follow it, depending on the
    /// alignment of the next field.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] public byte	Mode;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] public BrushHandle	Brush;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] public uint	Rows;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] public uint	Columns;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] public int	X;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] public int	Y;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] public int	Z;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] public uint	Span;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] public int	ClipLeft;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] public int	ClipRight;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] public uint	ClipTop;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] public uint	ClipBottom;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] public uint	Capacity;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] public LayoutInfo	Layout;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] public int	Width;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] public int	Height;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] public uint	Stride;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] public uint	Pitch;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] public Header	HeaderA;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] public Header	HeaderB;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] public Header	HeaderC;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] public Header	HeaderD;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] public uint	Tally;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] public int	Shift;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] public int	Bias;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] public int	Scale;
    /// <summary>
    /// The four nint fields are pointer-sized, so the struct's total size and the offsets of these
    /// fields differ between 32-bit and 64-bit processes.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] public nint	OriginX;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] public nint	OriginY;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] public nint	ExtentX;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] public nint	ExtentY;
}
