/*
 * Metafile record body holding one miter limit value as an int.
 */
namespace Select.Pdf
{
    internal struct MiterLimitInfo
    {
        public int eMiterLimit;
    }
}
