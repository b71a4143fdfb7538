/// <summary>
/// Holds a set of object identifiers built once from decoded strings; six of them extend BaseName's
/// text with a decoded suffix.
/// </summary>
internal abstract class ErrorMessages
{
    public static readonly ObjectIdentifier BaseName;
    public static readonly ObjectIdentifier AltName;
    public static readonly ObjectIdentifier BaseNameVariant;
    public static readonly ObjectIdentifier BaseNameSuffixed;
    public static readonly ObjectIdentifier BaseNameTagged;
    public static readonly ObjectIdentifier BaseNameDecorated;
    public static readonly ObjectIdentifier BaseNameSpecial;
    public static readonly ObjectIdentifier BaseNameAlternate;
    static ErrorMessages()
    {
        // BaseName must be set first, because every identifier below except AltName appends a
        // suffix to BaseName.ToString(). The constructor body runs in order, so the ?. never sees
        // null here.
        BaseName = new ObjectIdentifier(StringResolver.Decode(-75587254));
        AltName = new ObjectIdentifier(StringResolver.Decode(-75934400));
        BaseNameVariant = new ObjectIdentifier(BaseName?.ToString() + StringResolver.Decode(-75933716));
        BaseNameSuffixed = new ObjectIdentifier(BaseName?.ToString() + StringResolver.Decode(-75933737));
        BaseNameTagged = new ObjectIdentifier(BaseName?.ToString() + StringResolver.Decode(-75933723));
        BaseNameDecorated = new ObjectIdentifier(BaseName?.ToString() + StringResolver.Decode(-75934353));
        BaseNameSpecial = new ObjectIdentifier(BaseName?.ToString() + StringResolver.Decode(-75934364));
        BaseNameAlternate = new ObjectIdentifier(BaseName?.ToString() + StringResolver.Decode(-75934339));
    }
}
