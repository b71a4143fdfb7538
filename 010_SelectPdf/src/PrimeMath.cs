internal abstract partial class PrimeMath
{
    /// <summary>
    /// Largest of the primes that HasSmallFactors tests.
    /// </summary>
    public static readonly int SmallPrimeBound = 211;
    private static readonly BigNumber One = BigNumber.jil;
    private static readonly BigNumber Two = BigNumber.jim;
    private static readonly BigNumber Three = BigNumber.jin;
    /// <summary>
    /// Checks the arguments, then passes the seed through ArrayUtil.umo to GenerateShaweTaylor.
    /// bitLength must be at least 2, and the seed must be non-null and non-empty.
    /// </summary>
    public static PrimeResult GeneratePrime(IByteBuffer hash, int bitLength, byte[] primeSeed)
    {
        if (hash == null)
        {
            throw new System.ArgumentNullException(StringTable.qdu(-1703390940));
        }
        if (bitLength < 2)
        {
            throw new System.ArgumentException(StringTable.qdu(-1703390927), StringTable.qdu(-1703391034));
        }
        if (primeSeed == null)
        {
            throw new System.ArgumentNullException(StringTable.qdu(-1703391021));
        }
        if (primeSeed.Length == 0)
        {
            throw new System.ArgumentException(StringTable.qdu(-1703178397), StringTable.qdu(-1703391000));
        }
        return GenerateShaweTaylor(hash, bitLength, ArrayUtil.umo(primeSeed));
    }
    public static ProbeResult ProbeWitness(BigNumber p, RandomSource2 random, int t)
    {
        CheckCandidate(p, StringTable.qdu(-1703391003));
        if (random == null)
        {
            throw new System.ArgumentNullException(StringTable.qdu(-1703390987));
        }
        if (t < 1)
        {
            throw new System.ArgumentException(StringTable.qdu(-1703391102), StringTable.qdu(-1703391088));
        }
        // When jjl() of p is 2, no rounds run and the plain zam() result is returned. Otherwise a
        // false jjk(0) ends the probe at once, with Two as the reported value.
        if (p.jjl() != 2)
        {
            if (!p.jjk(0))
            {
                return ProbeResult.zam(Two);
            }
            // pMinusOne is split once into oddPart and lowestSetBit, and every round reuses them.
            BigNumber pMinusOne = p.jjy(One);
            BigNumber pMinusTwo = p.jjy(Two);
            int lowestSetBit = pMinusOne.jjy();
            BigNumber oddPart = pMinusOne.jjw(lowestSetBit);
            for (int round = 0; round < t; ++round)
            {
                BigNumber witness = ModularMath.yen(Two, pMinusTwo, random);
                BigNumber divisor = witness.jjh(p);
                // A divisor above One from witness.jjh(p) is returned at once, before any exponent
                // step.
                if (divisor.jjn(One) > 0)
                {
                    return ProbeResult.zam(divisor);
                }
                BigNumber z = witness.jjg(oddPart, p);
                // A z equal to One or pMinusOne tells nothing about p, so the next round starts.
                if (!z.Equals(One) && !z.Equals(pMinusOne))
                {
                    bool passed = false;
                    BigNumber previous = z;
                    // At most lowestSetBit-1 further jjg(Two, p) steps run. Reaching pMinusOne
                    // passes the witness, reaching One stops the loop, and previous keeps the last
                    // value seen before the stop.
                    for (int step = 1; step < lowestSetBit; ++step)
                    {
                        z = z.jjg(Two, p);
                        if (z.Equals(pMinusOne))
                        {
                            passed = true;
                            break;
                        }
                        if (z.Equals(One))
                        {
                            break;
                        }
                        previous = z;
                    }
                    // A witness that never reached pMinusOne ends the probe. previous is stepped
                    // once more unless z is already One. Then previous minus One, run through jjh
                    // with p, gives either a reported factor (when above One) or zan().
                    if (!passed)
                    {
                        if (!z.Equals(One))
                        {
                            previous = z;
                            z = z.jjg(Two, p);
                            if (!z.Equals(One))
                            {
                                previous = z;
                            }
                        }
                        BigNumber result = previous.jjy(One).jjh(p);
                        if (result.jjn(One) > 0)
                        {
                            return ProbeResult.zam(result);
                        }
                        return ProbeResult.zan();
                    }
                }
            }
        }
        // Reached when all t rounds pass, or when jjl() is 2.
        return ProbeResult.zam();
    }
    public static bool IsProbablePrime(BigNumber candidate)
    {
        CheckCandidate(candidate, StringTable.qdu(-1703391003));
        return HasSmallFactors(candidate);
    }
    public static bool PassesMillerRabin(BigNumber p, RandomSource2 random, int t)
    {
        CheckCandidate(p, StringTable.qdu(-1703391003));
        if (random == null)
        {
            throw new System.ArgumentException(StringTable.qdu(-1703391059), StringTable.qdu(-1703391056));
        }
        if (t < 1)
        {
            throw new System.ArgumentException(StringTable.qdu(-1703391102), StringTable.qdu(-1703391155));
        }
        // Same setup as ProbeWitness, but a failed round only yields false and keeps no factor.
        // All t witnesses must pass for true.
        if (p.jjl() != 2)
        {
            if (!p.jjk(0))
            {
                return false;
            }
            BigNumber pMinusOne = p.jjy(One);
            BigNumber pMinusTwo = p.jjy(Two);
            int lowestSetBit = pMinusOne.jjy();
            BigNumber oddPart = pMinusOne.jjw(lowestSetBit);
            for (int round = 0; round < t; ++round)
            {
                BigNumber witness = ModularMath.yen(Two, pMinusTwo, random);
                if (!MillerRabinRound(p, pMinusOne, oddPart, lowestSetBit, witness))
                {
                    return false;
                }
            }
        }
        return true;
    }
    public static bool CheckSequence(BigNumber candidate, BigNumber witness)
    {
        CheckCandidate(candidate, StringTable.qdu(-1703391003));
        CheckCandidate(witness, StringTable.qdu(-1703391142));
        // The witness must stay below candidate minus One, otherwise ArgumentException is thrown
        // before any testing.
        if (witness.jjn(candidate.jjy(One)) >= 0)
        {
            throw new System.ArgumentException(StringTable.qdu(-1703391126), StringTable.qdu(-1703391224));
        }
        // A jjl() of 2 returns true without running a round, the same as in PassesMillerRabin.
        if (candidate.jjl() == 2)
        {
            return true;
        }
        BigNumber candidateMinusOne = candidate.jjy(One);
        int lsb = candidateMinusOne.jjy();
        BigNumber oddPart = candidateMinusOne.jjw(lsb);
        return MillerRabinRound(candidate, candidateMinusOne, oddPart, lsb, witness);
    }
    private static void CheckCandidate(BigNumber n, string name)
    {
        // Precondition for every public test: a null value, a jjw() below 1 or a jjl() below 2
        // each throw ArgumentException under the given parameter name.
        if (n == null || n.jjw() < 1 || n.jjl() < 2)
        {
            throw new System.ArgumentException(StringTable.qdu(-1703391227), name);
        }
    }
    /// <summary>
    /// Each block reduces candidate once by a fixed int modulus and tests the int remainder m
    /// against one group of primes. The groups run in ascending order from 2 up to SmallPrimeBound.
    /// The first divisible hit returns true, and false means none of the listed primes divided any
    /// m.
    /// </summary>
    private static bool HasSmallFactors(BigNumber candidate)
    {
        int modulus = 223092870;
        int m = candidate.jjl(BigNumber.jjj(modulus)).jjr();
        if (m % 2 == 0 || m % 3 == 0 || m % 5 == 0 || m % 7 == 0 || m % 11 == 0 || m % 13 == 0 || m % 17 == 0 || m % 19 == 0 || m % 23 == 0)
        {
            return true;
        }
        modulus = 58642669;
        m = candidate.jjl(BigNumber.jjj(modulus)).jjr();
        if (m % 29 == 0 || m % 31 == 0 || m % 37 == 0 || m % 41 == 0 || m % 43 == 0)
        {
            return true;
        }
        modulus = 600662303;
        m = candidate.jjl(BigNumber.jjj(modulus)).jjr();
        if (m % 47 == 0 || m % 53 == 0 || m % 59 == 0 || m % 61 == 0 || m % 67 == 0)
        {
            return true;
        }
        modulus = 33984931;
        m = candidate.jjl(BigNumber.jjj(modulus)).jjr();
        if (m % 71 == 0 || m % 73 == 0 || m % 79 == 0 || m % 83 == 0)
        {
            return true;
        }
        modulus = 89809099;
        m = candidate.jjl(BigNumber.jjj(modulus)).jjr();
        if (m % 89 == 0 || m % 97 == 0 || m % 101 == 0 || m % 103 == 0)
        {
            return true;
        }
        modulus = 167375713;
        m = candidate.jjl(BigNumber.jjj(modulus)).jjr();
        if (m % 107 == 0 || m % 109 == 0 || m % 113 == 0 || m % 127 == 0)
        {
            return true;
        }
        modulus = 371700317;
        m = candidate.jjl(BigNumber.jjj(modulus)).jjr();
        if (m % 131 == 0 || m % 137 == 0 || m % 139 == 0 || m % 149 == 0)
        {
            return true;
        }
        modulus = 645328247;
        m = candidate.jjl(BigNumber.jjj(modulus)).jjr();
        if (m % 151 == 0 || m % 157 == 0 || m % 163 == 0 || m % 167 == 0)
        {
            return true;
        }
        modulus = 1070560157;
        m = candidate.jjl(BigNumber.jjj(modulus)).jjr();
        if (m % 173 == 0 || m % 179 == 0 || m % 181 == 0 || m % 191 == 0)
        {
            return true;
        }
        modulus = 1596463769;
        m = candidate.jjl(BigNumber.jjj(modulus)).jjr();
        if (m % 193 == 0 || m % 197 == 0 || m % 199 == 0 || m % 211 == 0)
        {
            return true;
        }
        return false;
    }
    /// <summary>
    /// z from witness.jjg(oddPart, w) passes at once when it is One or wMinusOne. Otherwise at most
    /// lowestSetBit-1 jjg(Two, w) steps search for wMinusOne. Reaching One first, or running out of
    /// steps, fails. With lowestSetBit 1 the loop never runs, so only the first check can pass.
    /// </summary>
    private static bool MillerRabinRound(BigNumber w, BigNumber wMinusOne, BigNumber oddPart, int lowestSetBit, BigNumber witness)
    {
        BigNumber z = witness.jjg(oddPart, w);
        if (z.Equals(One) || z.Equals(wMinusOne))
        {
            return true;
        }
        bool result = false;
        for (int j = 1; j < lowestSetBit; ++j)
        {
            z = z.jjg(Two, w);
            if (z.Equals(wMinusOne))
            {
                result = true;
                break;
            }
            if (z.Equals(One))
            {
                return false;
            }
        }
        return result;
    }
    /// <summary>
    /// Lengths under 33 bits are drawn directly from two seed hashes. Longer lengths grow from a
    /// prime of (length+3)/2 bits found by a recursive call, so 1024 bits rests on 513, 258, 130,
    /// 66, 34 and finally 18. Each hash advances the seed array in place.
    /// </summary>
    private static PrimeResult GenerateShaweTaylor(IByteBuffer hash, int length, byte[] seed)
    {
        int hashSize = hash.ewg();
        if (length < 33)
        {
            int attempts = 0;
            byte[] firstHash = new byte[hashSize];
            byte[] secondHash = new byte[hashSize];
            do
            {
                HashInto(hash, seed, firstHash, 0);
                IncrementBytes(seed, 1);
                HashInto(hash, seed, secondHash, 0);
                IncrementBytes(seed, 1);
                // m XORs the trailing four bytes of the two hashes. The mask keeps the low length
                // bits, and the OR sets the lowest and highest of them, so m is odd and has
                // exactly length bits. For length 8 the mask is 0xFF and the forced bits are 0x81.
                uint m = ExtractUInt(firstHash) ^ ExtractUInt(secondHash);
                m &= uint.MaxValue >> (32 - length);
                m |= 1u | (1u << (length - 1));
                attempts++;
                if (zai(m))
                {
                    return new PrimeResult(BigNumber.jjj(m), seed, attempts);
                }
            }
            while (attempts <= 4 * length);
            throw new System.InvalidOperationException(StringTable.qdu(-1703391195));
        }
        PrimeResult half = GenerateShaweTaylor(hash, (length + 3) / 2, seed);
        BigNumber c0 = half.zau();
        seed = half.zav();
        int genCounter = half.zaw();
        BigNumber w;
        int outLength = 8 * hashSize;
        // outLength is the hash size in bits. A 32-byte hash with length 1024 gives iterations 3
        // and blockCount 4.
        int iterations = (length - 1) / outLength;
        int startCounter = genCounter;
        int blockCount = iterations + 1;
        BigNumber x = HashGenerate(hash, seed, blockCount).jjl(One.jjv(length - 1)).jjy(length - 1);
        BigNumber c0Twice = c0.jjv(1);
        BigNumber t = x.jjy(One).jjo(c0Twice).jjg(One)
            .jjv(1);
        // step counts the 2s by which candidate has moved ahead of t. It is folded into t only
        // when a candidate is actually tested.
        int step = 0;
        BigNumber candidate = t.jjv(c0).jjg(One);
        while (true)
        {
            // A candidate longer than length bits restarts t from One, length-1 and c0Twice,
            // computed like the first t but without x.
            if (candidate.jjl() > length)
            {
                t = One.jjv(length - 1).jjy(One).jjo(c0Twice)
                    .jjg(One)
                    .jjv(1);
                candidate = t.jjv(c0).jjg(One);
            }
            // Incremented before the test, so the returned counter includes the accepted
            // candidate.
            ++genCounter;
            if (!HasSmallFactors(candidate))
            {
                BigNumber a = HashGenerate(hash, seed, blockCount).jjl(candidate.jjy(Three)).jjg(Two);
                t = t.jjg(BigNumber.jjj(step));
                step = 0;
                w = a.jjg(t, candidate);
                if (candidate.jjh(w.jjy(One)).Equals(One) && w.jjg(c0, candidate).Equals(One))
                {
                    return new PrimeResult(candidate, seed, genCounter);
                }
            }
            else
            {
                // Skipping the hash still advances the seed by blockCount, the same amount
                // HashGenerate would. This keeps the seed sequence independent of which candidates
                // were screened out.
                IncrementBytes(seed, blockCount);
            }
            // Gives up after 4*length candidates counted from startCounter.
            if (genCounter >= (4 * length) + startCounter)
            {
                throw new System.InvalidOperationException(StringTable.qdu(-1703391195));
            }
            step += 2;
            candidate = candidate.jjg(c0Twice);
        }
    }
    /// <summary>
    /// Reads up to the last four bytes as big-endian: {.., 0x01, 0x02, 0x03, 0x04} gives
    /// 0x01020304. A shorter array uses only the bytes it has, and an empty one gives 0.
    /// </summary>
    private static uint ExtractUInt(byte[] x)
    {
        uint d = 0;
        for (int i = System.Math.Min(4, x.Length), j = 0; j < i; ++j)
        {
            uint xVal = x[x.Length - (j + 1)];
            d |= xVal << (8 * j);
        }
        return d;
    }
    private static void HashInto(IByteBuffer hash, byte[] seed, byte[] output, int offset)
    {
        hash.ewf(seed, 0, seed.Length);
        hash.ewf(output, offset);
    }
    /// <summary>
    /// Fills buffer from the end backwards, one hash per block, incrementing the seed after each.
    /// With two 32-byte blocks, the first hash goes to bytes 32 to 63 and the second to bytes 0 to
    /// 31.
    /// </summary>
    private static BigNumber HashGenerate(IByteBuffer hash, byte[] seed, int additionalItems)
    {
        int hashSize = hash.ewg();
        int numSteps = additionalItems * hashSize;
        byte[] buffer = new byte[numSteps];
        for (int ign = 0; ign < additionalItems; ++ign)
        {
            numSteps -= hashSize;
            HashInto(hash, seed, buffer, numSteps);
            IncrementBytes(seed, 1);
        }
        return new BigNumber(1, buffer);
    }
    /// <summary>
    /// Adds add to the array read as a big-endian number, carrying leftwards: {0x00, 0xFF} plus 1
    /// becomes {0x01, 0x00}. A carry out of the first byte is dropped, so {0xFF, 0xFF} plus 1 wraps
    /// to {0x00, 0x00}.
    /// </summary>
    private static void IncrementBytes(byte[] bytes, int add)
    {
        int pos = bytes.Length;
        while (add > 0 && (pos -= 1) >= 0)
        {
            add += bytes[pos];
            bytes[pos] = (byte)add;
            add >>= 8;
        }
    }
    public sealed partial class ProbeResult
    {
        /// <summary>
        /// Set only in the private constructor; the code above gets instances through zam and zan.
        /// </summary>
        private readonly bool provablyComposite;
        private readonly BigNumber factor;
        private ProbeResult(bool provablyComposite, BigNumber factor)
        {
            this.provablyComposite = provablyComposite;
            this.factor = factor;
        }
    }
    public sealed partial class PrimeResult
    {
        private readonly BigNumber prime;
        /// <summary>
        /// Keeps the array reference passed in; this constructor makes no copy.
        /// </summary>
        private readonly byte[] primeSeed;
        private readonly int primeGenCounter;
        internal PrimeResult(BigNumber prime, byte[] primeSeed, int primeGenCounter)
        {
            this.prime = prime;
            this.primeSeed = primeSeed;
            this.primeGenCounter = primeGenCounter;
        }
    }
}
