public abstract class BaseTargetResolver : dua
{
    private CloneableNode owner;

    protected BaseTargetResolver(CloneableNode a) : base()
    {
        owner = a;
    }

    protected BaseTargetResolver(Pen2 a, CloneableNode c) : base(a)
    {
        owner = c;
    }

    public CloneableNode Owner()
    {
        return owner;
    }

    public void Owner(CloneableNode a)
    {
        owner = a;
    }

    protected override Pen2 ResolveTarget()
    {
        if (owner == null && airg() == null)
            return ColorBrushCache2.BlackBrush();
        return airg();
    }
}
