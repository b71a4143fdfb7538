/*
 * Measures a string in a Font2 and returns its SizeF.
 */
namespace Select.Pdf
{
    using System.Drawing;

    internal delegate SizeF TextMeasureHandler(string data, Font2 font);
}
