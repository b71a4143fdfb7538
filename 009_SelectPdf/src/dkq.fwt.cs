/*
 * Holds eight integers as a fixed record. The constructor copies its arguments in order into the
 * readonly fields B0 to B7, and nothing can change them afterwards, so a copied IntOctet always
 * carries the same values.
 */
using System.Security.Cryptography;

internal struct IntOctet
{
	/// <summary>
	/// The Never setting hides each field from the debugger's variable windows, so inspecting an
	/// IntOctet shows none of its eight values.
	/// </summary>
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	internal readonly int B0;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	internal readonly int B1;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	internal readonly int B2;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	internal readonly int B3;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	internal readonly int B4;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	internal readonly int B5;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	internal readonly int B6;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	internal readonly int B7;

	internal IntOctet(int b0, int b1, int b2, int b3, int b4, int b5, int b6, int b7)
	{
		this.B0 = b0;
		this.B1 = b1;
		this.B2 = b2;
		this.B3 = b3;
		this.B4 = b4;
		this.B5 = b5;
		this.B6 = b6;
		this.B7 = b7;
	}
}
