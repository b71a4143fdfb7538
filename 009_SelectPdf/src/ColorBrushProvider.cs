/*
 * A ColorParser for three-part colors: text goes through ParseRgb, bytes through FromBytes at the
 * offset, and a brush is taken from a Pen of the parsed color.
 */
using System.Drawing;

internal sealed class ColorBrushProvider : ColorParser
{
    internal override int GetCount()
    {
        return 3;
    }

    internal override Color Parse(string[] values)
    {
        return ColorParser.ParseRgb(values);
    }

    internal override Color Parse(byte[] data, int offset)
    {
        return ColorParser.FromBytes(data, offset);
    }
    internal override Brush Parse(string[] values, PropertyBag properties)
    {
        using (Pen pen = new Pen(this.Parse(values)))
        {
            return pen.Brush;
        }
    }
}
