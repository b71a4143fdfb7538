/*
 * Wraps one int, Value, in a sequential struct that has the same shape as FlagHolder2 and is
 * hidden from debugger views.
 */
using System.Runtime.InteropServices;

using System.Diagnostics;


[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
internal struct HandleHolder
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] public int	Value;
}
