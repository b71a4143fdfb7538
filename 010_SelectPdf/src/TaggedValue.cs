/*
 * Pairs a one-byte tag with its value and reads or writes the pair on a stream, tag byte first.
 * Only tag 1 with a dkz value is accepted anywhere. The constructor rejects any other pair, and
 * Read and WriteTo raise AlertException on any other tag.
 */
using System;
using System.IO;

sealed class TaggedValue
{
    protected readonly byte tag;
    protected readonly object value;
    public TaggedValue(byte tag, object value)
    {
        if (!IsValidPair(tag, value))
        {
            throw new global::System.ArgumentException(StringTable.qdu(-1703179987), StringTable.qdu(-1703180069));
        }

        this.tag = tag;
        this.value = value;
    }

    public byte GetTag()
    {
        return tag;
    }

    public object GetValue()
    {
        return value;
    }

    public dkz GetDictionary()
    {
        if (!IsValidPair((byte)1, value))
        {
            throw new global::System.InvalidOperationException(StringTable.qdu(-1703180080));
        }

        return (dkz)value;
    }

    public void WriteTo(global::System.IO.Stream output)
    {
        BinaryIO.ysh(tag, output);
        if (tag == 1)
        {
            BinaryIO.ysj(((dkz)value).ouh(StringTable.qdu(-1703257625)), output);
            return;
        }

        throw new AlertException((byte)80);
    }

    public static TaggedValue Read(global::System.IO.Stream input)
    {
        object value;
        // The result is built through the constructor, so the decoded value is validated again.
        byte tag = BinaryIO.ysh(input);
        if (tag == 1)
        {
            value = dkz.abpv(BinaryIO.ysm(BinaryIO.ysp(input)));
        }
        else
        {
            throw new AlertException((byte)50);
        }

        return new TaggedValue(tag, value);
    }

    /// <summary>
    /// Any tag other than 1 throws ArgumentException here instead of returning false. False is
    /// returned only when tag 1 carries a value that is not a dkz.
    /// </summary>
    protected static bool IsValidPair(byte tag, object value)
    {
        if (tag != 1)
        {
            throw new global::System.ArgumentException(StringTable.qdu(-1703180152), StringTable.qdu(-1703180128));
        }

        return value is dkz;
    }
}
