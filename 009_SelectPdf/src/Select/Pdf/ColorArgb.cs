/*
 * Four bytes, blue first; read as a little-endian uint, they give 0xAARRGGBB.
 */
namespace Select.Pdf
{
    internal struct ColorArgb
    {
        public byte Blue;
        public byte Green;
        public byte Red;
        public byte Alpha;
    }
}
