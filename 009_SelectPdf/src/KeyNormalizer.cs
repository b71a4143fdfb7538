/*
 * Builds, once in the static constructor, a table from normalized names to canonical names, and
 * answers lookups against it. Both sides of every lookup pass through NormalizeKey, which removes
 * one decoded substring and lowercases, so a match ignores case and that substring. TryResolve
 * first asks FontRegistry for a family name, tries an exact hit in the table, then falls back to
 * two substring tests that each yield a fixed canonical entry.
 */
using System.Collections.Generic;

internal static class KeyNormalizer
{
    /// <summary>
    /// Keyed by NormalizeKey output; the dictionary uses the default ordinal, case-sensitive string
    /// comparer, so case folding depends entirely on that normalization.
    /// </summary>
    private static readonly Dictionary<string, string> map = [];
    /// <summary>
    /// Runs once before the class is first used; every registration writes through the indexer, so
    /// when two names share a normalized form the later one wins rather than throwing.
    /// </summary>
    static KeyNormalizer()
    {
        // Each decoded name is stored under its own normalized form and maps back to itself as
        // written.
        AddKey(StringResolver.Decode(-75942980));
        AddKey(StringResolver.Decode(-75943101));
        AddKey(StringResolver.Decode(-75943085));
        AddKey(StringResolver.Decode(-75943060));
        AddKey(StringResolver.Decode(-75943047));
        AddKey(StringResolver.Decode(-75943159));
        AddKey(StringResolver.Decode(-75943141));
        AddKey(StringResolver.Decode(-75943126));
        AddKey(StringResolver.Decode(-75943132));
        AddKey(StringResolver.Decode(-75943117));
        AddKey(StringResolver.Decode(-75943743));
        AddKey(StringResolver.Decode(-75943722));
        AddKey(StringResolver.Decode(-75943707));
        AddKey(StringResolver.Decode(-75598577));
        AddKey(StringResolver.Decode(-75943806));
        AddKey(StringResolver.Decode(-75943791));
        AddKey(StringResolver.Decode(-75602387));
        AddKey(StringResolver.Decode(-75943769));
        AddKey(StringResolver.Decode(-75943869));
        AddKey(StringResolver.Decode(-75943826));
        AddKey(StringResolver.Decode(-75943813));
        AddKey(StringResolver.Decode(-75943925));
        AddKey(StringResolver.Decode(-75943931));
        AddKey(StringResolver.Decode(-75943894));
        AddKey(StringResolver.Decode(-75943877));
        AddKey(StringResolver.Decode(-75943883));
        AddKey(StringResolver.Decode(-75943472));
        AddKey(StringResolver.Decode(-75943456));
        AddKey(StringResolver.Decode(-75943538));
        AddKey(StringResolver.Decode(-75943536));
        AddKey(StringResolver.Decode(-75943498));
        AddKey(StringResolver.Decode(-75943586));
        AddKey(StringResolver.Decode(-75943583));
        AddKey(StringResolver.Decode(-75943670));
        AddKey(StringResolver.Decode(-75943649));
        AddKey(StringResolver.Decode(-75943643));
        AddKey(StringResolver.Decode(-75943628));
        AddKey(StringResolver.Decode(-75944232));
        AddKey(StringResolver.Decode(-75944209));
        AddKey(StringResolver.Decode(-75519319));
        AddKey(StringResolver.Decode(-75944207));
        AddKey(StringResolver.Decode(-75944315));
        AddKey(StringResolver.Decode(-75944297));
        AddKey(StringResolver.Decode(-75944264));
        AddKey(StringResolver.Decode(-75602313));
        AddKey(StringResolver.Decode(-75944375));
        AddKey(StringResolver.Decode(-75944356));
        AddKey(StringResolver.Decode(-75944338));
        AddKey(StringResolver.Decode(-75944322));
        AddKey(StringResolver.Decode(-75944441));
        AddKey(StringResolver.Decode(-75944431));
        AddKey(StringResolver.Decode(-75944413));
        AddKey(StringResolver.Decode(-75944387));
        AddKey(StringResolver.Decode(-75943998));
        AddKey(StringResolver.Decode(-75943978));
        AddKey(StringResolver.Decode(-75943967));
        AddKey(StringResolver.Decode(-75943946));
        AddKey(StringResolver.Decode(-75944059));
        AddKey(StringResolver.Decode(-75944028));
        AddKey(StringResolver.Decode(-75944122));
        AddKey(StringResolver.Decode(-75944109));
        AddKey(StringResolver.Decode(-75944096));
        AddKey(StringResolver.Decode(-75626585));
        AddKey(StringResolver.Decode(-75944080));
        AddKey(StringResolver.Decode(-75944189));
        AddKey(StringResolver.Decode(-75944174));
        AddKey(StringResolver.Decode(-75944146));
        AddKey(StringResolver.Decode(-75944138));
        AddKey(StringResolver.Decode(-75944764));
        AddKey(StringResolver.Decode(-75944736));
        AddKey(StringResolver.Decode(-75944821));
        AddKey(StringResolver.Decode(-75944802));
        AddKey(StringResolver.Decode(-75944773));
        AddKey(StringResolver.Decode(-75944885));
        AddKey(StringResolver.Decode(-75944892));
        AddKey(StringResolver.Decode(-75944873));
        AddKey(StringResolver.Decode(-75944838));
        AddKey(StringResolver.Decode(-75944945));
        AddKey(StringResolver.Decode(-75944943));
        AddKey(StringResolver.Decode(-75944923));
        AddKey(StringResolver.Decode(-75944503));
        AddKey(StringResolver.Decode(-75944495));
        AddKey(StringResolver.Decode(-75944480));
        AddKey(StringResolver.Decode(-75944460));
        AddKey(StringResolver.Decode(-75944576));
        AddKey(StringResolver.Decode(-75944529));
        AddKey(StringResolver.Decode(-75944632));
        AddKey(StringResolver.Decode(-75944594));
        AddKey(StringResolver.Decode(-75944587));
        AddKey(StringResolver.Decode(-75944683));
        AddKey(StringResolver.Decode(-75944655));
        AddKey(StringResolver.Decode(-75945274));
        AddKey(StringResolver.Decode(-75945239));
        AddKey(StringResolver.Decode(-75945232));
        AddKey(StringResolver.Decode(-75945319));
        AddKey(StringResolver.Decode(-75945304));
        AddKey(StringResolver.Decode(-75945286));
        AddKey(StringResolver.Decode(-75945394));
        AddKey(StringResolver.Decode(-75945385));
        AddKey(StringResolver.Decode(-75945375));
        AddKey(StringResolver.Decode(-75945348));
        AddKey(StringResolver.Decode(-75945469));
        AddKey(StringResolver.Decode(-75945428));
        AddKey(StringResolver.Decode(-75945018));
        AddKey(StringResolver.Decode(-75944979));
        AddKey(StringResolver.Decode(-75945082));
        AddKey(StringResolver.Decode(-75945070));
        AddKey(StringResolver.Decode(-75945034));
        AddKey(StringResolver.Decode(-75945125));
        AddKey(StringResolver.Decode(-75945107));
        AddKey(StringResolver.Decode(-75945101));
        AddKey(StringResolver.Decode(-75945201));
        AddKey(StringResolver.Decode(-75945186));
        AddKey(StringResolver.Decode(-75945174));
        AddKey(StringResolver.Decode(-75945179));
        AddKey(StringResolver.Decode(-75945789));
        AddKey(StringResolver.Decode(-75945776));
        AddKey(StringResolver.Decode(-75945733));
        AddKey(StringResolver.Decode(-75945856));
        AddKey(StringResolver.Decode(-75945814));
        AddKey(StringResolver.Decode(-75945817));
        AddKey(StringResolver.Decode(-75945905));
        AddKey(StringResolver.Decode(-75945904));
        AddKey(StringResolver.Decode(-75945883));
        AddKey(StringResolver.Decode(-75945984));
        AddKey(StringResolver.Decode(-75945962));
        AddKey(StringResolver.Decode(-75945946));
        AddKey(StringResolver.Decode(-75945935));
        AddKey(StringResolver.Decode(-75945535));
        AddKey(StringResolver.Decode(-75945520));
        AddKey(StringResolver.Decode(-75945502));
        AddKey(StringResolver.Decode(-75945476));
        AddKey(StringResolver.Decode(-75945585));
        AddKey(StringResolver.Decode(-75945583));
        AddKey(StringResolver.Decode(-75945537));
        AddKey(StringResolver.Decode(-75945656));
        AddKey(StringResolver.Decode(-75945660));
        AddKey(StringResolver.Decode(-75945643));
        AddKey(StringResolver.Decode(-75945607));
        AddKey(StringResolver.Decode(-75945722));
        AddKey(StringResolver.Decode(-75945705));
        AddKey(StringResolver.Decode(-75945692));
        AddKey(StringResolver.Decode(-75946291));
        AddKey(StringResolver.Decode(-75946258));
        AddKey(StringResolver.Decode(-75946244));
        AddKey(StringResolver.Decode(-75946343));
        AddKey(StringResolver.Decode(-75946334));
        AddKey(StringResolver.Decode(-75946317));
        AddKey(StringResolver.Decode(-75946419));
        AddKey(StringResolver.Decode(-75946413));
        AddKey(StringResolver.Decode(-75946393));
        AddKey(StringResolver.Decode(-75946384));
        AddKey(StringResolver.Decode(-75946494));
        AddKey(StringResolver.Decode(-75946462));
        AddKey(StringResolver.Decode(-75946433));
        AddKey(StringResolver.Decode(-75587781));
        AddKey(StringResolver.Decode(-75946033));
        AddKey(StringResolver.Decode(-75603752));
        AddKey(StringResolver.Decode(-75946023));
        AddKey(StringResolver.Decode(-75946003));
        AddKey(StringResolver.Decode(-75946000));
        AddKey(StringResolver.Decode(-75946108));
        AddKey(StringResolver.Decode(-75946067));
        AddKey(StringResolver.Decode(-75946049));
        AddKey(StringResolver.Decode(-75946173));
        AddKey(StringResolver.Decode(-75946159));
        AddKey(StringResolver.Decode(-75946131));
        AddKey(StringResolver.Decode(-75946121));
        AddKey(StringResolver.Decode(-75946215));
        AddKey(StringResolver.Decode(-75946199));
        AddKey(StringResolver.Decode(-75946183));
        AddKey(StringResolver.Decode(-75946806));
        AddKey(StringResolver.Decode(-75568194));
        AddKey(StringResolver.Decode(-75623461));
        AddKey(StringResolver.Decode(-75946791));
        AddKey(StringResolver.Decode(-75946772));
        AddKey(StringResolver.Decode(-75946763));
        AddKey(StringResolver.Decode(-75623477));
        AddKey(StringResolver.Decode(-75620656));
        AddKey(StringResolver.Decode(-75946850));
        AddKey(StringResolver.Decode(-75946844));
        AddKey(StringResolver.Decode(-75946929));
        AddKey(StringResolver.Decode(-75946927));
        AddKey(StringResolver.Decode(-75946882));
        AddKey(StringResolver.Decode(-75947007));
        AddKey(StringResolver.Decode(-75946989));
        AddKey(StringResolver.Decode(-75946975));
        AddKey(StringResolver.Decode(-75946552));
        AddKey(StringResolver.Decode(-75946532));
        AddKey(StringResolver.Decode(-75946513));
        AddKey(StringResolver.Decode(-75946613));
        AddKey(StringResolver.Decode(-75946596));
        AddKey(StringResolver.Decode(-75946566));
        AddKey(StringResolver.Decode(-75946575));
        AddKey(StringResolver.Decode(-75946682));
        AddKey(StringResolver.Decode(-75946665));
        AddKey(StringResolver.Decode(-75946625));
        AddKey(StringResolver.Decode(-75946746));
        AddKey(StringResolver.Decode(-75946736));
        AddKey(StringResolver.Decode(-75946720));
        AddKey(StringResolver.Decode(-75946701));
        AddKey(StringResolver.Decode(-75947303));
        AddKey(StringResolver.Decode(-75947295));
        AddKey(StringResolver.Decode(-75947380));
        AddKey(StringResolver.Decode(-75947361));
        AddKey(StringResolver.Decode(-75947358));
        AddKey(StringResolver.Decode(-75947331));
        AddKey(StringResolver.Decode(-75947443));
        AddKey(StringResolver.Decode(-75947431));
        AddKey(StringResolver.Decode(-75947409));
        AddKey(StringResolver.Decode(-75947397));
        AddKey(StringResolver.Decode(-75947515));
        AddKey(StringResolver.Decode(-75947482));
        AddKey(StringResolver.Decode(-75947471));
        AddKey(StringResolver.Decode(-75947042));
        AddKey(StringResolver.Decode(-75947036));
        AddKey(StringResolver.Decode(-75947022));
        AddKey(StringResolver.Decode(-75947129));
        AddKey(StringResolver.Decode(-75947093));
        AddKey(StringResolver.Decode(-75947074));
        AddKey(StringResolver.Decode(-75947188));
        AddKey(StringResolver.Decode(-75947181));
        AddKey(StringResolver.Decode(-75947164));
        AddKey(StringResolver.Decode(-75947145));
        AddKey(StringResolver.Decode(-75947233));
        AddKey(StringResolver.Decode(-75947229));
        AddKey(StringResolver.Decode(-75947211));
        AddKey(StringResolver.Decode(-75947815));
        AddKey(StringResolver.Decode(-75947805));
        AddKey(StringResolver.Decode(-75947780));
        AddKey(StringResolver.Decode(-75947889));
        AddKey(StringResolver.Decode(-75947880));
        AddKey(StringResolver.Decode(-75947884));
        AddKey(StringResolver.Decode(-75947844));
        AddKey(StringResolver.Decode(-75947938));
        AddKey(StringResolver.Decode(-75947925));
        AddKey(StringResolver.Decode(-75947931));
        AddKey(StringResolver.Decode(-75948021));
        AddKey(StringResolver.Decode(-75563962));
        AddKey(StringResolver.Decode(-75948006));
        AddKey(StringResolver.Decode(-75598736));
        AddKey(StringResolver.Decode(-75948012));
        AddKey(StringResolver.Decode(-75947999));
        AddKey(StringResolver.Decode(-75947576));
        AddKey(StringResolver.Decode(-75947560));
        AddKey(StringResolver.Decode(-75947546));
        AddKey(StringResolver.Decode(-75947621));
        AddKey(StringResolver.Decode(-75753657));
        AddKey(StringResolver.Decode(-75947603));
        AddKey(StringResolver.Decode(-75947702));
        AddKey(StringResolver.Decode(-75947687));
        AddKey(StringResolver.Decode(-75947691));
        AddKey(StringResolver.Decode(-75947653));
        AddKey(StringResolver.Decode(-75947767));
        AddKey(StringResolver.Decode(-75947746));
        AddKey(StringResolver.Decode(-75947736));
        AddKey(StringResolver.Decode(-75947719));
        AddKey(StringResolver.Decode(-75899188));
        AddKey(StringResolver.Decode(-75899170));
        AddKey(StringResolver.Decode(-75899179));
        AddKey(StringResolver.Decode(-75899161));
        AddKey(StringResolver.Decode(-75899152));
        AddKey(StringResolver.Decode(-75899259));
        AddKey(StringResolver.Decode(-75899241));
        AddKey(StringResolver.Decode(-75899207));
        AddKey(StringResolver.Decode(-75899318));
        AddKey(StringResolver.Decode(-75518607));
        AddKey(StringResolver.Decode(-75899323));
        AddKey(StringResolver.Decode(-75899285));
        AddKey(StringResolver.Decode(-75899271));
        // Aliases are added after all keys, so one that normalizes to an existing key overwrites
        // it; each target uses the same Decode argument as one of the AddKey calls above, so an
        // alias resolves to a name that is itself registered as a key.
        AddAlias(StringResolver.Decode(-75498699), StringResolver.Decode(-75598577));
        AddAlias(StringResolver.Decode(-75598699), StringResolver.Decode(-75626585));
    }

    public static string NormalizeKey(string name)
    {
        // Calls methods on name directly, so a null name throws NullReferenceException; ToLower
        // follows the current culture.
        return name.Replace(StringResolver.Decode(-75665965), string.Empty).ToLower();
    }

    public static bool TryResolve(string name, out string resolved)
    {
        // The lookup uses the normalized form of the FontRegistry result, not of the name passed
        // in.
        string text = NormalizeKey(FontRegistry.GetFamilyName(name));
        // On a miss TryGetValue sets resolved to null, and it stays null if both fallbacks fail
        // too.
        if (map.TryGetValue(text, out resolved))
        {
            return true;
        }

        // The substring tests run on the lowercased text, in this order, and the first hit wins;
        // each result uses the same Decode argument as an AddKey call, so a fallback always
        // returns a name that is also a key.
        if (text.Contains(StringResolver.Decode(-75601965)))
        {
            resolved = StringResolver.Decode(-75598577);
            return true;
        }

        if (text.Contains(StringResolver.Decode(-75899378)))
        {
            resolved = StringResolver.Decode(-75753657);
            return true;
        }

        return false;
    }

    private static void AddKey(string name)
    {
        string text = NormalizeKey(name);
        // The name is stored as given, not normalized, so callers get back its original spelling.
        map[text] = name;
    }

    private static void AddAlias(string name, string target)
    {
        string text = NormalizeKey(name);
        // The target is stored as given and is not looked up, so it need not be registered first.
        map[text] = target;
    }
}
