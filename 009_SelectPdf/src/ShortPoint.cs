/*
 * Stores a point as two 16-bit coordinates and converts implicitly to and from System.Drawing
 * Point and PointF.
 */
using System.Drawing;

internal struct ShortPoint {
    /** x coordinate */
	public short x;
    /** y coordinate */
	public short y;

	public ShortPoint(short x, short y) {
		this.x = x;
		this.y = y;
	}

	public static implicit operator Point(ShortPoint value) {
		return new Point(value.x, value.y);
	}

	public static implicit operator PointF(ShortPoint value) {
		return new PointF(value.x, value.y);
	}

	/// <summary>
	/// Narrows each int with a cast and no range check. In the default unchecked context, 40000
	/// wraps to -25536.
	/// </summary>
	public static implicit operator ShortPoint(Point value) {
		return new ShortPoint((short)value.X, (short)value.Y);
	}

	/// <summary>
	/// Truncates float coordinates toward zero, so (3.7, -2.9) becomes (3, -2).
	/// </summary>
	public static implicit operator ShortPoint(PointF value) {
		return new ShortPoint((short)value.X, (short)value.Y);
	}
}
