/*
 * Holds a point in double precision and converts to and from the System.Drawing point types.
 * Equality compares both coordinates with double.Equals, and the hash XORs the two coordinate
 * hashes, so points such as (1, 2) and (2, 1) share a hash.
 */
using System;
using System.Drawing;

internal struct PointD : IFormattable
{
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	internal double X;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	internal double Y;

	public PointD(double x, double y)
	{
		X = x;
		Y = y;
	}

	public double GetX()
	{
		return X;
	}

	public void SetX(double value)
	{
		X = value;
	}

	public double GetY()
	{
		return Y;
	}

	public void SetY(double value)
	{
		Y = value;
	}

	/// <summary>
	/// Converts a <see cref="PointD" /> to a <see cref="T:System.Drawing.Point" />.
	/// </summary>
	/// <param name="p">The <see cref="PointD" /> to convert.</param>
	/// <returns>A <see cref="T:System.Drawing.Point" /> that represents the specified <see cref="PointD" />.</returns>
	public static implicit operator Point(PointD p)
	{
		// The int casts truncate toward zero, so (2.7, -1.9) becomes (2, -1).
		return new Point((int)p.GetX(), (int)p.GetY());
	}

	/// <summary>
	/// Converts a <see cref="PointD" /> to a <see cref="T:System.Drawing.PointF" />.
	/// </summary>
	/// <param name="p">The <see cref="PointD" /> to convert.</param>
	/// <returns>A <see cref="T:System.Drawing.PointF" /> that represents the specified <see cref="PointD" />.</returns>
	public static implicit operator PointF(PointD p)
	{
		// Narrowing to float can lose precision.
		return new PointF((float)p.GetX(), (float)p.GetY());
	}

	/// <summary>
	/// Converts a <see cref="T:System.Drawing.Point" /> to a <see cref="PointD" />.
	/// </summary>
	/// <param name="p">The <see cref="T:System.Drawing.Point" /> to convert.</param>
	/// <returns>A <see cref="PointD" /> that represents the specified <see cref="T:System.Drawing.Point" />.</returns>
	public static implicit operator PointD(Point p)
	{
		return new PointD(p.X, p.Y);
	}

	/// <summary>
	/// Converts a <see cref="T:System.Drawing.PointF" /> to a <see cref="PointD" />.
	/// </summary>
	/// <param name="p">The <see cref="T:System.Drawing.PointF" /> to convert.</param>
	/// <returns>A <see cref="PointD" /> that represents the specified <see cref="T:System.Drawing.PointF" />.</returns>
	public static implicit operator PointD(PointF p)
	{
		return new PointD(p.X, p.Y);
	}

	/// <summary>
	/// Determines whether two points have equal coordinates.
	/// </summary>
	public static bool AreEqual(PointD lhs, PointD rhs)
	{
		// double.Equals treats NaN as equal to NaN, unlike ==, so a point with NaN coordinates
		// equals itself.
		if (lhs.GetX().Equals(rhs.GetX()))
		{
			return lhs.GetY().Equals(rhs.GetY());
		}
		return false;
	}

	public override bool Equals(object obj)
	{
		// Boxed values of other types, including Point and PointF, give false, since the implicit
		// conversions do not apply to an object argument.
		if (obj == null || !(obj is PointD))
		{
			return false;
		}
		return AreEqual(this, (PointD)obj);
	}

	public bool IsEqualTo(PointD value)
	{
		return AreEqual(this, value);
	}

	public override int GetHashCode()
	{
		int hashCode = GetX().GetHashCode();
		int hashCode2 = GetY().GetHashCode();
		return hashCode ^ hashCode2;
	}

	/// <summary>
	/// The struct is changed in place, so calling this on a copy, such as one returned by a method,
	/// leaves the original unchanged.
	/// </summary>
	public void Offset(double dx, double dy)
	{
		this.X += dx;
		this.Y += dy;
	}

	string IFormattable.ToString(string format, IFormatProvider formatProvider)
	{
		// Format and provider are ignored.
		return ToString();
	}
}
