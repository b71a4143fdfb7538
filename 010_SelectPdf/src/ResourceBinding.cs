/*
 * Binds an algorithm name, a key that must pass adbd() and an optional random source. The name is
 * resolved once through ResourceRegistry into the identifier that Storage exposes. Each
 * OpenSession call builds a new SessionWrapper around HashFactory.yvi with the stored values.
 */
using System;
using System.Collections;

internal sealed class ResourceBinding : IStateSource
{
    private readonly AlgorithmIdentifier2 algorithmIdentifier;
    private readonly string algorithm;
    private readonly AlgorithmCore key;
    private readonly RandomSource2 random;

    public ResourceBinding(string algorithm, AlgorithmCore key, RandomSource2 random)
    {
        if (algorithm == null)
            throw new ArgumentNullException(StringTable.qdu(-1703154743));
        if (key == null)
            throw new ArgumentNullException(StringTable.qdu(-1703154746));
        // Checked in order: the name, then the key, then adbd() on the key; the registry lookup
        // runs only after all of them pass.
        if (!key.adbd())
            throw new ArgumentException(StringTable.qdu(-1703154733), StringTable.qdu(-1703154699));

        ObjectIdentifier2 identifier = ResourceRegistry.wdv(algorithm);

        this.algorithm = algorithm;
        this.key = key;
        this.random = random;
        algorithmIdentifier = ResourceRegistry.wdv(identifier, algorithm);
    }

    public object Storage
    {
        get { return algorithmIdentifier; }
    }

    public IStreamHolder OpenSession()
    {
        // Nothing is cached here: every call returns a separate wrapper, and random is passed
        // through without a null check.
        return new SessionWrapper(HashFactory.yvi(algorithm, true, key, random));
    }

    public static IEnumerable EnumerateAll()
    {
        return ResourceRegistry.wdv();
    }
}
