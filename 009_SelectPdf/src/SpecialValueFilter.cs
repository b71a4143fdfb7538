/// <summary>
/// Matches keys against two fixed strings; Apply writes the parser's pending array through
/// WriteArray.
/// </summary>
internal sealed class SpecialValueFilter : HandlerRegistry
{
    public static bool IsSpecialKey(string a)
    {
        return a == StringResolver.Decode(-75588938) || a == StringResolver.Decode(-75589041);
    }

    public override void Apply(ObjectParser a)
    {
        a.WriteArray(a.GetPendingArray());
    }
}
