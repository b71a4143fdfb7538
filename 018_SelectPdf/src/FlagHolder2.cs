/*
 * Wraps one int in a sequential struct for marshalling, hidden from debugger views.
 */
using System.Runtime.InteropServices;

using System.Diagnostics;


[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
internal struct FlagHolder2
{
	[DebuggerBrowsable(DebuggerBrowsableState.Never)] public int	Payload;
}
