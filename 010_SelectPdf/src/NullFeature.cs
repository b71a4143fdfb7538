/// <summary>
/// Element wrapper whose CanCompress always returns false.
/// </summary>
internal sealed class NullFeature : ElementWrapper
{
    protected internal override bool CanCompress()
    {
        return false;
    }
}
