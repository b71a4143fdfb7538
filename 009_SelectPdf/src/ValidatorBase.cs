/*
 * Keeps two shared, ordered registries of value readers and a per-instance byte range that
 * subclasses check values against. The static constructor fills the primary registry and then the
 * secondary one, so both are complete before any member or subclass is first used. The setters are
 * private, so after that only the list contents can change, not which lists are returned.
 * Subclasses supply Evaluate and pass the range bounds to the base constructor.
 */
using System.Runtime.CompilerServices;

internal abstract class ValidatorBase
{
    public abstract object Evaluate(ResolvedObject value);

    static ValidatorBase()
    {
        RegisterPrimaryEntries();
        RegisterSecondaryEntries();
    }

    public ValidatorBase(byte minimum, byte maximum)
    {
        dimensions = new Dimensions(minimum, maximum);
    }

    public static ScriptEntryList GetPrimaryRegistry()
    {
        return primaryRegistry;
    }

    private static void SetPrimaryRegistry(ScriptEntryList registry)
    {
        primaryRegistry = registry;
    }

    public static ScriptEntryList GetSecondaryRegistry()
    {
        return secondaryRegistry;
    }

    private static void SetSecondaryRegistry(ScriptEntryList registry)
    {
        secondaryRegistry = registry;
    }

    /// <summary>
    /// The order of Add calls sets each entry's position in the list.
    /// </summary>
    private static void RegisterPrimaryEntries()
    {
        SetPrimaryRegistry(new ScriptEntryList());
        GetPrimaryRegistry().Add(new SignedByteConverter());
        GetPrimaryRegistry().Add(new ExtendedMarker());
        GetPrimaryRegistry().Add(new ShortNumberDecoder());
        GetPrimaryRegistry().Add(new Int16Reader());
        GetPrimaryRegistry().Add(new Int32Reader());
        GetPrimaryRegistry().Add(new NumberDecoder2());
    }

    /// <summary>
    /// Reuses most primary reader types but in a different order, starting with Int16Reader, and
    /// adds RatioReader in place of Int32Reader and NumberDecoder2.
    /// </summary>
    private static void RegisterSecondaryEntries()
    {
        SetSecondaryRegistry(new ScriptEntryList());
        GetSecondaryRegistry().Add(new Int16Reader());
        GetSecondaryRegistry().Add(new SignedByteConverter());
        GetSecondaryRegistry().Add(new ExtendedMarker());
        GetSecondaryRegistry().Add(new ShortNumberDecoder());
        GetSecondaryRegistry().Add(new RatioReader());
    }

    /// <summary>
    /// Delegates to the range stored at construction, so the result depends only on the minimum and
    /// maximum given then.
    /// </summary>
    public bool HasBit(byte value)
    {
        return this.dimensions.FitsWithin(value);
    }

    private readonly Dimensions dimensions;

    private static ScriptEntryList primaryRegistry;

    private static ScriptEntryList secondaryRegistry;
}
