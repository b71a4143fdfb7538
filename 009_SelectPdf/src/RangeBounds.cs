/*
 * Shares two integer bounds, Lower at 0 and Upper at 2.
 */
using System.Diagnostics;

internal struct RangeBounds
{
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public static readonly int Lower = 0;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public static readonly int Upper = 2;
}
