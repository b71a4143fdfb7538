/*
 * Holds two required object identifiers and an optional third, built from arguments or read from a
 * sequence, and writes them back as a DER sequence. FromObject and FromTagged accept null, an
 * existing instance, or anything ItemCollection.GetInstance can turn into a sequence.
 */
using System;
using System.Configuration.Provider;
using System.Linq;
using System.Text;

/// <summary>
/// A sequence of two object identifiers followed by an optional third one.
/// </summary>
internal sealed class TripleOid
    : Asn1Object
{
    private ObjectIdentifier2 first;
    private ObjectIdentifier2 second;
    private ObjectIdentifier2 third;

    public TripleOid(ObjectIdentifier2 salt, ObjectIdentifier2 iterationCount, ObjectIdentifier2 keyLength)
    {
        // Only the first two arguments are required; keyLength may be null, and the third
        // identifier then stays unset.
        if (salt == null)
            throw new ArgumentNullException(StringTable.GetString(-1703253218));
        if (iterationCount == null)
            throw new ArgumentNullException(StringTable.GetString(-1703253205));
        
        first = salt;
        second = iterationCount;
        third = keyLength;
    }

    [Obsolete("Use 'GetInstance' instead")]
    public TripleOid(ItemCollection seq)
    {
        first = (ObjectIdentifier2)seq[0];
        second = (ObjectIdentifier2)seq[1];

        // A third item is read only when the sequence has more than two items; items after the
        // third are ignored.
        if (seq.Count() > 2)
        {
            third = (ObjectIdentifier2)seq[2];
        }
    }

    public static TripleOid FromTagged(
        Asn1Helper obj,
        bool explicitly)
    {
        return FromObject(ItemCollection.GetInstance(obj, explicitly));
    }

    public static TripleOid FromObject(
        object obj)
    {
        if (obj == null || obj is TripleOid)
        {
            return (TripleOid)obj;
        }

        return new TripleOid(ItemCollection.GetInstance(obj));
    }

    public ObjectIdentifier2 GetFirst()
    {
        return first;
    }

    public ObjectIdentifier2 GetSecond()
    {
        return second;
    }

    public ObjectIdentifier2 GetThird()
    {
        return third;
    }

    public override Asn1Object2 ToPrimitive()
    {
        ItemList3 v = new ItemList3(first, second);
        // The first two identifiers are always written; the third goes through AddOptional because
        // it may be null.
        v.AddOptional(third);

        return new DerSequence(v);
    }
}
