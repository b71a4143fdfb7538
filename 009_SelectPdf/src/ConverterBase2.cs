#region abstract class ConverterBase2
/// <summary>
/// Base class of the value converters, with the registries of readers and writers.
/// </summary>
internal abstract class ConverterBase2
{
    #region Member variable declaration
    /// <summary>
    /// Fixed at construction from the first and last bytes; Matches consults it for each byte.
    /// </summary>
    private readonly CharRange _range;
    private static KeyedItemList _readRegistry;
    private static KeyedItemList _writeRegistry;
    #endregion

    public abstract object Read(ValueReader2 reader);

    #region Constructors and Destructors
    /// <summary>
    /// Runs once, before the first instance is created or any static member is used, so
    /// GetReadRegistry and GetWriteRegistry never see the fields unset.
    /// </summary>
    static ConverterBase2()
    {
        RegisterReaders();
        RegisterWriters();
    }

    public ConverterBase2(byte first, byte last)
    {
        _range = new CharRange(first, last);
    }
    #endregion

    #region Public methods
    public static KeyedItemList GetReadRegistry()
    {
        return _readRegistry;
    }

    public static KeyedItemList GetWriteRegistry()
    {
        return _writeRegistry;
    }

    public bool Matches(byte value)
    {
        return _range.hul(value);
    }
    #endregion

    #region Private methods
    private static void SetReadRegistry(KeyedItemList registry)
    {
        _readRegistry = registry;
    }

    private static void SetWriteRegistry(KeyedItemList registry)
    {
        _writeRegistry = registry;
    }

    /// <summary>
    /// Replaces the read registry with a new list holding these six converters, added in this
    /// order.
    /// </summary>
    private static void RegisterReaders()
    {
        SetReadRegistry(new KeyedItemList());
        GetReadRegistry().Add(new SByteReader());
        GetReadRegistry().Add(new CompressedShortReader());
        GetReadRegistry().Add(new ShortValueReader2());
        GetReadRegistry().Add(new ShortValueReader());
        GetReadRegistry().Add(new BigEndianInt32Reader());
        GetReadRegistry().Add(new NumberDecoder());
    }

    /// <summary>
    /// The write registry gets its own new instances in a different order, and includes
    /// RationalReader but not BigEndianInt32Reader or NumberDecoder.
    /// </summary>
    private static void RegisterWriters()
    {
        SetWriteRegistry(new KeyedItemList());
        GetWriteRegistry().Add(new ShortValueReader());
        GetWriteRegistry().Add(new SByteReader());
        GetWriteRegistry().Add(new CompressedShortReader());
        GetWriteRegistry().Add(new ShortValueReader2());
        GetWriteRegistry().Add(new RationalReader());
    }
    #endregion
}
#endregion
