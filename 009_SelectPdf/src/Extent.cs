/*
 * Holds a non-negative width and height, plus one special unset value whose fields are both
 * negative infinity. The constructor and the setters reject negatives, so the unset value is
 * reachable only through GetUnset, and IsUndefined recognises it by its negative width. Equality,
 * hashing and the setters all branch on that test. Unset values compare equal to each other and
 * hash to 0, and the setters refuse to change them.
 */
using System;
using System.Diagnostics;

/// <summary>
/// Represents an ordered pair of width and height numbers that specify a size.
/// </summary>
internal struct Extent : IFormattable
{
    /// <summary>
    /// Represents the width of the size.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal double width;

    /// <summary>
    /// Represents the height of the size.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal double height;

    /// <summary>
    /// Built by CreateUnset in the static constructor, because the public constructor would reject
    /// its negative fields.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private static readonly Extent unset;

    static Extent()
    {
        unset = CreateUnset();
    }

    /// <summary>
    /// Initializes a new instance of the <see cref="Extent"/> struct.
    /// </summary>
    /// <param name="width">The initial width, must be zero or positive.</param>
    /// <param name="height">The initial height, must be zero or positive.</param>
    public Extent(double width, double height)
    {
        // Zero is allowed. Either negative argument throws ArgumentException before any field is
        // set.
        if (width < 0.0 || height < 0.0)
        {
            throw new ArgumentException(StringResolver.Decode(-75899366));
        }
        this.width = width;
        this.height = height;
    }

    /// <summary>
    /// Returns an unset instance.  Width and Height are negative infinity.
    /// </summary>
    public static Extent GetUnset()
    {
        return unset;
    }

    /// <summary>
    /// The height.
    /// </summary>
    public double GetHeight()
    {
        Extent rv1 = this;
        return rv1.height;
    }

    /// <summary>
    /// The height.
    /// </summary>
    public void SetHeight(double value)
    {
        // As a struct method, this changes only the instance it is called on. Calling it on a
        // value returned by a method such as GetUnset or TextElement4.GetBounds changes that
        // returned copy, not the stored one.
        if (this.IsUndefined())
        {
            throw new InvalidOperationException(StringResolver.Decode(-75898960));
        }
        // Zero passes and negatives throw ArgumentException; an unset instance has already thrown
        // InvalidOperationException above. SetWidth follows the same order.
        if (value >= 0.0)
        {
            height = value;
            return;
        }
        throw new ArgumentException(StringResolver.Decode(-75898927));
    }

    public bool IsUndefined()
    {
        Extent rv1 = this;
        // Only width is tested, which identifies the unset value because every other path keeps
        // width at zero or above.
        return rv1.width < 0.0;
    }

    /// <summary>
    /// The width of the size.
    /// </summary>
    public double GetWidth()
    {
        Extent rv1 = this;
        return rv1.width;
    }

    /// <summary>
    /// The width of the size.
    /// </summary>
    public void SetWidth(double value)
    {
        if (this.IsUndefined())
        {
            throw new InvalidOperationException(StringResolver.Decode(-75898960));
        }
        if (value >= 0.0)
        {
            width = value;
            return;
        }
        throw new ArgumentException(StringResolver.Decode(-75898889));
    }

    private static Extent CreateUnset()
    {
        // The object initializer writes the fields directly, so the constructor's non-negative
        // check never runs.
        Extent s = new Extent
        {
            width = double.NegativeInfinity,
            height = double.NegativeInfinity
        };
        return s;
    }

    public static bool AreEqual(Extent a, Extent e)
    {
        // For a defined left side, both fields are compared with double.Equals. For an unset left
        // side, the result depends only on whether the right side is unset too, and heights are
        // not compared.
        if (!a.IsUndefined())
        {
            if (a.GetWidth().Equals(e.GetWidth()))
            {
                return a.GetHeight().Equals(e.GetHeight());
            }
            return false;
        }
        return e.IsUndefined();
    }

    public override bool Equals(object o)
    {
        if (o is Extent extent)
        {
            return AreEqual(this, extent);
        }
        return false;
    }

    public bool IsEqualTo(Extent size)
    {
        return AreEqual(this, size);
    }

    public override int GetHashCode()
    {
        int result;
        // Unset values all hash to 0, matching AreEqual, which treats every unset value as equal.
        // Defined values XOR the two field hashes, so (2, 3) and (3, 2) hash alike.
        if (IsUndefined() == false)
        {
            double width = GetWidth();
            double height = GetHeight();
            result = width.GetHashCode() ^ height.GetHashCode();
        }
        else
        {
            result = 0;
        }
        return result;
    }

    /// <summary>
    /// Returns <b>true</b> if compares equal.
    /// </summary>
    public static bool operator ==(Extent left, Extent right)
    {
        // Compares the raw fields with the double == operator rather than through AreEqual. Two
        // unset values still compare equal, since negative infinity equals itself.
        bool success = left.GetWidth() == right.GetWidth();
        success &= left.GetHeight() == right.GetHeight();
        return success;
    }

    /// <summary>
    /// Converts an Extent to a pair of type <see cref="Vector2D"/>.
    /// </summary>
    /// <param name="size">The size to convert.</param>
    public static explicit operator Vector2D(Extent size)
    {
        // Copies the fields as stored, so an unset size converts to a pair of negative infinities;
        // the PointD conversion below does the same.
        Vector2D pair = new Vector2D(size.width, size.height);
        return pair;
    }

    /// <summary>
    /// Converts an Extent to a point of type <see cref="PointD"/>.
    /// </summary>
    /// <param name="size">The size to convert.</param>
    public static explicit operator PointD(Extent size)
    {
        PointD point = new PointD(size.width, size.height);
        return point;
    }

    /// <summary>
    /// Returns <b>true</b> if compares unequal.
    /// </summary>
    public static bool operator !=(Extent left, Extent right)
    {
        return !(left == right);
    }

    string IFormattable.ToString(string format, IFormatProvider provider)
    {
        Extent rv1 = this;
        // The format and provider arguments are ignored.
        string result = rv1.ToString();
        return result;
    }
}
