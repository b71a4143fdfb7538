/// <summary>
/// Canvas for table layout that keeps a row state, built from the node or passed in whole, and
/// checks it before each Open. When that check fails, opening throws CryptoException4 about the
/// maximum rowspan depth being lower than the maximum cell depth.
/// </summary>
internal sealed class SessionCipher : Canvas
{
    private readonly deb.ded rowState;
    public SessionCipher(AttributeNode node, LayoutFrame frame, Context context)
        : base(node, frame, context)
    {
        rowState = new deb.ded(node);
    }

    public SessionCipher(deb.ded state, Context context)
        : base(state.lqq(), state.zof(), context)
    {
        rowState = state;
    }

    public override Canvas Open(ObjectFactory factory, float[] widths, deb table, bool last)
    {
        EnsureRowspanDepth();
        return base.Open(factory, widths, table, last);
    }

    private void EnsureRowspanDepth()
    {
        SessionCipher self = this;
        if (!self.rowState.fwf()) {
            throw new CryptoException4("Table was terminted due to the maximum rowspan depth " + "being lower than the maximum cell depth.");
        }
    }
}
