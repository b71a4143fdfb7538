/// <summary>
/// Holds a feature name, an enabled flag and a count, all set through the setters in the
/// constructor and changeable afterwards. The constructor argument typePrm sets Enabled, and
/// nameIdPrm sets Count.
/// </summary>
internal sealed class FeatureSpec
{
    private string name;
    private bool enabled;
    private int count;

    internal FeatureSpec(string namePrm, bool typePrm, int nameIdPrm)
    {
        Name(namePrm);
        Enabled(typePrm);
        Count(nameIdPrm);
    }

    internal string Name()
    {
        return name;
    }

    internal void Name(string value)
    {
        name = value;
    }
    internal bool Enabled()
    {
        return enabled;
    }

    internal void Enabled(bool value)
    {
        enabled = value;
    }

    internal int Count()
    {
        return count;
    }

    internal void Count(int value)
    {
        count = value;
    }
}
