/// <summary>
/// Holds a piece of text together with its word count, a weight and an enabled flag, and counts the
/// words again only when the text actually changes.
/// </summary>
internal struct TextBlock2
{
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private string text;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private int wordCount;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private float weight;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private bool enabled;
    public TextBlock2(string text, float weight)
    {
        if (text == null)
        {
            throw new System.Exception(StringResolver.Decode(-75901179));
        }
        // A struct constructor must assign every field before it calls an instance method, so the
        // fields get defaults first and then Text(text) sets both the text and the count.
        this.text = null;
        this.wordCount = 0;
        this.weight = weight;
        this.enabled = false;
        Text(text);
    }
    public string Text()
    {
        return this.text;
    }
    public void Text(string value)
    {
        if (this.text != value)
        {
            this.text = value;
            string trimmed = Text().Trim();
            // Splits on single spaces only, after trimming. "  a  b " becomes "a  b" and splits
            // into a, an empty entry and b, giving 3; an empty string still counts as 1.
            this.wordCount = trimmed.Split(new char[] { ' ' }).Length;
        }
    }
    public int WordCount()
    {
        return this.wordCount;
    }
    public float Weight()
    {
        return this.weight;
    }
    public void Weight(float value)
    {
        if (this.weight != value)
        {
            this.weight = value;
        }
    }
    public bool IsEnabled()
    {
        return this.enabled;
    }
    public void IsEnabled(bool value)
    {
        if (this.enabled != value)
        {
            this.enabled = value;
        }
    }
}
