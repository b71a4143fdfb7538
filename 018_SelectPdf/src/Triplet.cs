/*
 * Holds three sequential ints, X, Y and Z, which marshal as a twelve-byte record hidden from
 * debugger views.
 */
using System.Runtime.InteropServices;

using System.Diagnostics;


[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
internal struct Triplet
{
	[DebuggerBrowsable(DebuggerBrowsableState.Never)] public int	X;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)] public int	Y;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)] public int	Z;
}
