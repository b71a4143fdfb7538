/*
 * Stores a text string with its RectangleF bounds and an integer priority, each readable and
 * replaceable through a paired get and set method that performs no checks.
 */
using System.Drawing;

internal sealed class TextRegion2
{
    private RectangleF bounds;
    private string text;
    private int priority;

    /// <summary>
    /// Null text and any priority value, including negative ones, are kept exactly as given.
    /// </summary>
    public TextRegion2(RectangleF bounds, string text, int priority)
    {
        this.bounds = bounds;
        this.text = text;
        this.priority = priority;
    }

    public string GetText()
    {
        return text;
    }

    public void SetText(string value)
    {
        text = value;
    }

    public RectangleF GetBounds()
    {
        return bounds;
    }

    public void SetBounds(RectangleF value)
    {
        bounds = value;
    }

    public int GetPriority()
    {
        return priority;
    }

    public void SetPriority(int value)
    {
        priority = value;
    }
}
