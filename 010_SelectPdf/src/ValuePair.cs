/*
 * Holds a required Container2 and an optional OptionSet. It can be built directly or read from a
 * one- or two-element ItemCollection, and it writes itself back as a DER sequence in which the
 * options follow the store under tag 0.
 */
using System;

internal sealed class ValuePair : Asn1Object
{
  private readonly Container2 store;

  private readonly OptionSet options;

  public ValuePair(Container2 store, OptionSet options)
  {
    if (store == null)
    {
      // A null store is rejected here, but options may be null.
      throw new ArgumentNullException(StringTable.Get(-1703277486));
    }
    this.store = store;
    this.options = options;
  }

  private ValuePair(ItemCollection seq)
  {
    this.store = Container2.GetInstance(seq[0]);
    // The second element is read only when the sequence has exactly two items. Otherwise options
    // stays null.
    if (seq.GetCount() == 2)
    {
      // The second element is read as a tagged object with the explicit flag set to true.
      this.options = OptionSet.GetInstance((Asn1Helper)(object)seq[1], true);
    }
  }

  public static ValuePair FromStreamSource(Asn1Helper obj, bool explicitly)
  {
    return FromObject(ItemCollection.GetInstance(obj, explicitly));
  }

  public static ValuePair FromObject(object obj)
  {
    if (obj == null || obj is ValuePair)
    {
      // Null and existing instances are returned as they are, so repeated calls do not re-wrap.
      return (ValuePair)obj;
    }
    if (obj is ItemCollection)
    {
      return new ValuePair((ItemCollection)obj);
    }
    throw new ArgumentException(StringTable.Get(-1703263170) + ListFactory.GetTypeName(obj), StringTable.Get(-1703277457));
  }

  public Container2 GetStore()
  {
    return this.store;
  }

  public OptionSet GetOptions()
  {
    return this.options;
  }

  public override Asn1Object2 ToEnvelope()
  {
    ItemList3 items = new ItemList3(new Asn1Object[] { this.store });
    // The options are added under tag number 0 with the explicit flag set.
    items.AddOptionalTagged(true, 0, this.options);
    return new DerSequence(items);
  }
}
