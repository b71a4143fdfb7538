/// <summary>
/// Maps a weight name, lowercased with the invariant culture and compared exactly, to a weight from
/// 100 to 900 in steps of 100. Names that match nothing give 400. NormalizeWeight brings any
/// integer onto the same scale of hundreds.
/// </summary>
internal sealed class FontWeightParser
{
    public static int ParseFontWeight(string value)
    {
        int weight = 400;
        // A null value throws here. Matching is exact after lowercasing, so leading or trailing
        // spaces prevent any match and give 400.
        string name = value.ToLowerInvariant();
        if (name == StringTable.qdu(-1703009235))
        {
            weight = 100;
        }
        else if (name == StringTable.qdu(-1703007293) || name == StringTable.qdu(-1703007263))
        {
            weight = 200;
        }
        else if (name == StringTable.qdu(-1703007360))
        {
            weight = 300;
        }
        else if (name == StringTable.qdu(-1703007312) || name == StringTable.qdu(-1703007234) || name == StringTable.qdu(-1703007422))
        {
            weight = 400;
        }
        else if (name == StringTable.qdu(-1703007395))
        {
            weight = 500;
        }
        else if (name == StringTable.qdu(-1703007384) || name == StringTable.qdu(-1703007367))
        {
            weight = 600;
        }
        else if (name == StringTable.qdu(-1703007349))
        {
            weight = 700;
        }
        else if (name == StringTable.qdu(-1703007478) || name == StringTable.qdu(-1703007462))
        {
            weight = 800;
        }
        else if (name == StringTable.qdu(-1703009220) || name == StringTable.qdu(-1703007332) || name == StringTable.qdu(-1703007320) || name == StringTable.qdu(-1703007324))
        {
            weight = 900;
        }
        else if (name == StringTable.qdu(-1703007446) || name == StringTable.qdu(-1703007278))
        {
            // This branch gives the same 900 as the one before it.
            weight = 900;
        }
        return weight;
    }
    public static int NormalizeWeight(int weight)
    {
        // Integer division truncates toward zero, so 450 gives 400 and 950 gives 900. 50 gives 0
        // and is raised to 100, and -150 gives -100, which is also raised to 100.
        weight = weight / 100 * 100;
        if (weight < 100) { return 100; }
        if (weight > 900) { return 900; }
        return weight;
    }
}
