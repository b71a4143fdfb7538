/// <summary>
/// Builds a fixed set of ObjectIdentifier values shaped as a tree. Some are derived from a parent
/// with Child, and others combine an earlier identifier with a suffix through +. Static fields
/// initialize in textual order, and each field reads only fields declared above it. Reordering the
/// fields would therefore make a derived key read a parent that is still null. Three separate bases
/// (RootKey, ExtendedRootKey and LegacyRootKey) anchor the three branches.
/// </summary>
internal sealed class WellKnownKeys
{
    internal static readonly ObjectIdentifier RootKey = new ObjectIdentifier(StringResolver.Decode(-75933746));
    internal static readonly ObjectIdentifier BaseKey = RootKey.Child(StringResolver.Decode(-75684751));
    internal static readonly ObjectIdentifier PrimaryKey = BaseKey.Child(StringResolver.Decode(-75684756));
    internal static readonly ObjectIdentifier SecondaryKey = BaseKey.Child(StringResolver.Decode(-75684751));
    internal static readonly ObjectIdentifier TertiaryKey = BaseKey.Child(StringResolver.Decode(-75684838));
    internal static readonly ObjectIdentifier ExtendedRootKey = new ObjectIdentifier(RootKey + StringResolver.Decode(-75933737));
    internal static readonly ObjectIdentifier ExtendedKey = new ObjectIdentifier(ExtendedRootKey + StringResolver.Decode(-75933716));
    internal static readonly ObjectIdentifier AlternateRootKey = new ObjectIdentifier(ExtendedRootKey + StringResolver.Decode(-75933737));
    internal static readonly ObjectIdentifier ExtendedAltKey = new ObjectIdentifier(ExtendedRootKey + StringResolver.Decode(-75933723));
    internal static readonly ObjectIdentifier LegacyRootKey = new ObjectIdentifier(StringResolver.Decode(-75933710));
    internal static readonly ObjectIdentifier LegacyKey = new ObjectIdentifier(LegacyRootKey + StringResolver.Decode(-75933811));
    internal static readonly ObjectIdentifier LegacyBaseKey = new ObjectIdentifier(LegacyRootKey + StringResolver.Decode(-75933800));
    internal static readonly ObjectIdentifier LegacyExtendedKey = new ObjectIdentifier(LegacyBaseKey + StringResolver.Decode(-75933716));
}
