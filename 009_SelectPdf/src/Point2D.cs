/*
 * Holds an X and Y pair of decimals with value equality. Two instances are equal when they report
 * the same EqualityContract type and equal X and Y, and the hash code mixes the same three parts
 * so that equal instances hash alike. CopyRecord goes through the protected copy constructor to
 * give a separate instance with the same coordinates.
 */
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Text;

internal sealed class Point2D : IEquatable<Point2D>
{
    public Point2D()
    {
    }

    protected Point2D(Point2D original)
    {
        this.X = original.X;
        this.Y = original.Y;
    }

    /// <summary>
    /// Both sides must return the same type here to be equal, and this type is also the first input
    /// to the hash.
    /// </summary>
    protected Type EqualityContract
    {
        get
        {
            return typeof(Point2D);
        }
    }

    public decimal X { get; set; }

    public decimal Y { get; set; }

    public override string ToString()
    {
        StringBuilder stringBuilder = new StringBuilder("Rect X: ");
        stringBuilder.Append("X = ");
        // PrintMembers always returns true, so a space is always added before the closing brace: X
        // = 1 and Y = 2 give "Rect X: X = X Value= 1, Y Value= 2 }".
        if (PrintMembers(stringBuilder))
        {
            stringBuilder.Append(' ');
        }
        stringBuilder.Append('}');
        return stringBuilder.ToString();
    }

    protected bool PrintMembers(StringBuilder builder)
    {
        RuntimeHelpers.EnsureSufficientExecutionStack();
        builder.Append("X Value= ");
        builder.Append(X.ToString());
        builder.Append(", Y Value= ");
        builder.Append(Y.ToString());
        return true;
    }

    public static bool operator !=(Point2D r1, Point2D r2)
    {
        return !(r1 == r2);
    }

    public static bool operator ==(Point2D r1, Point2D r2)
    {
        // The same reference, including both null, counts as equal, and a null left side against a
        // non-null right is unequal; otherwise Equals decides, and it also rejects a null right
        // side.
        if ((object)r1 == r2)
        {
            return true;
        }
        if ((object)r1 == null)
        {
            return false;
        }
        return r1.Equals(r2);
    }

    public override int GetHashCode()
    {
        return (((EqualityComparer<Type>.Default.GetHashCode(EqualityContract) * -1521134295) + EqualityComparer<decimal>.Default.GetHashCode(X)) * -1521134295) + EqualityComparer<decimal>.Default.GetHashCode(Y);
    }

    public override bool Equals(object obj)
    {
        return Equals(obj as Point2D);
    }

    public bool Equals(Point2D other)
    {
        if ((object)this == other)
        {
            return true;
        }
        // Decimals compare by value, so 1.0m and 1.00m count as equal.
        if ((object)other != null && EqualityContract == other.EqualityContract && EqualityComparer<decimal>.Default.Equals(X, other.X))
        {
            return EqualityComparer<decimal>.Default.Equals(Y, other.Y);
        }
        return false;
    }

    public Point2D CopyRecord()
    {
        return new Point2D(this);
    }
}
