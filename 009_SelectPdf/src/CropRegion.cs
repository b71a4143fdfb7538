/*
 * Describes a rectangle by decimal position and size, with value equality over all four fields.
 * ToMutable copies the fields into a ScaleSettings.
 */
using System;

internal class CropRegion : IEquatable<CropRegion>
{
    private decimal x = 0;
    private decimal y = 0;
    private decimal width = 0;
    private decimal height = 0;

    public CropRegion(decimal x, decimal y, decimal width, decimal height)
    {
        X = x;
        Y = y;
        Width = width;
        Height = height;
    }

    public decimal X
    {
        get
        {
            return x;
        }
        set
        {
            x = value;
        }
    }
    public decimal Y
    {
        get
        {
            return y;
        }
        set
        {
            y = value;
        }
    }
    public decimal Width
    {
        get
        {
            return width;
        }
        set
        {
            width = value;
        }
    }
    public decimal Height
    {
        get
        {
            return height;
        }
        set
        {
            height = value;
        }
    }
    /// <summary>
    /// Requires the exact same runtime type, so a subclass instance never equals a plain CropRegion
    /// even when the four values match.
    /// </summary>
    public override bool Equals(object obj)
    {
        if (obj == null || GetType() != obj.GetType())
        {
            return false;
        }
        return Equals((CropRegion)obj);
    }
    public bool Equals(CropRegion other)
    {
        if (other == null)
        {
            return false;
        }
        // Decimal == compares numeric value, so 1.0m and 1.00m count as equal here.
        return other.X == X && other.Y == Y && other.Height == Height && other.Width == Width;
    }

    public override int GetHashCode()
    {
        unchecked
        {
            // Each field's hash is multiplied by 397 and XORed into the result. The unchecked
            // block lets the multiplication wrap instead of throwing on overflow.
            int hash = X.GetHashCode() * 397;
            hash = hash ^ Y.GetHashCode() * 397;
            hash = hash ^ Width.GetHashCode() * 397;
            hash = hash ^ Height.GetHashCode() * 397;
            return hash;
        }
    }

    /// <summary>
    /// Returns a new object each call, so later changes to the copy leave this region untouched.
    /// </summary>
    internal ScaleSettings ToMutable()
    {
        ScaleSettings kmm = new ScaleSettings();
        kmm.X = X;
        kmm.Y = Y;
        kmm.Width = Width;
        kmm.Height = Height;
        return kmm;
    }
}
