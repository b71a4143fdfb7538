/// <summary>
/// Abstract base that wraps an IPaint and passes it to ForwardingWrapper, keeping its own reference
/// so that Width, Height and the node lookup forward to it. Subclasses supply Blit and Copy. A
/// static table of decoded strings is shared by all instances.
/// </summary>
internal abstract class ContextBase : ForwardingWrapper, ISurface, IDimensional, IVector
{
    internal IPaint wrapped;

    /// <summary>
    /// Built once for the type. GetLookupTable returns these same arrays, so a caller that changes
    /// an entry changes it for every user.
    /// </summary>
    private static readonly string[][] lookupTable = new string[][]
    {
        new string[]
        {
            StringResolver.Decode(-75527511),
            StringResolver.Decode(-75527493),
            StringResolver.Decode(-75527606),
            StringResolver.Decode(-75527226),
        },
        new string[] { StringResolver.Decode(-75527201), StringResolver.Decode(-75527493), StringResolver.Decode(-75527211), StringResolver.Decode(-75527226) },
    };

    internal ContextBase(IPaint paint)
        : base(paint)
    {
        this.wrapped = paint;
    }

    public virtual int Width()
    {
        return wrapped.Width();
    }

    public virtual int Height()
    {
        return wrapped.Height();
    }

    public abstract PixelFormat2 Blit(
        int x,
        int y,
        int level,
        QuadNode node,
        PixelFormat2 format
    );

    public abstract PixelFormat2 Copy(
        int x,
        int y,
        int level,
        QuadNode node,
        PixelFormat2 format
    );

    public static string[][] GetLookupTable()
    {
        return lookupTable;
    }

    public override QuadNode __n62a53631becc854618dcda35(int x, int y)
    {
        // The cast throws InvalidCastException if the wrapped paint does not implement
        // IDimensional.
        return ((IDimensional)wrapped).__n62a53631becc854618dcda35(x, y);
    }
}
