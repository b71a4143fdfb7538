/*
 * Value object holding two BigInteger values alongside the base flag, with equality over all
 * three.
 */
using System;

class DualKeyPair : FlaggedKey
{
    private BigInteger first;
    private BigInteger second;

    internal DualKeyPair(bool flag, BigInteger first, BigInteger second) : base(flag)
    {
        this.first = first;
        this.second = second;
    }

    internal BigInteger GetFirst()
    {
        return first;
    }

    internal BigInteger GetSecond()
    {
        return second;
    }

    public override bool Equals(object obj)
    {
        DualKeyPair other = obj as DualKeyPair;
        if (other == null)
        {
            return false;
        }
        // The as-cast lets a subclass instance compare equal to a DualKeyPair with the same flag
        // and values.
        return other.GetFlag() == GetFlag() && other.GetFirst().Equals(first) && other.GetSecond().Equals(second);
    }

    public override int GetHashCode()
    {
        // XOR is symmetric, so swapping first and second keeps the hash even though Equals tells
        // the two apart.
        return first.GetHashCode() ^ second.GetHashCode() ^ GetFlag().GetHashCode();
    }
}
