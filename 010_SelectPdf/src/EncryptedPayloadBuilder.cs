/*
 * Turns a payload into a SealedPayload. With no algorithm, it goes through ChainHelper.orp. With
 * an algorithm, it goes through PayloadEncryptor.uqz using the configured password, a fresh random
 * 20-byte seed and an iteration count. The random source, password and iterations must be set
 * before BuildResult to take effect.
 */
using System;

internal sealed class EncryptedPayloadBuilder : IGlyphSource
{
    private char[] passwordChars;

    private string algorithm;

    private int iterations;

    private AlgorithmCore payload;

    private RandomSource2 random;

    public EncryptedPayloadBuilder(AlgorithmCore payload)
    {
        this.payload = payload;
    }

    public EncryptedPayloadBuilder(AlgorithmCore payload, string algorithm)
    {
        this.payload = payload;
        this.algorithm = algorithm;
        // The default of 2048 applies only through this constructor; SetIterations overrides it.
        this.iterations = 2048;
    }

    public static readonly string ResourceKeyOne = AlgorithmIds.evf.sgc();

    public static readonly string ResourceKeyTwo = AlgorithmIds.evg.sgc();

    public static readonly string ResourceKeyThree = AlgorithmIds.evh.sgc();

    public static readonly string ResourceKeyFour = AlgorithmIds.evi.sgc();

    public static readonly string ResourceKeyFive = AlgorithmIds.evj.sgc();

    public static readonly string ResourceKeySix = AlgorithmIds.evk.sgc();

    public void SetRandom(RandomSource2 random)
    {
        this.random = random;
    }

    public void SetPasswordChars(char[] passwordChars)
    {
        this.passwordChars = passwordChars;
    }

    public void SetIterations(int iterations)
    {
        this.iterations = iterations;
    }

    public SealedPayload BuildResult()
    {
        if (this.algorithm == null)
        {
            // Without an algorithm, no password, seed or iteration count is used.
            DecodedPayload decoded = ChainHelper.orp(this.payload);
            return new SealedPayload(StringTable.qdu(-1703388313), decoded.ouh());
        }
        var seed = new byte[20];
        // The random source is created on first use and kept, so later builds reuse it.
        if (this.random == null)
        {
            this.random = new RandomSource2();
        }
        // A new seed is drawn on every call, so two builds of the same payload get different
        // seeds.
        this.random.NextBytes(seed);
        try
        {
            EncryptedBlock result = PayloadEncryptor.uqz(this.algorithm, this.passwordChars, seed, this.iterations, this.payload);
            return new SealedPayload(StringTable.qdu(-1703388998), result.ouh());
        }
        catch (Exception e)
        {
            // Any failure during encryption is rethrown as EncryptionException, with the original
            // as the inner exception.
            throw new EncryptionException("error while adding the algorithm", e);
        }
    }
}
