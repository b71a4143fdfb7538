/*
 * Plain holder for one drawable item: a label, its bounds, a tint colour and an integer exposed as
 * GetCount. Nothing is checked or derived; every getter returns exactly what its setter stored,
 * with C# defaults before that.
 */
using System;
using System.Drawing;

public sealed class DrawItem
{
    private String mButtonValue;

    /// <summary>
    /// Exposed through GetCount and SetCount, which are internal, whereas the label and bounds
    /// accessors are public.
    /// </summary>
    private int mButtonIndex;

    private RectangleF mButtonRect;

    /// <summary>
    /// Read and written only through the internal GetTint and SetTint.
    /// </summary>
    private Color buttonBackColor;

    public String GetLabel()
    {
        return mButtonValue;
    }

    public void SetLabel(String value)
    {
        mButtonValue = value;
    }

    internal Color GetTint()
    {
        return buttonBackColor;
    }

    internal void SetTint(Color value)
    {
        buttonBackColor = value;
    }

    internal int GetCount()
    {
        return mButtonIndex;
    }

    internal void SetCount(int value)
    {
        mButtonIndex = value;
    }

    public RectangleF GetBounds()
    {
        return mButtonRect;
    }

    public void SetBounds(RectangleF value)
    {
        mButtonRect = value;
    }
}
