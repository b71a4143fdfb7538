/*
 * Holds one four-bit value as an immutable byte, with value equality and formatting. SplitNibbles
 * turns a byte into two of these using the bit helpers.
 */
using System;
internal sealed class PackedNibble
{
    private readonly byte nibble;
    public PackedNibble(byte value)
    {
        nibble = value;
    }

    /// <summary>
    /// Element 0 comes from the four bits that start at position 4 of the array returned by
    /// BitHelpers.ToBits, and element 1 from the four that start at position 0.
    /// </summary>
    public static PackedNibble[] SplitNibbles(byte value)
    {
        const int bitsPerNibble = 4;
        byte[] bits = BitHelpers.ToBits(value);
        PackedNibble[] nibbles = new PackedNibble[2];
        nibbles[0] = new PackedNibble(BitHelpers.FromBits(bits, bitsPerNibble, bitsPerNibble));
        nibbles[1] = new PackedNibble(BitHelpers.FromBits(bits, 0, bitsPerNibble));
        PackedNibble[] result = nibbles;
        return result;
    }

    public static bool operator ==(PackedNibble left, PackedNibble right)
    {
        PackedNibble first = left;
        // Casting to object avoids calling this operator again. Two nulls are equal, and null is
        // never equal to a non-null value.
        if ((object)first == null)
        {
            PackedNibble second = right;
            bool bothNull = (object)second == null;
            return bothNull;
        }
        bool equal = left.Equals(right);
        return equal;
    }

    public static bool operator !=(PackedNibble left, PackedNibble right)
    {
        bool notEqual = !(left == right);
        return notEqual;
    }

    public override bool Equals(object obj)
    {
        PackedNibble other;
        // If obj is null or not a PackedNibble, as gives null and the comparison returns false
        // before any field is read.
        if ((other = (obj as PackedNibble)) == (PackedNibble)null)
        {
            return false;
        }
        bool equal = nibble == other.nibble;
        return equal;
    }

    public override int GetHashCode()
    {
        const int seed = 391;
        // Adds the byte's hash to a fixed seed, so equal nibbles always give equal hashes.
        int hash = seed + nibble.GetHashCode();
        return hash;
    }

    public override string ToString()
    {
        string text = string.Format(StringResolver.Decode(-75589052), nibble);
        return text;
    }
}
