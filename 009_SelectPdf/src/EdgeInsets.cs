/*
 * Holds four untyped edge values, each serialized through ValueJsonConverter, and gives them value
 * semantics in the shape of a C# record. Equality, hashing and ToString all walk the fields in the
 * order top, left, bottom, right. EqualityContract makes two instances equal only when their
 * runtime types match. Clone uses the protected copy constructor, which copies the references but
 * not the objects they point to.
 */
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Text;
using System.Text.Json.Serialization;

internal sealed class EdgeInsets : IEquatable<EdgeInsets>
{
    private object top;

    private object left;

    private object bottom;

    private object right;

    /// <summary>
    /// This is always EdgeInsets because the class is sealed, yet Equals and GetHashCode still
    /// include it.
    /// </summary>
    protected Type EqualityContract => typeof(EdgeInsets);

    [JsonConverter(typeof(ValueJsonConverter))]
    public object Top
    {
        get
        {
            return top;
        }
        set
        {
            top = value;
        }
    }

    [JsonConverter(typeof(ValueJsonConverter))]
    public object Left
    {
        get
        {
            return left;
        }
        set
        {
            left = value;
        }
    }

    [JsonConverter(typeof(ValueJsonConverter))]
    public object Bottom
    {
        get
        {
            return bottom;
        }
        set
        {
            bottom = value;
        }
    }

    [JsonConverter(typeof(ValueJsonConverter))]
    public object Right
    {
        get
        {
            return right;
        }
        set
        {
            right = value;
        }
    }

    public EdgeInsets()
    {
    }

    /// <summary>
    /// Copies the four references as they are, so a mutable object held in a side is shared with
    /// the clone.
    /// </summary>
    protected EdgeInsets(EdgeInsets original)
    {
        top = original.top;
        left = original.left;
        bottom = original.bottom;
        right = original.right;
    }

    public override string ToString()
    {
        StringBuilder stringBuilder = new StringBuilder(StringResolver.Decode(-75641233));
        stringBuilder.Append(StringResolver.Decode(-75670723));
        // PrintMembers always returns true, so a space is always added before the closing brace.
        if (PrintMembers(stringBuilder))
        {
            stringBuilder.Append(' ');
        }
        stringBuilder.Append('}');
        return stringBuilder.ToString();
    }

    protected bool PrintMembers(StringBuilder builder)
    {
        // Throws InsufficientExecutionStackException instead of overflowing the stack if printing
        // nested values recurses too deeply.
        RuntimeHelpers.EnsureSufficientExecutionStack();
        builder.Append(StringResolver.Decode(-75641229));
        // StringBuilder.Append(object) writes nothing for null, so a null side shows only its
        // label.
        builder.Append(Top);
        builder.Append(StringResolver.Decode(-75641332));
        builder.Append(Left);
        builder.Append(StringResolver.Decode(-75641316));
        builder.Append(Bottom);
        builder.Append(StringResolver.Decode(-75641310));
        builder.Append(Right);
        return true;
    }

    public static bool operator !=(EdgeInsets left, EdgeInsets right)
    {
        return !(left == right);
    }

    /// <summary>
    /// The reference check covers the case where both are null. A null left with a non-null right
    /// gives false; otherwise Equals decides.
    /// </summary>
    public static bool operator ==(EdgeInsets left, EdgeInsets right)
    {
        if ((object)left == right)
        {
            return true;
        }
        if ((object)left != null)
        {
            return left.Equals(right);
        }
        return false;
    }

    public override int GetHashCode()
    {
        // Folds the type hash and each field hash with the multiplier -1521134295. Null sides hash
        // as 0, and int overflow wraps unless checked arithmetic is on.
        return (((((EqualityComparer<Type>.Default.GetHashCode(EqualityContract) * -1521134295 + EqualityComparer<object>.Default.GetHashCode(top)) * -1521134295 + EqualityComparer<object>.Default.GetHashCode(left)) * -1521134295 + EqualityComparer<object>.Default.GetHashCode(bottom)) * -1521134295 + EqualityComparer<object>.Default.GetHashCode(right)));
    }

    public override bool Equals(object obj)
    {
        return Equals(obj as EdgeInsets);
    }

    public bool Equals(EdgeInsets other)
    {
        if ((object)this == other)
        {
            return true;
        }
        if ((object)other != null)
        {
            // Sides compare with their own Equals, so a boxed 1 and a boxed 1.0 are unequal,
            // because an int never equals a double.
            if (EqualityContract == other.EqualityContract && EqualityComparer<object>.Default.Equals(top, other.top) && EqualityComparer<object>.Default.Equals(left, other.left) && EqualityComparer<object>.Default.Equals(bottom, other.bottom))
            {
                return EqualityComparer<object>.Default.Equals(right, other.right);
            }
            return false;
        }
        return false;
    }

    public EdgeInsets Clone()
    {
        return new EdgeInsets(this);
    }
}
