/*
 * Maps a fixed set of strings to replacement strings and passes every other string through
 * unchanged. The constructor fills the table once with decoded key and value pairs, many of which
 * share the same replacement. Resolve is the only reader, and the table is never changed after
 * construction.
 */
using System.Collections.Generic;

internal sealed class ReplacementMap
{
    /// <summary>
    /// Filled with indexer assignment rather than Add, so a repeated key would silently overwrite
    /// the earlier entry instead of throwing.
    /// </summary>
    private readonly Dictionary<string, string> dicUnitModification = new Dictionary<string, string>();
    internal ReplacementMap()
    {
        dicUnitModification[StringResolver.Decode(-75933012)] = StringResolver.Decode(-75933109);
        dicUnitModification[StringResolver.Decode(-75933119)] = StringResolver.Decode(-75933079);
        dicUnitModification[StringResolver.Decode(-75933081)] = StringResolver.Decode(-75933109);
        dicUnitModification[StringResolver.Decode(-75933182)] = StringResolver.Decode(-75933109);
        dicUnitModification[StringResolver.Decode(-75933143)] = StringResolver.Decode(-75933109);
        dicUnitModification[StringResolver.Decode(-75933132)] = StringResolver.Decode(-75933109);
        dicUnitModification[StringResolver.Decode(-75932720)] = StringResolver.Decode(-75933109);
        dicUnitModification[StringResolver.Decode(-75932676)] = StringResolver.Decode(-75933109);
        dicUnitModification[StringResolver.Decode(-75932776)] = StringResolver.Decode(-75933109);
        dicUnitModification[StringResolver.Decode(-75932764)] = StringResolver.Decode(-75933079);
        dicUnitModification[StringResolver.Decode(-75932852)] = StringResolver.Decode(-75933079);
        dicUnitModification[StringResolver.Decode(-75932823)] = StringResolver.Decode(-75933079);
        dicUnitModification[StringResolver.Decode(-75932918)] = StringResolver.Decode(-75933109);
        dicUnitModification[StringResolver.Decode(-75932898)] = StringResolver.Decode(-75933109);
        dicUnitModification[StringResolver.Decode(-75932893)] = StringResolver.Decode(-75933109);
        dicUnitModification[StringResolver.Decode(-75932876)] = StringResolver.Decode(-75933109);
        dicUnitModification[StringResolver.Decode(-75933479)] = StringResolver.Decode(-75933470);
    }

    /// <summary>
    /// Lookup uses the default string comparer, so it is exact and case-sensitive. A null argument
    /// makes TryGetValue throw ArgumentNullException.
    /// </summary>
    internal string Resolve(string value)
    {
        string result;
        if (this.dicUnitModification.TryGetValue(value, out result))
        {
            return result;
        }
        // Unknown strings come back as the same instance that was passed in.
        return value;

    }

}
