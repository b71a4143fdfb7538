/// <summary>
/// Holds a text value.
/// </summary>
public sealed class LabelText
{
    private string text;

    /// <summary>
    /// The text starts empty rather than null, so GetText returns a non-null value until SetText
    /// stores one.
    /// </summary>
    internal LabelText()
    {
        SetText(string.Empty);
    }

    /// <summary>
    /// Gets the text.
    /// </summary>
    public string GetText()
    {
        return text;
    }

    /// <summary>
    /// Sets the text.
    /// </summary>
    public void SetText(string a)
    {
        text = a;
    }
}
