/// <summary>
/// Records which of four edges (top, left, bottom and right) were named by the ba values passed to
/// a constructor or to SetEdges.
/// </summary>
internal sealed class EdgeFlags
{
    private bool top;
    private bool left;
    private bool bottom;
    private bool right;

    public EdgeFlags(ba a)
    {
        SetEdges(new ba[] { a });
    }

    public EdgeFlags(ba a, ba c)
    {
        SetEdges(new ba[] { a, c });
    }

    public EdgeFlags(ba a, ba c, ba e, ba i)
    {
        SetEdges(new ba[] { a, c, e, i });
    }

    internal bool HasTop()
    {
        return top;
    }

    internal bool HasLeft()
    {
        return left;
    }

    internal bool HasBottom()
    {
        return bottom;
    }

    internal bool HasRight()
    {
        return right;
    }

    public void SetEdges(ba[] a)
    {
        // Flags are only ever set and never cleared, so repeated SetEdges calls add to earlier
        // ones. Duplicate values change nothing, and values other than the four edges are skipped.
        foreach (ba elem in a)
        {
            switch (elem)
            {
                default:
                    continue;
                case ba.Top:
                    this.top = true;
                    continue;
                case ba.Left:
                    this.left = true;
                    continue;
                case ba.Bottom:
                    this.bottom = true;
                    continue;
                case ba.Right:
                    this.right = true;
                    continue;
            }
        }
    }
}
