/// <summary>
/// Abstract matcher that finds which candidate pattern applies at a TextSpanList's cursor.
/// FindMatch takes the part at Cursor and tries each candidate from fgw in order. It accepts the
/// first one whose fgx end is not -1, whose parts stepped by ftg from that end satisfy
/// HasLowerBound for GetMinimum steps, and whose parts from Cursor, stepped by fti, satisfy Covers
/// for GetMaximum steps. It then narrows the list to Start = Cursor and End = end + 1. It returns
/// null when Cursor has reached End or nothing matches.
/// </summary>
internal abstract class FinderBase : ITableItem
{
    public override ColumnBuilderBase FindMatch(TextSpanList index)
    {
        if (index.Cursor >= index.End)
        {
            return null;
        }

        Bit bit = index.GetPart(index.Cursor);
        foreach (ColumnBuilderBase item in fgw(bit.nhw()))
        {
            int end = fgx(index, item);
            if (end == -1 || (!MatchesAt(index, item, end) || !MatchesFromStart(index, item)))
            {
                continue;
            }

            index.Start = index.Cursor;
            index.End = end + 1;
            return item;
        }

        return null;
    }

    protected internal virtual bool MatchesAt(TextSpanList cseq, ColumnBuilderBase pattern, int offset)
    {
        CacheBase.MatchContext context = new CacheBase.MatchContext();
        context.kbu = cseq;
        context.kbw = offset;
        int matched = 0;
        while (matched < pattern.GetMinimum())
        {
            context.ftg(fgt, fgu);
            if (context.kbv == null || !pattern.HasLowerBound(context.kbv.nhw(), matched))
            {
                break;
            }

            matched++;
        }

        return matched == pattern.GetMinimum();
    }

    protected internal virtual bool MatchesFromStart(TextSpanList cseq, ColumnBuilderBase pattern)
    {
        CacheBase.MatchContext context = new CacheBase.MatchContext();
        context.kbu = cseq;
        context.kbw = cseq.Cursor;
        int matched = 0;
        while (matched < pattern.GetMaximum())
        {
            context.fti(fgt, fgu);
            if (context.kbv == null || !pattern.Covers(context.kbv.nhw(), matched))
            {
                break;
            }

            matched++;
        }

        return matched == pattern.GetMaximum();
    }
}
