/*
 * Holds a 2D affine transform as six float fields and does nothing beyond printing them.
 */
using System.Diagnostics;


internal struct AffineMatrix
{
	/// <summary>
	/// Prints M11 M12 M21 M22 OffsetX OffsetY separated by spaces, using current-culture number
	/// formatting, so the decimal separator may be a comma.
	/// </summary>
	public override string ToString()
	{
		return string.Concat(new string[]
		{
			this.M11.ToString(),
			" ",
			this.M12.ToString(),
			" ",
			this.M21.ToString(),
			" ",
			this.M22.ToString(),
			" ",
			this.OffsetX.ToString(),
			" ",
			this.OffsetY.ToString()
		});
	}

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public float M11;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public float M12;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public float M21;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public float M22;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public float OffsetX;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public float OffsetY;
}
