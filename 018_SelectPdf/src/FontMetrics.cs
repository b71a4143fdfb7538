/*
 * Holds a fixed-order record of font values: eleven int fields, four ushort fields and five byte
 * fields, all hidden from debugger views. FrameLayout embeds this struct by value, so any change
 * in size or order here also moves every FrameLayout field after Metrics.
 */
using System.Runtime.InteropServices;

using System.Diagnostics;


[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
internal struct FontMetrics
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] public int	Ascent;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] public int	Descent;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] public int	LineGap;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] public int	Weight;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] public int	Italic;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] public int	Underline;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] public int	Strikeout;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] public int	Charset;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] public int	PitchFamily;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] public int	Family;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] public int	Face;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] public ushort	Style;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] public ushort	Quality;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] public ushort	Precision;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] public ushort	Clip;
    /// <summary>
    /// The fields total 11×4 + 4×2 + 5×1 = 57 bytes. The ushorts start at offset 44 and the bytes
    /// at 52. The int fields give the struct 4-byte alignment, so its marshalled size rounds up to
    /// 60, with three padding bytes after Orientation.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] public byte	OutPrecision;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] public byte	OutClip;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] public byte	OutQuality;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] public byte	Protocol;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] public byte	Orientation;
}
