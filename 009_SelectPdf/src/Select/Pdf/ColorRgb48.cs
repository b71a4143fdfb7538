/*
 * Three 16-bit channels in blue, green, red order, six bytes in all.
 */
namespace Select.Pdf
{
    internal struct ColorRgb48
    {
        public short Blue;
        public short Green;
        public short Red;
    }
}
