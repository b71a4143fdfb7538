/*
 * Wraps a ByteSupplier and returns that same object as its encoded form, so the wrapper adds
 * nothing of its own.
 */
using System;

internal sealed class ValueWrapper : Asn1Object
{
  private ByteSupplier payload;

  public ValueWrapper(ByteSupplier payload)
  {
    this.payload = payload;
  }

  public static ValueWrapper FromObject(object obj)
  {
    // Null and existing wrappers pass through, a bare ByteSupplier is wrapped, and any other type
    // throws.
    if (obj == null || obj is ValueWrapper)
    {
      return (ValueWrapper)obj;
    }
    if (obj is ByteSupplier)
    {
      return new ValueWrapper((ByteSupplier)obj);
    }
    throw new ArgumentException(StringTable.Get(-1703272616) + ListFactory.GetTypeName(obj) + StringTable.Get(-1703252805));
  }

  public ByteSupplier GetPayload()
  {
    return this.payload;
  }

  public override Asn1Object2 ToEnvelope()
  {
    return this.payload;
  }
}
