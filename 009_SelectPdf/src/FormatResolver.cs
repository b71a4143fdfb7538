/*
 * Maps format names and their aliases to one canonical name, then builds a reader over a slice of
 * a byte array. The constructor fills the alias table, and CreateDecoder resolves a requested name
 * through it, choosing ByteUtil, TripleDesKeyBuilder or a plain BinaryResource by the canonical
 * name it finds.
 */
using System;
using System.Collections;
internal sealed class FormatResolver
{
    private readonly IDictionary aliases = new Hashtable();
    internal FormatResolver()
    {
        Register(StringResolver.Decode(-75936242), new object[] { StringResolver.Decode(-75936229), StringResolver.Decode(-75936216), new ObjectIdentifier(StringResolver.Decode(-75936217)), KeyRegistry.Key37 });
        Register(StringResolver.Decode(-75935797), new object[] { KeyRegistry.apul });
        Register(StringResolver.Decode(-75935803), new object[] { KeyRegistry.apum, KeyRegistry.Key38 });
    }

    private void Register(string name, object[] names)
    {
        // Each canonical name maps to itself and each alias maps to its canonical name.
        // Registering the same key again overwrites the earlier entry.
        aliases[name] = name;
        object[] array = names;
        for (int i = 0; i < array.Length; i++)
        {
            object alias = array[i];
            aliases[alias.ToString()] = name;
        }
    }

    internal BinaryResource CreateDecoder(string name, byte[] data, int offset, int length)
    {
        // The name is upper-cased before the exact-match Hashtable lookup, so only keys stored in
        // upper case can match. A null name fails here.
        string resolved = (string)aliases[name.ToUpperInvariant()];
        if (resolved == null)
        {
            throw new Exception(StringResolver.Decode(-75935789) + name + StringResolver.Decode(-75935757));
        }
        // The canonical name decides the type, and any canonical name not tested here falls
        // through to the plain BinaryResource.
        if (resolved == StringResolver.Decode(-75932130))
        {
            return new ByteUtil(data, offset, length);
        }
        if (resolved == StringResolver.Decode(-75936242) || resolved == StringResolver.Decode(-75935797))
        {
            return new TripleDesKeyBuilder(data, offset, length);
        }
        return new BinaryResource(data, offset, length);
    }
}
