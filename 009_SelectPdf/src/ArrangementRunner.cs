/*
 * Advances EntropySource once per entry that ChannelInfo.Count() reports, re-reading the count on
 * each loop. It does nothing when the count is zero.
 */
using System;
using System.Linq;

internal sealed class ArrangementRunner : ArrangementBase
{
    public override void Execute()
    {
        for (int i = 0; i < ChannelInfo.Count(); i++)
        {
            EntropySource.Advance();
        }
    }
}
