/// <summary>
/// Treats "1" and "true" as known names; only "1" creates an object, a MatrixArray over
/// SymbolNames.GetTable(), and any other name gives null.
/// </summary>
internal static class ResourceHelper
{
    public static bool IsKnownName(string value)
    {
        if (value != null && (value == "1" || value == "true"))
        {
            return true;
        }
        return false;
    }

    internal static object CreateForName(string name)
    {
        if (name != null && name == "1")
        {
            return new MatrixArray(SymbolNames.GetTable());
        }
        return null;
    }
}
