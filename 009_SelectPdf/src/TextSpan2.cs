/*
 * Holds three integers (start offset, end offset and count) with value semantics. Two instances
 * are equal only when their equality contract and all three fields match, and the hash code
 * combines the same four inputs in a fixed order. Clone makes a field-by-field copy through the
 * protected copy constructor.
 */
using System.Text;

internal sealed class TextSpan2 : System.IEquatable<TextSpan2>
{
    int startOffset; int endOffset; int count;

    protected TextSpan2(TextSpan2 original)
    {
        startOffset = original.startOffset;
        endOffset = original.endOffset;
        count = original.count;
    }

    /// <summary>
    /// Equality and hashing both include this value, so the type is part of every comparison; here
    /// it is always typeof(TextSpan2).
    /// </summary>
    protected System.Type EqualityContract => typeof(TextSpan2);

    public int StartOffset
    {
        get => this.startOffset;
        set => this.startOffset = value;
    }

    public int EndOffset
    {
        get => this.endOffset;
        set => this.endOffset = value;
    }

    public int Count
    {
        get => this.count;
        set => this.count = value;
    }

    public override string ToString()
    {
        var builder = new StringBuilder(StringResolver.Decode(-75635011));
        builder.Append(StringResolver.Decode(-75670723));
        // PrintMembers always returns true, so a space always comes before the closing brace: the
        // decoded prefixes, then the three labelled numbers, then " }".
        if (this.PrintMembers(builder))
        {
            builder.Append(' ');
        }

        builder.Append('}');
        return builder.ToString();
    }

    protected bool PrintMembers(StringBuilder builder)
    {
        // Throws InsufficientExecutionStackException instead of overflowing the stack when member
        // text is built during deep recursion.
        System.Runtime.CompilerServices.RuntimeHelpers.EnsureSufficientExecutionStack();
        builder.Append(StringResolver.Decode(-75635135));
        builder.Append(this.StartOffset.ToString());
        builder.Append(StringResolver.Decode(-75635094));
        builder.Append(this.EndOffset.ToString());
        builder.Append(StringResolver.Decode(-75635073));
        builder.Append(this.Count.ToString());
        return true;
    }

    public static bool operator !=(TextSpan2 left, TextSpan2 right) => !(left == right);

    public static bool operator ==(TextSpan2 left, TextSpan2 right)
    {
        // Reference-equal operands, including two nulls, are equal. A null left operand against a
        // non-null right one is unequal, and every other case defers to Equals.
        if ((object)left == right)
        {
            return true;
        }

        if ((object)left == null)
        {
            return false;
        }

        return left.Equals(right);
    }

    /// <summary>
    /// Each step multiplies the running hash by -1521134295 and adds the next hash, in the order
    /// contract, start, end, count; int arithmetic wraps on overflow in the default unchecked
    /// context.
    /// </summary>
    public override int GetHashCode()
        => (((System.Collections.Generic.EqualityComparer<System.Type>.Default.GetHashCode(EqualityContract) * -1521134295) + System.Collections.Generic.EqualityComparer<int>.Default.GetHashCode(startOffset)) * -1521134295 + System.Collections.Generic.EqualityComparer<int>.Default.GetHashCode(endOffset)) * -1521134295 + System.Collections.Generic.EqualityComparer<int>.Default.GetHashCode(count);

    /// <summary>
    /// Any object that is not a TextSpan2 becomes null through the as cast and so compares unequal.
    /// </summary>
    public override bool Equals(object obj) => this.Equals(obj as TextSpan2);

    public bool Equals(TextSpan2 other)
    {
        if ((object)this == other)
        {
            return true;
        }

        if ((object)other == null)
        {
            return false;
        }

        return (EqualityContract == other.EqualityContract) && System.Collections.Generic.EqualityComparer<int>.Default.Equals(startOffset, other.startOffset) && System.Collections.Generic.EqualityComparer<int>.Default.Equals(endOffset, other.endOffset) && System.Collections.Generic.EqualityComparer<int>.Default.Equals(count, other.count);
    }

    public TextSpan2 Clone() => new TextSpan2(this);
}
