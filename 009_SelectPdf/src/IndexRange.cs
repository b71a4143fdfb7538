/*
 * Pairs a GlyphRunList with a stored count. Instances compare by the owner's span, which is its
 * length minus its offset, and by the owner itself.
 */
using System;

internal sealed class IndexRange
{
    private GlyphRunList span;

    private int start;

    internal IndexRange(GlyphRunList span, int start)
    {
        this.SetOwner(span);
        this.SetCount(start);
    }

    internal GlyphRunList GetOwner()
    {
        return this.span;
    }

    internal void SetOwner(GlyphRunList value)
    {
        this.span = value;
    }

    internal int GetCount()
    {
        return this.start;
    }

    internal void SetCount(int value)
    {
        this.start = value;
    }

    internal int ComputeSpan()
    {
        return this.GetOwner().GetLength() - this.GetOwner().GetOffset();
    }

    public override bool Equals(object obj)
    {
        if (ReferenceEquals(this, obj))
        {
            return true;
        }

        if (obj == null || this.GetType() != obj.GetType())
        {
            return false;
        }

        IndexRange other = (IndexRange)obj;
        // The stored count takes no part in equality, and the owner must not be null, because both
        // spans are computed before the owners are compared.
        return this.ComputeSpan() == other.ComputeSpan() && this.GetOwner().Equals(other.GetOwner());
    }
}
