/*
 * Metafile record body holding a single GlyphBounds rectangle named rclBox.
 */
namespace Select.Pdf
{
    internal struct BoundingBoxInfo
    {
        public GlyphBounds rclBox;
    }
}
