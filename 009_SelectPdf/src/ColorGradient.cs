/// <summary>
/// Holds the start and end colors of a gradient
/// </summary>
internal sealed class ColorGradient : ContainerState
{
    /// <summary>
    /// Color at the start of the gradient, replaced only through the constructor or
    /// Start(DeviceColor).
    /// </summary>
    private DeviceColor frStart;
    /// <summary>
    /// Color at the end of the gradient; it is independent of the start, so assignment order in the
    /// constructor has no effect.
    /// </summary>
    private DeviceColor frEnd;

    /// <param name="start"></param>
    /// <param name="end"></param>
    public ColorGradient(DeviceColor start, DeviceColor end)
    {
        this.frEnd = end;
        this.frStart = start;
    }

    public DeviceColor Start()
    {
        return frStart;
    }

    /// <param name="color"></param>
    public void Start(DeviceColor color)
    {
        this.frStart = color;
    }

    public DeviceColor End()
    {
        return frEnd;
    }

    /// <param name="color"></param>
    public void End(DeviceColor color)
    {
        this.frEnd = color;
    }
}
