/*
 * Handles single-component gray colours, which is why GetCount is 1. It parses them from strings
 * or scaled bytes and builds a brush from a Pen of that colour, ignoring the property bag.
 */
using System.Drawing;

internal sealed class PenBrushFactory : ColorParser
{
    [System.Runtime.CompilerServices.SpecialName]
    internal override int GetCount()
    {
        return 1;
    }

    internal override Color Parse(string[] rgb)
    {
        return ColorParser.ParseGray(rgb);
    }

    internal override Color Parse(byte[] buffer, int pos)
    {
        return ColorParser.FromBytesScaled(buffer, pos);
    }

    internal override Brush Parse(string[] rgb, PropertyBag color)
    {
        using (Pen pen = new Pen(Parse(rgb)))
        {
            return pen.Brush;
        }
    }
}
