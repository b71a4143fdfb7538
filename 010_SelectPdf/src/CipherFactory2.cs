/*
 * Builds encrypting streams for one recipient key. Callers set the settings, the algorithm name
 * and the key. BuildEnvelope then wraps each content key with the stored key and returns a
 * CryptoStream over a CipherEngine2 that carries the settings, the algorithm identifier and the
 * wrapped key.
 */
using System;

internal sealed class CipherFactory2 : IBuilderFactory
{
    private KeyParameter key;
    private string algorithm;
    private CipherSettings settings;
    private AlgorithmIdentifier2 algorithmIdentifier;
    private static readonly KeyFormatter formatter;

    internal void SetSettings(CipherSettings cipherParameters)
    {
        settings = cipherParameters;
    }

    /// <summary>
    /// SetAlgorithm must be called first: the identifier is built here from the algorithm stored at
    /// this moment and is not rebuilt if the algorithm changes later.
    /// </summary>
    internal void SetKey(KeyParameter key)
    {
        this.key = key;
        algorithmIdentifier = CreateAlgorithmIdentifier(algorithm, this.key);
    }

    internal void SetAlgorithm(string algorithm)
    {
        this.algorithm = algorithm;
    }

    public CryptoStream BuildEnvelope(KeyParameter contentKey, RandomSource2 random)
    {
        byte[] keyBytes = contentKey.hhh();
        // The wrapper is chosen by the identifier of the algorithm part of algorithmIdentifier,
        // then set up with true plus the stored key and random source.
        IByteStream wrapper = formatter.ngr(algorithmIdentifier.xkg().GetIdentifier());
        wrapper.evw(true, (CipherParameter)new KeyHolder((CipherParameter)key, random));
        ByteArrayWrapper wrappedKey = new ByteArrayWrapper(wrapper.evw(keyBytes, 0, keyBytes.Length));
        return new CryptoStream(new CipherEngine2(settings, algorithmIdentifier, wrappedKey));
    }

    private static AlgorithmIdentifier2 CreateAlgorithmIdentifier(string algorithm, KeyParameter key)
    {
        if (ListFactory.gjr(algorithm, "RC4"))
        {
            return new AlgorithmIdentifier2(AlgorithmIds.esx, (Asn1Object)DefaultCipher.tvw);
        }

        if (ListFactory.gjr(algorithm, "AES"))
        {
            return new AlgorithmIdentifier2(AlgorithmIds.esy, (Asn1Object)new Counter(58));
        }

        if (ListFactory.gjr(algorithm, "AESV2"))
        {
            // Key size in bits comes from the key's byte length: 16, 24 or 32 bytes give 128, 192
            // or 256; a 20-byte key gives 160 and throws.
            int keySize = key.hhh().Length * 8;
            ObjectIdentifier2 identifier;
            if (keySize == 128)
            {
                identifier = NistAlgorithms.qqm;
            }
            else if (keySize == 192)
            {
                identifier = NistAlgorithms.qqt;
            }
            else
            {
                if (keySize != 256)
                {
                    throw new ArgumentException("The key is to be either 128, 192, or 256 bits for AESV2.");
                }

                identifier = NistAlgorithms.qra;
            }

            return new AlgorithmIdentifier2(identifier);
        }

        if (ListFactory.gjr(algorithm, "AESV3"))
        {
            return new AlgorithmIdentifier2(SeedOids.fbl);
        }

        if (ListFactory.gjr(algorithm, "PGP_CFB_AES_256"))
        {
            // Same size rule as the branch above, but picks among the CamelliaOids identifiers.
            int keySize2 = key.hhh().Length * 8;
            ObjectIdentifier2 identifier2;
            if (keySize2 == 128)
            {
                identifier2 = CamelliaOids.aboy;
            }
            else if (keySize2 == 192)
            {
                identifier2 = CamelliaOids.aboz;
            }
            else
            {
                if (keySize2 != 256)
                {
                    throw new ArgumentException("The key is to be either 128, 192, or 256 bits for AESV2.");
                }

                identifier2 = CamelliaOids.abpa;
            }

            return new AlgorithmIdentifier2(identifier2);
        }

        // Names matching none of the cases above are rejected.
        throw new ArgumentException("The algorithm is not supported.");
    }

    static CipherFactory2()
    {
        // The formatter is shared by all instances and set once.
        formatter = KeyFormatter.ngm;
    }
}
