/*
 * Key that passes two BigIntegers and true to the DualKeyPair base and holds six more. All six are
 * checked by Validate before any field is assigned, so a failed check throws before the fields are
 * set.
 */
using System;

internal sealed class CompositeKey : DualKeyPair
{
    private BigInteger keyOne;
    private BigInteger keyTwo;
    private BigInteger keyThree;
    private BigInteger keyFour;
    private BigInteger keyFive;
    private BigInteger keySix;
    internal CompositeKey(BigInteger first, BigInteger one, BigInteger second, BigInteger two, BigInteger three, BigInteger four, BigInteger five, BigInteger six) : base(true, first, second)
    {
        Validate(one);
        Validate(two);
        Validate(three);
        Validate(four);
        Validate(five);
        Validate(six);
        keyOne = one;
        keyTwo = two;
        keyThree = three;
        keyFour = four;
        keyFive = five;
        keySix = six;
    }

    internal BigInteger KeyOne()
    {
        return keyOne;
    }

    internal BigInteger KeyTwo()
    {
        return keyTwo;
    }

    internal BigInteger KeyThree()
    {
        return keyThree;
    }

    internal BigInteger KeyFour()
    {
        return keyFour;
    }

    internal BigInteger KeyFive()
    {
        return keyFive;
    }

    internal BigInteger KeySix()
    {
        return keySix;
    }

    public override bool Equals(object obj)
    {
        if (obj == this)
        {
            return true;
        }
        CompositeKey other = obj as CompositeKey;
        // Returns true at once for the same reference. Otherwise it requires another CompositeKey
        // with all eight values equal, so a plain DualKeyPair never matches.
        return other != null && other.KeyFour().Equals(keyFour) && other.KeyFive().Equals(keyFive) && other.GetSecond().Equals(GetSecond()) && other.GetFirst().Equals(GetFirst()) && other.KeyTwo().Equals(keyTwo) && other.KeyThree().Equals(keyThree) && other.KeyOne().Equals(keyOne) && other.KeySix().Equals(keySix);
    }

    public override int GetHashCode()
    {
        // XOR of all eight hashes keeps equal keys hashing equally; because XOR ignores order,
        // swapping two values leaves the hash unchanged.
        return KeyFour().GetHashCode() ^ KeyFive().GetHashCode() ^ GetSecond().GetHashCode() ^ GetFirst().GetHashCode() ^ KeyTwo().GetHashCode() ^ KeyThree().GetHashCode() ^ KeyOne().GetHashCode() ^ KeySix().GetHashCode();
    }

    /// <summary>
    /// Rejects null with ArgumentNullException, and any value whose aqst() is zero or negative with
    /// ArgumentException.
    /// </summary>
    private static void Validate(BigInteger value)
    {
        if (value == null)
        {
            throw new ArgumentNullException("p");
        }
        if (value.aqst() <= 0)
        {
            throw new ArgumentException("Invalid shading function: number of input values must be larger than 0.");
        }
    }
}
