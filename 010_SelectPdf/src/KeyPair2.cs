/*
 * Pairs two endpoints after checking that neither is null and that their hjp() values compare
 * equal.
 */
using System;

/// <summary>
/// Two endpoints that share the same parameters
/// </summary>
internal sealed class KeyPair2 : CipherParameter
{
    private readonly Endpoint first;
    private readonly Endpoint second;

    public KeyPair2(Endpoint first, Endpoint second)
    {
        if (first == null)
            throw new ArgumentNullException(StringTable.qdu(-1703177879));
        if (second == null)
            throw new ArgumentNullException(StringTable.qdu(-1703177882));
        // The check uses Equals on the hjp() values, so two distinct objects with equal values are
        // accepted.
        if (!first.hjp().Equals(second.hjp()))
            throw new ArgumentException(StringTable.qdu(-1703177869));
        this.first = first;
        this.second = second;
    }

    public Endpoint GetFirst()
    {
        return first;
    }

    public Endpoint GetSecond()
    {
        return second;
    }
}
