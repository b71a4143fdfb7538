/*
 * Maps digest names to a canonical name, and from there to an object identifier or to a new hash
 * implementation. aliasTable turns each accepted spelling, including the text of several
 * KeyRegistry and WellKnownKeys identifiers, into one canonical name. handlerTable maps a
 * canonical name to its ObjectIdentifier. LookupHandler and CreateHandler both upper-case their
 * input, translate it through aliasTable when an alias exists and otherwise use it unchanged. The
 * constructor fills both tables, and none of the methods here change them.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

internal sealed class TypeRegistry
{
    /// <summary>
    /// Keys are matched after the caller's name is upper-cased, so LookupHandler and CreateHandler
    /// can only find keys stored in upper case. Hashtable returns null for a missing key, and the
    /// methods treat that null as no alias.
    /// </summary>
    internal System.Collections.IDictionary aliasTable = new System.Collections.Hashtable();
    /// <summary>
    /// Values are ObjectIdentifier instances keyed by canonical name; only five canonical names
    /// have an entry.
    /// </summary>
    internal System.Collections.IDictionary handlerTable = new System.Collections.Hashtable();

    internal TypeRegistry()
    {
        aliasTable[StringResolver.Decode(-75925083)] = StringResolver.Decode(-75925174);
        aliasTable[StringResolver.Decode(-75925157)] = StringResolver.Decode(-75925174);
        aliasTable[KeyRegistry.Key02.GetText()] = StringResolver.Decode(-75925174);
        // Key01 maps to a canonical name that has no handlerTable entry and no branch in
        // CreateHandler, as do several other canonical names below. For those names LookupHandler
        // returns null and CreateHandler throws.
        aliasTable[KeyRegistry.Key01.GetText()] = StringResolver.Decode(-75933109);
        aliasTable[StringResolver.Decode(-75925146)] = StringResolver.Decode(-75925132);
        aliasTable[StringResolver.Decode(-75925221)] = StringResolver.Decode(-75925132);
        aliasTable[KeyRegistry.Key03.GetText()] = StringResolver.Decode(-75925132);
        aliasTable[StringResolver.Decode(-75925209)] = StringResolver.Decode(-75925132);
        aliasTable[StringResolver.Decode(-75925814)] = StringResolver.Decode(-75925794);
        aliasTable[StringResolver.Decode(-75925789)] = StringResolver.Decode(-75925794);
        aliasTable[KeyRegistry.Key05.GetText()] = StringResolver.Decode(-75925794);
        aliasTable[StringResolver.Decode(-75925875)] = StringResolver.Decode(-75925794);
        aliasTable[StringResolver.Decode(-75925866)] = StringResolver.Decode(-75925825);
        aliasTable[StringResolver.Decode(-75925947)] = StringResolver.Decode(-75925825);
        aliasTable[StringResolver.Decode(-75925917)] = StringResolver.Decode(-75925825);
        aliasTable[StringResolver.Decode(-75925899)] = StringResolver.Decode(-75925825);
        aliasTable[StringResolver.Decode(-75925988)] = StringResolver.Decode(-75925957);
        aliasTable[StringResolver.Decode(-75925561)] = StringResolver.Decode(-75925957);
        aliasTable[StringResolver.Decode(-75925533)] = StringResolver.Decode(-75925957);
        aliasTable[StringResolver.Decode(-75925621)] = StringResolver.Decode(-75925957);
        aliasTable[StringResolver.Decode(-75925616)] = StringResolver.Decode(-75925569);
        aliasTable[StringResolver.Decode(-75925669)] = StringResolver.Decode(-75925569);
        aliasTable[StringResolver.Decode(-75925657)] = StringResolver.Decode(-75925569);
        aliasTable[StringResolver.Decode(-75925745)] = StringResolver.Decode(-75925569);
        aliasTable[StringResolver.Decode(-75925740)] = StringResolver.Decode(-75925704);
        aliasTable[StringResolver.Decode(-75926323)] = StringResolver.Decode(-75926319);
        aliasTable[StringResolver.Decode(-75926278)] = StringResolver.Decode(-75925704);
        aliasTable[KeyRegistry.Key06.GetText()] = StringResolver.Decode(-75925704);
        aliasTable[StringResolver.Decode(-75926396)] = StringResolver.Decode(-75925704);
        aliasTable[StringResolver.Decode(-75926359)] = StringResolver.Decode(-75926319);
        aliasTable[StringResolver.Decode(-75926350)] = StringResolver.Decode(-75926439);
        aliasTable[StringResolver.Decode(-75926427)] = StringResolver.Decode(-75926439);
        aliasTable[StringResolver.Decode(-75926527)] = StringResolver.Decode(-75926439);
        aliasTable[StringResolver.Decode(-75926487)] = StringResolver.Decode(-75926439);
        aliasTable[StringResolver.Decode(-75926474)] = StringResolver.Decode(-75926051);
        aliasTable[StringResolver.Decode(-75926023)] = StringResolver.Decode(-75926051);
        aliasTable[StringResolver.Decode(-75926139)] = StringResolver.Decode(-75926051);
        aliasTable[StringResolver.Decode(-75926099)] = StringResolver.Decode(-75926051);
        aliasTable[StringResolver.Decode(-75926198)] = StringResolver.Decode(-75926178);
        aliasTable[StringResolver.Decode(-75926173)] = StringResolver.Decode(-75926178);
        aliasTable[StringResolver.Decode(-75926156)] = StringResolver.Decode(-75926178);
        aliasTable[StringResolver.Decode(-75926267)] = StringResolver.Decode(-75926178);
        aliasTable[StringResolver.Decode(-75926229)] = StringResolver.Decode(-75926178);
        aliasTable[StringResolver.Decode(-75926209)] = StringResolver.Decode(-75926178);
        aliasTable[WellKnownKeys.ExtendedKey.GetText()] = StringResolver.Decode(-75926178);
        aliasTable[StringResolver.Decode(-75926848)] = StringResolver.Decode(-75926805);
        aliasTable[StringResolver.Decode(-75926798)] = StringResolver.Decode(-75926805);
        aliasTable[WellKnownKeys.LegacyExtendedKey.GetText()] = StringResolver.Decode(-75926805);

        // Only these canonical names resolve to an identifier; every alias above that targets one
        // of them reaches the same ObjectIdentifier.
        handlerTable[StringResolver.Decode(-75925132)] = KeyRegistry.Key03;
        handlerTable[StringResolver.Decode(-75925794)] = KeyRegistry.Key05;
        handlerTable[StringResolver.Decode(-75925704)] = KeyRegistry.Key06;
        handlerTable[StringResolver.Decode(-75926319)] = KeyRegistry.Key07;
        handlerTable[StringResolver.Decode(-75926805)] = WellKnownKeys.LegacyExtendedKey;
    }

    internal ObjectIdentifier LookupHandler(string name)
    {
        if (name == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75926893));
        }
        // Upper-casing with the invariant culture makes the lookup independent of the caller's
        // casing and of the current culture, so a lower-case spelling finds the same entry as its
        // upper-case form.
        name = name.ToUpperInvariant();

        string mapped = ((string)aliasTable[name]);

        if (mapped != null)
        {
            name = mapped;
        }

        // A name with no alias is tried directly, so a canonical name works as its own alias; an
        // unknown name yields null rather than an exception.
        return (ObjectIdentifier)handlerTable[name];
    }

    /// <summary>
    /// Builds new hasher and adapter instances on every call. The comparisons below use
    /// string.Equals, which is ordinal and case-sensitive, against the canonical names that have a
    /// handlerTable entry.
    /// </summary>
    internal Cipher CreateHandler(string name)
    {
        if (name == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75926866));
        }
        name = name.ToUpperInvariant();

        string mapped = ((string)aliasTable[name]);
        if (mapped == null)
        {
            mapped = name;
        }

        if (mapped.Equals(StringResolver.Decode(-75925132)))
        {
            return new CodecAdapter(new Sha1Hasher());
        }
        else if (mapped.Equals(StringResolver.Decode(-75925794)))
        {
            return new CodecAdapter(new Sha256Hasher());
        }
        else if (mapped.Equals(StringResolver.Decode(-75925704)))
        {
            return new CodecAdapter(new HashDigest48());
        }
        else if (mapped.Equals(StringResolver.Decode(-75926319)))
        {
            return new CodecAdapter(new BlockDigest());
        }
        else if (mapped.Equals(StringResolver.Decode(-75926805)))
        {
            return new CodecAdapter(new ObjectCodec());
        }
        else
        {
            // Any other name ends here, including canonical names that have no handler. The
            // message carries the upper-cased name, not the caller's original spelling.
            throw new Exception(StringResolver.Decode(-75926875) + name + StringResolver.Decode(-75935757));
        }
    }

    /// <summary>
    /// Looks the identifier's text up among the alias keys and returns its canonical name, or null
    /// when that text is not an alias.
    /// </summary>
    internal string GetAliasFor(ObjectIdentifier identifier)
    {
        return (string)aliasTable[identifier.GetText()];
    }

    internal string GetMappedNameFor(ObjectIdentifier identifier)
    {
        foreach (System.Collections.DictionaryEntry entry in handlerTable)
        {
            if (((ObjectIdentifier)entry.Value).GetText() == identifier.GetText())
            {
                return (string)entry.Key;
            }
        }
        // When no handlerTable entry holds the identifier, the identifier's own text
        // is returned.
        return identifier.GetText();
    }
}
