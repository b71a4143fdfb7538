/*
 * A mutable pair of double coordinates, built from two values, copied from another PointD, or
 * taken from a Point's ikk and ikl.
 */
using System.Diagnostics;

/// <summary>
/// Point object. Doubles for a minor extra bit of precision over floats.
/// </summary>
internal struct PointD {
	
	/// <summary>Gets the x coordinate</summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public double X;

	/// <summary>Gets the y coordinate</summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public double Y;

	/// <summary>Creates a new point</summary>
	/// <param name="x">the x coordinate</param>
	/// <param name="y">the y coordinate</param>
	public PointD(double x, double y) {
		this.X = x;
		this.Y = y;
	}

	/// <summary>
	/// Copies both coordinates. Because PointD is a struct, the new point is independent of the
	/// source.
	/// </summary>
	public PointD(PointD point) {
		this.X = point.X;
		this.Y = point.Y;
	}

	public PointD(Point p) {
		this.X = p.ikk;
		this.Y = p.ikl;
	}
}
