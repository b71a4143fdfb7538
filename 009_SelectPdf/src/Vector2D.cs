/*
 * Two-dimensional vector of doubles with value semantics, used for lengths, dot and cross
 * products, angles and to offset points. Arithmetic is offered both as operators and as static
 * methods with the same formulas, and explicit conversions turn it into a PointD or an Extent. The
 * components are plain fields, so SetX, SetY and Negate change a value in place.
 */
using System;
using System.Diagnostics;

internal struct Vector2D : IFormattable
{
    public Vector2D(double x, double y)
    {
        this.X = x;
        this.Y = y;
    }

    /// <summary>
    /// Euclidean length, e.g. (3, 4) gives 5; LengthSquared skips the square root and suffices for
    /// comparing lengths.
    /// </summary>
    public double Length()
    {
        return Math.Sqrt(this.X * this.X + this.Y * this.Y);
    }

    public double LengthSquared()
    {
        return this.X * this.X + this.Y * this.Y;
    }

    public double GetX()
    {
        return this.X;
    }

    public void SetX(double value)
    {
        this.X = value;
    }

    public double GetY()
    {
        return this.Y;
    }

    public void SetY(double value)
    {
        this.Y = value;
    }

    public static Vector2D Add(Vector2D left, Vector2D right)
    {
        return new Vector2D(left.X + right.X, left.Y + right.Y);
    }

    public static PointD Add(Vector2D vector, PointD point)
    {
        return new PointD(point.X + vector.X, point.Y + vector.Y);
    }

    /// <summary>
    /// Atan2 of the cross and dot products gives the signed angle from left to right in radians, in
    /// (-π, π], which is then multiplied by the constant; e.g. (1, 0) to (0, 1) gives Atan2(1, 0) =
    /// π/2 before scaling.
    /// </summary>
    public static double AngleBetween(Vector2D left, Vector2D right)
    {
        return Math.Atan2(left.X * right.Y - right.X * left.Y, left.X * right.X + left.Y * right.Y) * 57.2957795130823;
    }

    /// <summary>
    /// The z component of the three-dimensional cross product: zero for parallel vectors, and (1,
    /// 0) with (0, 1) gives 1.
    /// </summary>
    public static double Cross(Vector2D left, Vector2D right)
    {
        return left.X * right.Y - left.Y * right.X;
    }

    public static double Cross2(Vector2D left, Vector2D right)
    {
        return left.X * right.Y - left.Y * right.X;
    }

    /// <summary>
    /// Multiplication binds first, so this is (vector * 1.0) / divisor through the / operator; a
    /// zero divisor yields infinities or NaN, not an exception.
    /// </summary>
    public static Vector2D Divide(Vector2D vector, double divisor)
    {
        return vector * 1.0 / divisor;
    }

    /// <summary>
    /// This uses double.Equals, so NaN components compare equal here, unlike the == operator, where
    /// NaN never equals itself.
    /// </summary>
    public static bool AreEqual(Vector2D left, Vector2D right)
    {
        return left.GetX().Equals(right.GetX()) && left.GetY().Equals(right.GetY());
    }

    public override bool Equals(object obj)
    {
        if (obj == null || !(obj is Vector2D))
        {
            return false;
        }
        Vector2D other = (Vector2D)obj;
        return AreEqual(this, other);
    }

    public bool IsEqualTo(Vector2D other)
    {
        return AreEqual(this, other);
    }

    public override int GetHashCode()
    {
        double x = this.GetX();
        double y = this.GetY();
        return x.GetHashCode() ^ y.GetHashCode();
    }

    public static Vector2D Scale(Vector2D vector, double factor)
    {
        return new Vector2D(vector.X * factor, vector.Y * factor);
    }

    public static Vector2D Multiply(double factor, Vector2D vector)
    {
        return new Vector2D(vector.X * factor, vector.Y * factor);
    }

    public static double Dot(Vector2D left, Vector2D right)
    {
        return left.X * right.X + left.Y * right.Y;
    }

    /// <summary>
    /// Changes this value in place; when it is called on a copy, such as a value returned from a
    /// method, the original is unchanged.
    /// </summary>
    public void Negate()
    {
        this.X = -this.X;
        this.Y = -this.Y;
    }

    public static Vector2D operator +(Vector2D left, Vector2D right)
    {
        return new Vector2D(left.X + right.X, left.Y + right.Y);
    }

    /// <summary>
    /// Translates the point by the vector; only the vector-first operand order is defined.
    /// </summary>
    public static PointD operator +(Vector2D vector, PointD point)
    {
        return new PointD(point.X + vector.X, point.Y + vector.Y);
    }

    /// <summary>
    /// Divides by multiplying with the reciprocal of the divisor.
    /// </summary>
    public static Vector2D operator /(Vector2D vector, double divisor)
    {
        return vector * (1.0 / divisor);
    }

    public static bool operator ==(Vector2D left, Vector2D right)
    {
        return left.GetX() == right.GetX() && left.GetY() == right.GetY();
    }

    /// <summary>
    /// Drops the signs, e.g. (-3, 4) becomes an Extent of 3 by 4.
    /// </summary>
    public static explicit operator Extent(Vector2D vector)
    {
        return new Extent(Math.Abs(vector.X), Math.Abs(vector.Y));
    }

    public static explicit operator PointD(Vector2D vector)
    {
        return new PointD(vector.X, vector.Y);
    }

    public static bool operator !=(Vector2D left, Vector2D right)
    {
        return !(left == right);
    }

    public static Vector2D operator *(Vector2D vector, double factor)
    {
        return new Vector2D(vector.X * factor, vector.Y * factor);
    }

    public static Vector2D operator *(double factor, Vector2D vector)
    {
        return new Vector2D(vector.X * factor, vector.Y * factor);
    }

    /// <summary>
    /// Vector times vector is the dot product, a scalar, not a component-wise product.
    /// </summary>
    public static double operator *(Vector2D left, Vector2D right)
    {
        return left.X * right.X + left.Y * right.Y;
    }

    public static Vector2D operator -(Vector2D left, Vector2D right)
    {
        return new Vector2D(left.X - right.X, left.Y - right.Y);
    }

    public static Vector2D operator -(Vector2D vector)
    {
        return new Vector2D(-vector.X, -vector.Y);
    }

    public static Vector2D Subtract(Vector2D left, Vector2D right)
    {
        return new Vector2D(left.X - right.X, left.Y - right.Y);
    }

    /// <summary>
    /// Format and provider are ignored; the output is whatever the parameterless ToString gives.
    /// </summary>
    string IFormattable.ToString(string format, IFormatProvider formatProvider)
    {
        return this.ToString();
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal double X;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal double Y;
}
