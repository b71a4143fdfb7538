/*
 * Metafile record body holding one arc direction value as an int.
 */
namespace Select.Pdf
{
    internal struct ArcDirectionInfo
    {
        public int iArcDirection;
    }
}
