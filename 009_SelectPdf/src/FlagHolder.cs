/// <summary>
/// Holds one visibility flag, read and written through the IsVisible overloads.
/// </summary>
internal sealed class FlagHolder
{
    public bool IsVisible()
    {
        return this.visible;
    }

    public void IsVisible(bool value)
    {
        this.visible = value;
    }

    private bool visible;
}
