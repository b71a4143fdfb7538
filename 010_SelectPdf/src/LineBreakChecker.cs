/// <summary>
/// Allows a break after item idx if it is the last item or either neighbour fails nhz; otherwise it
/// needs a space or control code, a hyphen, U+2010, U+2002 to U+200B, or abv.klc or kld on the next
/// item, and abv.klb must not hold for idx.
/// </summary>
internal sealed class LineBreakChecker : IAccessChecker
{
  public bool IsAllowed(TextSpanList iterator, int idx)
  {
    if (iterator.GetCount() - 1 == idx) return true;
    Bit iteem = iterator.GetPart(idx);
    if (!iteem.nhz()) return true;
    int chr = iteem.nia();
    var nextItem = iterator.GetPart(idx + 1);

    if (!nextItem.nhz()) return true;

    bool breaks, neg;

    breaks = abv.klc(nextItem);
    neg = abv.kld(nextItem);

    return ((chr <= 32 || chr == '-' || chr == '\u2010' || chr >= '\u2002' && chr <= '\u200B') | breaks | neg) && !abv.klb(iteem);
  }
}
