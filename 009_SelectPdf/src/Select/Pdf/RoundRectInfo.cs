/*
 * Rounded-rectangle record body: a bounding box plus a corner size as IntegerSize.
 */
namespace Select.Pdf
{
    internal struct RoundRectInfo
    {
        public GlyphBounds rclBox;
        public IntegerSize szlCorner;
    }
}
