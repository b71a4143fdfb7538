/*
 * Stores an encoded integer as raw bytes, built from an int, a BigInteger or a byte array. It
 * turns the bytes back into a BigInteger, a string or tagged output. Equality is byte-by-byte, and
 * FromEncoded unwraps a keyed value either directly or from the octets of an octet string.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Drawing.Text;
using System.IO.Compression;
using System.Security;
using System.Security.Cryptography;
using System.Security.Policy;
using System.Web;
using Microsoft.Extensions.Logging;
using Microsoft.Win32;
using Newtonsoft.Json;
using Newtonsoft.Json.Converters;
using Newtonsoft.Json.Linq;

internal sealed class BinaryValue : EncodedValue
{
  internal byte[] data;

  internal BinaryValue(int value)
  {
    data = BigInteger.aqsn((long) value).aqsz();
  }

  /// <exception cref="T:System.ArgumentNullException">The value is null.</exception>
  internal BinaryValue(BigInteger value)
  {
    if (value == null)
      throw new ArgumentNullException((string) null);
    data = value.aqsz();
  }

  /// <summary>
  /// The array is kept as given, so later changes by the caller show through.
  /// </summary>
  internal BinaryValue(byte[] bytes)
  {
    data = bytes;
  }

  internal BigInteger ToBuffer()
  {
    return new BigInteger(this.data);
  }

  internal BigInteger ToSizedBuffer()
  {
    // Unlike ToBuffer, passes 1 together with the bytes to the BigInteger constructor.
    return new BigInteger(1, this.data);
  }

  internal override void WriteTo(TlvWriter writer)
  {
    writer.WriteBytes(2, this.data);
  }

  /// <summary>
  /// Returns a hash of the byte contents, so equal byte arrays give equal results, consistent with
  /// IsEqualTo.
  /// </summary>
  public override int ContentLength()
  {
    return ByteUtilities.ComputeHash(this.data);
  }

  protected override bool IsEqualTo(EncodedValue other)
  {
    BinaryValue otherValue = other as BinaryValue;
    if (otherValue == null)
      return false;
    return ByteUtilities.ArraysEqual(this.data, otherValue.data);
  }

  public override string ToString()
  {
    return this.ToBuffer().ToString();
  }

  internal static BinaryValue FromObject(object obj)
  {
    // Null passes through as null, and any type other than BinaryValue throws.
    if (obj == null || obj is BinaryValue)
      return (BinaryValue) obj;
    throw new ArgumentException((string) null);
  }

  internal static BinaryValue FromEncoded(ResourceKey key, bool isExplicit)
  {
    if (key == null)
      throw new ArgumentNullException((string) null);
    EncodedValue source = key.GetSourceKey();
    // When explicit, the source must already be a BinaryValue or FromObject throws. Otherwise a
    // source that is not a BinaryValue is read as an octet string and its bytes are wrapped.
    if (isExplicit || source is BinaryValue)
      return BinaryValue.FromObject((object) source);
    return new BinaryValue(OctetStringValue.GetInstance((object) source).GetOctets());
  }
}
