/*
 * Holds an identifier node and a bit string that wraps an encoded value, and reads or writes the
 * two as a two-element sequence. GetInstance accepts an existing pair or anything
 * EncodableSequence.ParseObject can read. DecodeDictionary turns the bit string's bytes back into
 * a value, and GetMetadata rebuilds the sequence in the same order, identifier first and bits
 * second.
 */
using System;

/// <summary>
///pair of an identifier and a bit string
/// </summary>
internal sealed class ObjectPair:DerEncodableBase
{
    #region consts
    #endregion

    #region members
    private ValueNode typemap = null;
    private BitString dictionary = null;
    #endregion

    #region events
    #endregion

    #region constructors
    /// <summary>
    ///fill members
    /// </summary>
    internal ObjectPair(ValueNode typemap,DerEncodableBase dictionary)
    {
        // The given value is wrapped in a new BitString here, so GetDictionary returns that
        // wrapper, never the object passed in.
        this.dictionary = new BitString(dictionary);
        this.typemap = typemap;
    }

    private ObjectPair(EncodableSequence obj)
    {
        // Exactly two elements are required, the identifier first and the bit string second; any
        // other count throws.
        if (obj.GetCount() != 2)
            throw new ArgumentException("Bad - entry.length");
        typemap    = ValueNode.Wrap(obj[0]);
        dictionary = BitString.syp(obj[1]);
    }
    #endregion

    #region properties
    internal ValueNode GetTypeMap() { return typemap; }
    internal BitString GetDictionary() { return dictionary; }
    #endregion

    #region methods
    /// <summary>
    ///cast to pair
    /// </summary>
    internal static ObjectPair GetInstance(object obj)
    {
        if(obj is ObjectPair)
            return (ObjectPair)obj;
        if(obj != null)
            return new ObjectPair(EncodableSequence.ParseObject(obj));
        // Null input yields null rather than an exception.
        return null;
    }
    /// <summary>
    ///decode the bit string contents
    /// </summary>
    internal EncodedValue DecodeDictionary()
    { return EncodedValue.FromBytes(dictionary.syq()); }

    public override EncodedValue GetMetadata()
    {
        DerEncodableBase[] v = new DerEncodableBase[2];
        v[0] = typemap;
        v[1] = dictionary;
        return new ElementCollection2(v);
    }
    #endregion
}
