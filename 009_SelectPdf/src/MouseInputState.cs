/// <summary>
/// Holds a threshold and a lazily created Paragraph2 for a fixed DocumentTable source. The
/// threshold starts at float.MinValue, and isThresholdSet records any explicit SetThreshold call,
/// even one that stores float.MinValue itself.
/// </summary>
internal sealed class MouseInputState
{
    private readonly DocumentTable source;
    internal float threshold = float.MinValue;
    private Paragraph2 buttons;
    internal bool isThresholdSet;

    public MouseInputState(DocumentTable source)
    {
        this.source = source;
    }

    public float GetThreshold() => this.threshold;

    public void SetThreshold(float value)
    {
        this.isThresholdSet = true;
        this.threshold = value;
    }

    public Paragraph2 GetButtons()
    {
        if (this.buttons == null)
        {
            this.buttons = new Paragraph2();
        }

        return this.buttons;
    }

    public void SetButtons(Paragraph2 value)
    {
        this.buttons = value;
    }

    public DocumentTable GetSource() => this.source;
}
