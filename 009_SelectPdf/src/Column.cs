/// <summary>
/// Pairs a name with an int array; both start null, and the setter keeps the given array without
/// copying.
/// </summary>
internal sealed class Column
{
    private string name;
    private int[] values;

    internal string GetName()
    {
        return name;
    }

    internal void SetName(string value)
    {
        name = value;
    }

    internal int[] GetValues()
    {
        return values;
    }

    internal void SetValues(int[] value)
    {
        values = value;
    }
}
