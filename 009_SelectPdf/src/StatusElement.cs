/// <summary>
/// Draws as its base control, then stores its value provider, wrapped, under a resolved property
/// key.
/// </summary>
internal sealed class StatusElement : ValueBoundControl
{
    protected override void Draw()
    {
        base.Draw();
        this.GetProperties().SetWrapped(StringResolver.Decode(-75685348), (ISource)this.GetValueProvider());
    }
}
