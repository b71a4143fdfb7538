/*
 * An EncodedValue holding raw bytes, built from an int through BigInteger.aqsn(...).aqsz() or
 * taken as given. It is written with tag 10 through TlvWriter and is compared and hashed by
 * content.
 */
using System;

internal class ByteArrayValue : EncodedValue
{
    private readonly byte[] bytes;
    internal ByteArrayValue(int value)
    {
        this.bytes = BigInteger.aqsn((long)value).aqsz();
    }

    internal ByteArrayValue(byte[] value)
    {
        // The array is kept without copying, so later changes by the caller show up here.
        this.bytes = value;
    }

    /// <summary>
    /// Null passes through as null; any other type throws ArgumentException with the type's name
    /// appended.
    /// </summary>
    internal ByteArrayValue Coerce(object value)
    {
        if (value == null || value is ByteArrayValue)
        {
            return (ByteArrayValue)value;
        }
        throw new ArgumentException(StringResolver.Decode(-75586439) + value.GetType().Name);
    }

    internal BigInteger ToBigInteger()
    {
        return new BigInteger(this.bytes);
    }

    internal override void WriteTo(TlvWriter writer)
    {
        writer.WriteBytes(10, this.bytes);
    }
    
    protected override bool IsEqualTo(EncodedValue other)
    {
        ByteArrayValue value = other as ByteArrayValue;
        if (value == null)
        {
            return false;
        }
        return ByteUtilities.ArraysEqual(this.bytes, value.bytes);
    }
    public override int ContentLength()
    {
        return ByteUtilities.ComputeHash(this.bytes);
    }
}
