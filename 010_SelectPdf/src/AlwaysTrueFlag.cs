/// <summary>
/// Node type whose IsAlwaysTrue override returns true for every instance.
/// </summary>
internal sealed class AlwaysTrueFlag : NodeBase4, IMetadataSource, IObjectCodec
{
    [System.Runtime.CompilerServices.SpecialName]
    public override bool IsAlwaysTrue()
    {
        return true;
    }
}
