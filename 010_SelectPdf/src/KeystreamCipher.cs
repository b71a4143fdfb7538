/*
 * Fills output by running the engine's ewv over a counter, combining the result with a seed and
 * running ewv again. It then derives the next seed from the result and the engine's output, and
 * increments the counter once per block. The seed comes from the entropy source on first use, on
 * every prediction-resistant call and on Reset. Limits depend on block length: 8-byte blocks allow
 * 32768 calls of at most 512 bytes each, while other lengths allow 8388608 calls of at most 32768
 * bytes.
 */
using System;

/// <summary>
/// Generates output blocks by chaining a block engine over a counter and a seed taken from an entropy source
/// </summary>
internal sealed class KeystreamCipher
{
    private readonly IDigestWriter engine;
    private readonly IPredicateSet entropySource;
    private readonly byte[] counter;
    private readonly byte[] intermediate;
    private readonly byte[] result;
    private byte[] seed;
    private long reseedCounter = 1L;

    internal KeystreamCipher(IDigestWriter engine, byte[] initialCounter, IPredicateSet entropySource)
    {
        this.engine = engine;
        this.entropySource = entropySource;
        counter = new byte[engine.ewx()];
        Array.Copy(initialCounter, 0, counter, 0, counter.Length);
        intermediate = new byte[engine.ewx()];
        result = new byte[engine.ewx()];
    }

    internal int Process(byte[] output, bool predictionResistant)
    {
        // The engine's ewx() length decides which limits apply. Once the call count is exceeded,
        // -1 is returned with nothing written, until Reset sets the counter back to 1.
        if (result.Length == 8)
        {
            if (reseedCounter > 32768L)
                return -1;
            if (IsLongerThan(output, 512))
                throw new ArgumentException(StringTable.qdu(-1703175674) + 4096, StringTable.qdu(-1703175845));
        }
        else
        {
            if (reseedCounter > 8388608L)
                return -1;
            if (IsLongerThan(output, 32768))
                throw new ArgumentException(StringTable.qdu(-1703175674) + 262144, StringTable.qdu(-1703175856));
        }

        // A seed whose length differs from the block length is rejected, because the XOR steps
        // index all three arrays by the block length.
        if (predictionResistant || seed == null)
        {
            seed = entropySource.ztq();
            if (seed.Length != engine.ewx())
                throw new InvalidOperationException(StringTable.qdu(-1703175827));
        }

        // With 16-byte blocks and a 40-byte output, two full blocks are copied, then a third is
        // generated and only its first 8 bytes are used; the counter advances three times.
        int blocks = output.Length / result.Length;
        for (int i = 0; i < blocks; i++)
        {
            engine.ewv(counter, 0, intermediate, 0);
            XorAndProcess(result, intermediate, seed);
            XorAndProcess(seed, result, intermediate);
            Array.Copy(result, 0, output, i * result.Length, result.Length);
            Increment(counter);
        }

        int remainder = output.Length - blocks * result.Length;
        if (remainder > 0)
        {
            engine.ewv(counter, 0, intermediate, 0);
            XorAndProcess(result, intermediate, seed);
            XorAndProcess(seed, result, intermediate);
            Array.Copy(result, 0, output, blocks * result.Length, remainder);
            Increment(counter);
        }

        // Counts calls rather than blocks, so one large request costs the same as one small one
        // against the limit.
        reseedCounter++;
        return output.Length;
    }

    internal void Reset()
    {
        seed = entropySource.ztq();
        if (seed.Length != engine.ewx())
            throw new InvalidOperationException(StringTable.qdu(-1703175827));
        reseedCounter = 1L;
    }

    internal IPredicateSet GetKeySource()
    {
        return entropySource;
    }

    /// <summary>
    /// Writes left XOR right into output and then runs ewv on output in place.
    /// </summary>
    private void XorAndProcess(byte[] output, byte[] left, byte[] right)
    {
        for (int i = 0; i != output.Length; i++)
        {
            output[i] = (byte)(left[i] ^ right[i]);
        }
        engine.ewv(output, 0, output, 0);
    }

    /// <summary>
    /// Treats the array as big-endian: the last byte is incremented and the carry moves left, so
    /// {0x00,0xFF} becomes {0x01,0x00}, and all 0xFF wraps to all zeros.
    /// </summary>
    private void Increment(byte[] value)
    {
        for (int i = value.Length - 1; i >= 0; i--)
        {
            value[i] = (byte)(value[i] + 1);
            if (value[i] != 0)
                break;
        }
    }

    /// <summary>
    /// Returns false for null, so a null output passes this check.
    /// </summary>
    private static bool IsLongerThan(byte[] bytes, int maxLength)
    {
        if (bytes == null)
            return false;
        return bytes.Length > maxLength;
    }
}
