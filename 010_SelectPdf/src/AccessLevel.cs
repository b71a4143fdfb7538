/// <summary>
/// Three shared levels, compared by reference and ranked 1 to 3 with Basic below Standard below
/// Premium. IsAtLeast compares ranks and accepts a null level. ToString gives the matching PDF/A
/// conformance label, and any other instance ranks and prints like Premium.
/// </summary>
internal sealed class AccessLevel
{
    public static readonly AccessLevel Basic;
    public static readonly AccessLevel Standard;
    public static readonly AccessLevel Premium;
    static AccessLevel()
    {
        Basic = new AccessLevel();
        Standard = new AccessLevel();
        Premium = new AccessLevel();
    }

    private int Rank()
    {
        AccessLevel self = this;
        if (self == Basic) {
            return 1;
        }
        if (self == Standard) {
            return 2;
        }
        return 3;
    }

    public bool IsAtLeast(AccessLevel level)
    {
        if (level == null) {
            return true;
        }
        return Rank() >= level.Rank();
    }

    public override string ToString()
    {
        AccessLevel self = this;
        if (self == Basic) {
            return "PDF/A-1a";
        }
        if (self == Standard) {
            return "PDF/A-1b";
        }
        return "PDF/A-1";
    }
}
