/*
 * Maps algorithm identifiers to names and creates the matching reader, provider or cipher for a
 * name. The static table is filled once before first use. Every factory method first passes its
 * input through ResolveName, so it accepts either an identifier from the table or a plain name,
 * and it builds a new instance on every call.
 */
using System.Collections.Generic;
using System.Security.Cryptography.X509Certificates;
using System.Collections;

internal sealed class ProviderFactory
{
    private static readonly IDictionary canonicalNames;

    static ProviderFactory()
    {
        canonicalNames = ListFactory.gjs();
        // These values are the same strings the factory methods compare against. So the sou and
        // sow identifiers reach the branches of CreateProviderForName, and qsc and qsd reach those
        // of CreateCipherByName.
        canonicalNames[MediaTypeKeys.sov.GetIdentifier()] = StringTable.qdu(-1703383233);
        canonicalNames[MediaTypeKeys.sou.GetIdentifier()] = StringTable.qdu(-1703383360);
        canonicalNames[MediaTypeKeys.sow.GetIdentifier()] = StringTable.qdu(-1703383318);
        canonicalNames[CompressionKeys.qsc.GetIdentifier()] = StringTable.qdu(-1703383309);
        canonicalNames[CompressionKeys.qsd.GetIdentifier()] = StringTable.qdu(-1703383410);
    }

    public static IBlockReader CreateProvider(ObjectIdentifier2 digestAlgorithm)
    {
        return CreateProviderByName(digestAlgorithm.GetIdentifier());
    }

    public static IBlockReader CreateProviderByName(string digestAlg)
    {
        string alg = ResolveName(digestAlg);
        if (alg == StringTable.qdu(-1703383397)
            || alg == StringTable.qdu(-1703383406))
        {
            return new TextProvider();
        }
        if (alg == StringTable.qdu(-1703236626))
        {
            return new BinaryProvider();
        }
        if (alg == StringTable.qdu(-1703154313)
            || alg == StringTable.qdu(-1703383386))
        {
            return new XmlProvider();
        }
        if (alg == StringTable.qdu(-1703154429))
        {
            return new JsonProvider();
        }
        // The error text names the original digestAlg the caller passed, not the resolved name.
        throw new EncodingException(StringTable.qdu(-1703383374) + digestAlg + StringTable.qdu(-1703383461));
    }

    public static IBlockReader CreateProviderFor(ObjectIdentifier2 digestAlgorithm, string provider)
    {
        return CreateProviderForName(digestAlgorithm.GetIdentifier(), provider);
    }

    public static IBlockReader CreateProviderForName(string digestAlg, string provider)
    {
        string alg = ResolveName(digestAlg);
        if (alg == StringTable.qdu(-1703383444)
            || alg == StringTable.qdu(-1703383360))
        {
            // Both branches pair the provider string with a new Padding built over new
            // CipherOptions.
            return new StreamProvider(provider, new Padding(new CipherOptions()));
        }
        if (alg == StringTable.qdu(-1703383318))
        {
            return new EncodedProvider(provider, new Padding(new CipherOptions()));
        }
        throw new EncodingException(StringTable.qdu(-1703383440) + digestAlg + StringTable.qdu(-1703383461));
    }

    public static IChunkSink CreateCipher(ObjectIdentifier2 digestAlgorithm)
    {
        return CreateCipherByName(digestAlgorithm.GetIdentifier());
    }

    public static IChunkSink CreateCipherByName(string digestAlg)
    {
        string alg = ResolveName(digestAlg);
        if (alg == StringTable.qdu(-1703383309))
        {
            return new AesCipher();
        }
        if (alg == StringTable.qdu(-1703383410))
        {
            return new RsaCipher2();
        }
        throw new EncodingException(StringTable.qdu(-1703383530) + digestAlg + StringTable.qdu(-1703383461));
    }

    public static string GetCanonicalName(ObjectIdentifier2 digestAlgorithm)
    {
        // Unlike ResolveName, this has no fallback: an identifier absent from the table gives
        // null.
        return (string)canonicalNames[digestAlgorithm.GetIdentifier()];
    }

    private static string ResolveName(string digestAlg)
    {
        // The input first goes through ListFactory.gjs. The non-generic IDictionary indexer
        // returns null for an absent key, so an unknown input comes back as that gjs result.
        string ident = ListFactory.gjs(digestAlg);
        string alg = (string)canonicalNames[ident];
        return (alg == null) ? ident : alg;
    }
}
