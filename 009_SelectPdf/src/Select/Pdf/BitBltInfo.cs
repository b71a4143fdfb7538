/*
 * Bitmap block-transfer record: destination rectangle, raster operation, source origin, transform
 * and colour. Offset and byte-size pairs then locate the source bitmap header and pixel bits.
 */
namespace Select.Pdf
{
    internal struct BitBltInfo
    {
        public GlyphBounds rclBounds;
        public int xDest;
        public int yDest;
        public int cxDest;
        public int cyDest;
        public int dwRop;
        public int xSrc;
        public int ySrc;
        public Matrix2 xformSrc;
        public int crBkColorSrc;
        public int iUsageSrc;
        public int offBmiSrc;
        public int cbBmiSrc;
        public int offBitsSrc;
        public int cbBitsSrc;
        public int cxSrc;
        public int cySrc;
    }
}
