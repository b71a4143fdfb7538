/*
 * Holds a width, a height and a unit string with no checks, so zero or negative sizes and a null
 * unit are stored as given; fields start at zero and null.
 */
using System.Diagnostics.CodeAnalysis;
using System.Drawing.Drawing2D;
using System.Drawing.Text;

internal sealed class Measure
{
    private int width;

    private int height;

    private string unit;

    public int GetWidth()
    {
        return width;
    }

    public void SetWidth(int value)
    {
        width = value;
    }

    public int GetHeight()
    {
        return height;
    }

    public void SetHeight(int value)
    {
        height = value;
    }

    public string GetUnit()
    {
        return unit;
    }

    public void SetUnit(string value)
    {
        unit = value;
    }
}
