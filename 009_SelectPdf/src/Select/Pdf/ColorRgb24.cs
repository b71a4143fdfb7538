/*
 * Three bytes in blue, green, red order, one struct per pixel.
 */
namespace Select.Pdf
{
    internal struct ColorRgb24
    {
        public byte Blue;
        public byte Green;
        public byte Red;
    }
}
