/// <summary>
/// Holds an integer rectangle as x, y, width and height plus a flags word. The constructor goes
/// through the setters, which store values as given with no checks, so negative sizes are kept.
/// Flags start at zero until SetFlags is called.
/// </summary>
internal sealed class PixelRect
{
    int x;

    int y;

    int width;

    int height;

    uint flags;

    internal PixelRect(int x, int y, int width, int height)
    {
        SetX(x);
        SetY(y);
        SetWidth(width);
        SetHeight(height);
    }

    internal int GetX()
    {
        return x;
    }

    internal void SetX(int value)
    {
        x = value;
    }

    internal int GetY()
    {
        return y;
    }

    internal void SetY(int value)
    {
        y = value;
    }

    internal int GetWidth()
    {
        return width;
    }

    internal void SetWidth(int value)
    {
        width = value;
    }

    internal int GetHeight()
    {
        return height;
    }

    internal void SetHeight(int value)
    {
        height = value;
    }

    internal uint GetFlags()
    {
        return flags;
    }

    internal void SetFlags(uint value)
    {
        flags = value;
    }
}
