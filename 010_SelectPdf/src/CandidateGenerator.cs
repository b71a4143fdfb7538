/*
 * Produces random numbers below a limit by rejection. Open stores the limit and the random source,
 * and Current keeps drawing numbers of the limit's bit length until one passes both checks.
 */
using System;

internal sealed class CandidateGenerator : IStreamState
{
    private BigNumber limit;

    private RandomSource2 random;

    public bool IsOpen
    {
        get
        {
            return false;
        }
    }

    public void Open(BigNumber limit, RandomSource2 random)
    {
        this.limit = limit;
        this.random = random;
    }

    public void Open(BigNumber limit, BigNumber other, byte[] data)
    {
        // Only the two-argument Open is supported; this form always throws.
        throw new InvalidOperationException(StringTable.qdu(-1703181653));
    }

    public BigNumber Current()
    {
        int bitLength = this.limit.jjl();
        BigNumber candidate;
        while (true)
        {
            // A draw is kept only if jjw() is at least 1 and jjn(limit) is negative. Otherwise it
            // is discarded and another is drawn, so the loop ends only on a passing draw.
            candidate = new BigNumber(bitLength, this.random);
            if (candidate.jjw() >= 1)
            {
                if (candidate.jjn(this.limit) < 0)
                {
                    break;
                }
            }
        }
        return candidate;
    }
}
