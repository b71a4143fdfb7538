/// <summary>
/// Holds a visibility flag and an opacity; the With setters change this same instance and return
/// it, so calls can be chained.
/// </summary>
internal sealed class DisplayOptions : ContextInfo
{
    private bool visible;
    private float opacity;

    public bool GetVisible()
    {
        DisplayOptions self = this;
        return self.visible;
    }

    public DisplayOptions WithVisible(bool value)
    {
        visible = value;
        return this;
    }

    public float GetOpacity()
    {
        DisplayOptions self = this;
        return self.opacity;
    }

    public DisplayOptions WithOpacity(float value)
    {
        opacity = value;
        return this;
    }
}
