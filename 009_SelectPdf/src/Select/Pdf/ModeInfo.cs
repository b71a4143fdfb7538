/*
 * Metafile record body holding one int mode value named iMode.
 */
namespace Select.Pdf
{
    internal struct ModeInfo
    {
        public int iMode;
    }
}
