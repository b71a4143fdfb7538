/// <summary>
/// Provides process-wide random bytes from one shared generator. The static constructor seeds it
/// once with a string of the tick stamp and managed-memory figure, then with 32 bytes from the
/// system cryptographic RNG. Every request locks the generator, so concurrent callers take turns.
/// </summary>
internal sealed class RandomBytes {
    private static readonly BlockEncryptor generator;
    static RandomBytes() {
        generator = new BlockEncryptor();
        long ticks = ProcessRunner.GetTickStamp();
        long memory = ProcessRunner.GetManagedMemory();
        string seed = ticks.ToString() + StringTable.Get(-1702982097) + memory.ToString();
        generator.AddSeed(Extensions.GetBytes(seed, EncodingFactory.Default));
        // The 32 RNG bytes are added after the time-and-memory seed, so the generator does not
        // rest on those process readings alone.
        byte[] entropy = new byte[32];
        using (global::System.Security.Cryptography.RNGCryptoServiceProvider rng = new global::System.Security.Cryptography.RNGCryptoServiceProvider()) {
            rng.GetBytes(entropy);
        }
        generator.AddSeed(entropy);
    }

    public static byte[] GenerateRandomBytes() {
        return GenerateRandomBytes(16);
    }

    public static byte[] GenerateRandomBytes(int length) {
        // A length of 0 returns an empty array; a negative length fails at allocation before the
        // lock is taken.
        byte[] bytes = new byte[length];
        lock (generator) {
            generator.NextBytes(bytes);
        }

        return bytes;
    }
}
