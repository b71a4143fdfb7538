/*
 * Holds an ordered list of encodable items and gives it value semantics. Items can be built from
 * arrays, lists or another element list, then read back by index or enumeration. The sequence
 * compares element by element, hashes, prints as a bracketed list, and serialises by concatenating
 * each item's own encoding before the base class wraps it. ParseObject and ParseEncodable turn
 * loosely typed inputs (raw bytes, providers, tagged keys) into a sequence, or reject them with
 * ArgumentException. SequenceSnapshot records the sequence and its count at creation for the view
 * that CreateView returns.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Text;

internal class EncodableSequence
  : EncodedValue,
    IEnumerable
{
  [DebuggerBrowsable (DebuggerBrowsableState.Never)]
  private IList items;

  public EncodableSequence ()
    : this (0)
  {
    this.items = new ArrayList();
  }

  /// <summary>
  /// Items are appended in array order; a null array throws at a.Length before any item is added.
  /// </summary>
  public EncodableSequence (params DerEncodableBase[] a)
    : this (a.Length)
  {
    foreach (DerEncodableBase a1 in a)
      this.AddItem (a1);
  }

  /// <summary>
  /// Unlike the other constructors, this one stores into a List&lt;object&gt; directly rather than
  /// through AddItem, so it takes items typed only as EncodedValue.
  /// </summary>
  public EncodableSequence(List<EncodedValue> a)
    : base(DataKind.Sequence)
  {
    EncodedValue value = null;
    this.items = new List<object>();
    foreach (EncodedValue value1 in a)
    {
      value = value1;
      this.items.Add((object) value);
    }
  }

  internal EncodableSequence (ElementList4 a)
    : this (a.GetCount())
  {
    foreach (EncodedValue a1 in a)
      this.AddItem ((DerEncodableBase) a1);
  }

  internal EncodableSequence (int a)
    : base (DataKind.Sequence)
  {
    this.items = new ArrayList();
  }

  internal IList GetItemList() => this.items;

  [DebuggerBrowsable (DebuggerBrowsableState.Never)]
  internal virtual DerEncodableBase this[int a] => (DerEncodableBase) this.items[a];

  internal virtual IUpstreamProvider CreateView() => new EncodableSequence.SequenceSnapshot(this);

  internal virtual int GetCount() => this.items.Count;

  /// <summary>
  /// Resolves in this order. Null or an existing sequence is returned as is, so null stays null. A
  /// provider is unwrapped through its metadata and resolved again. Bytes are decoded with
  /// EncodedValue.FromBytes and resolved again, with IOException rethrown as ArgumentException
  /// carrying the same message. A DerEncodableBase whose metadata is a sequence yields that
  /// metadata. Anything else throws ArgumentException naming the input's type.
  /// </summary>
  internal static EncodableSequence ParseObject(object a)
  {
    if (a == null || a is EncodableSequence)
      return (EncodableSequence) a;
    if (a is IUpstreamProvider)
      return EncodableSequence.ParseObject((object) ((IUpstreamProvider) a).GetMetadata());
    if (a is byte[])
    {
      try
      {
        return EncodableSequence.ParseObject((object) EncodedValue.FromBytes((byte[]) a));
      }
      catch (IOException ex)
      {
        throw new ArgumentException(ex.Message);
      }
    }
    else
    {
      if (a is DerEncodableBase && ((DerEncodableBase) a).GetMetadata() is EncodableSequence)
        return (EncodableSequence) ((DerEncodableBase) a).GetMetadata();
      throw new ArgumentException(StringResolver.Decode(-75586860) + a.GetType().FullName, StringResolver.Decode(-75586827));
    }
  }

  /// <summary>
  /// When c is true, the key must report GetShared() and its source key is cast directly. When c is
  /// false, a shared key is wrapped in EmptySequence2 for an AnnotationWriter and in
  /// ElementCollection2 otherwise, and an unshared key must already hold a sequence.
  /// </summary>
  internal static EncodableSequence ParseEncodable(ResourceKey a, bool c)
  {
    EncodedValue value = a.GetSourceKey();
    if (c)
    {
      if (!a.GetShared())
        throw new ArgumentException(StringResolver.Decode(-75586074));
      return (EncodableSequence) value;
    }
    if (a.GetShared())
    {
      return a is AnnotationWriter ? (EncodableSequence) new EmptySequence2((DerEncodableBase) value) : new ElementCollection2((DerEncodableBase) value);
    }
    if (value is EncodableSequence)
      return (EncodableSequence) value;
    throw new ArgumentException(StringResolver.Decode(-75586860) + a.GetType().FullName, StringResolver.Decode(-75586944));
  }

  public virtual IEnumerator GetEnumerator() => this.items.GetEnumerator();

  /// <summary>
  /// Combines the item count with each item's hash. It starts from the count, then for each item
  /// multiplies by 17 and XORs in the item's GetHashCode, or BinaryChunk.reg.EncodedLength() for a
  /// null item. Example with two items hashing to 3 and 5: 2*17=34, 34^3=33, 33*17=561, 561^5=564.
  /// </summary>
  public override int ContentLength()
  {
    int hashCode1 = this.GetCount();
    object obj1;
    foreach (object obj2 in this)
    {
      obj1 = obj2;
      hashCode1 *= 17;
      if (obj1 == null)
      {
        hashCode1 ^= BinaryChunk.reg.EncodedLength();
      }
      else
      {
        int hashCode2 = obj1.GetHashCode();
        hashCode1 ^= hashCode2;
      }
    }
    return hashCode1;
  }

  /// <summary>
  /// Two sequences are equal when their counts match and each pair of items, taken in order, has
  /// equal metadata; a null item is compared as BinaryChunk.reg. Any argument that is not a
  /// sequence is unequal.
  /// </summary>
  protected override bool IsEqualTo(EncodedValue a)
  {
    EncodableSequence sequence1 = a as EncodableSequence;
    if (sequence1 == null)
      return false;
    if (this.GetCount() != sequence1.GetCount())
      return false;
    IEnumerator enumerator1 = this.GetEnumerator();
    IEnumerator enumerator2 = sequence1.GetEnumerator();
    // The counts were checked above, so both enumerators run out together.
    while (enumerator1.MoveNext() && enumerator2.MoveNext())
    {
      EncodedValue value1 = this.CurrentOrNull(enumerator1).GetMetadata();
      EncodedValue value2 = this.CurrentOrNull(enumerator2).GetMetadata();
      if (!value1.Equals(value2))
        return false;
    }
    return true;
  }

  private DerEncodableBase CurrentOrNull(IEnumerator a) => (DerEncodableBase) a.Current ?? BinaryChunk.reg;

  protected internal void AddItem(DerEncodableBase a) => this.items.Add((object) a);

  public override string ToString() => this.JoinItems(this.items);

  /// <summary>
  /// Output is a resolved opening string, then the items' ToString values separated by a resolved
  /// separator string, then ']'. An empty input gives just the opening string and ']'.
  /// </summary>
  internal string JoinItems(IEnumerable a)
  {
    StringBuilder stringBuilder = new StringBuilder(StringResolver.Decode(-75684667));
    IEnumerator enumerator = a.GetEnumerator();
    if (enumerator.MoveNext())
    {
      stringBuilder.Append(enumerator.Current.ToString());
      while (enumerator.MoveNext())
      {
        stringBuilder.Append(StringResolver.Decode(-75683172));
        stringBuilder.Append(enumerator.Current.ToString());
      }
    }
    stringBuilder.Append(']');
    return stringBuilder.ToString();
  }

  /// <summary>
  /// Each item contributes the bytes from the method its concrete type provides, written in list
  /// order. The result is a plain concatenation with no separators, so item order fixes the encoded
  /// bytes. Nested sequences are encoded recursively through GetEncoded3.
  /// </summary>
  private byte[] ConcatItemEncodings()
  {
    DerEncodableBase item = null;
    MemoryStream memoryStream = new MemoryStream();
    foreach (DerEncodableBase current in this.items)
    {
      item = current;
      byte[] buffer = null;
      if (item is IntegerValue)
        buffer = (item as IntegerValue).Encode();
      else if (item is BooleanValue)
        buffer = (item as BooleanValue).Serialize();
      else if (item is BinaryPayload)
        buffer = (item as BinaryPayload).GetBytes();
      else if (item is ObjectIdentifierValue)
        buffer = (item as ObjectIdentifierValue).GetEncodedBytes();
      else if (item is OctetStringValue)
        buffer = (item as OctetStringValue).GetOctetsCopy();
      else if (item is EncodableSequence)
        buffer = (item as EncodableSequence).GetEncoded3();
      else if (item is ValueNode)
        buffer = (item as ValueNode).GetBytes();
      memoryStream.Write(buffer, 0, buffer.Length);
    }
    return memoryStream.ToArray();
  }

  /// <summary>
  /// The concatenated item bytes become the content passed to the inherited Encode, which produces
  /// the encoding of the whole sequence.
  /// </summary>
  internal byte[] GetEncoded3()
  {
    byte[] content = this.ConcatItemEncodings();
    return Encode(content);
  }

  /// <summary>
  /// Captures the sequence and its count at construction, so the count reflects the items present
  /// when CreateView was called.
  /// </summary>
  private sealed class SequenceSnapshot : IUpstreamProvider, IMetadataProvider
  {
    private readonly EncodableSequence sequence;
    private readonly int count;
    private int position;

    internal SequenceSnapshot(EncodableSequence a)
    {
      this.sequence = a;
      this.count = a.GetCount();
    }
  }
}
