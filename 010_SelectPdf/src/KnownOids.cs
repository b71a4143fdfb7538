/*
 * Builds a fixed tree of object identifiers when the type loads: a root, then branches under it,
 * plus one separate identifier. Static fields initialize in textual order, so each parent exists
 * before the branches that use it.
 */
using System.Configuration.Provider;
using System.Text;

/// <summary>
/// Provides static objects for known identifiers.
/// </summary>
internal abstract class KnownOids
{
    public static readonly ObjectIdentifier2 RootOid = new ObjectIdentifier2(StringTable.GetString(-1703260689));

    public static readonly ObjectIdentifier2 IsoMember = RootOid.Branch(StringTable.GetString(-1703263750));

    public static readonly ObjectIdentifier2 Identified = IsoMember.Branch(StringTable.GetString(-1703263431));

    /// <summary>
    /// Uses the same string-table arc as Identified, so this identifier repeats that arc one level
    /// deeper.
    /// </summary>
    public static readonly ObjectIdentifier2 HashAlgorithm = Identified.Branch(StringTable.GetString(-1703263431));

    public static readonly ObjectIdentifier2 SignatureAlgorithm = Identified.Branch(StringTable.GetString(-1703263511));

    public static readonly ObjectIdentifier2 EncryptionAlgorithm = Identified.Branch(StringTable.GetString(-1703263615));

    public static readonly ObjectIdentifier2 Signature = Identified.Branch(StringTable.GetString(-1703263591));

    public static readonly ObjectIdentifier2 OtherOid = new ObjectIdentifier2(StringTable.GetString(-1703262691));
}
