/*
 * Holds ten one-byte font classification values in the Win32 PANOSE field order, stored as ten
 * consecutive bytes.
 */
namespace Select.Pdf
{
    internal struct Panose
    {
        public byte bFamilyType;
        public byte bSerifStyle;
        public byte bWeight;
        public byte bProportion;
        public byte bContrast;
        public byte bStrokeVariation;
        public byte bArmStyle;
        public byte bLetterform;
        public byte bMidline;
        public byte XHeight;
    }
}
