/*
 * Classifies a single char by its numeric code into ASCII letters, digits, control characters and
 * everything else.
 */
namespace SYTAREX.Extensions
{
    public static class CharExtensions
    {
        public static bool IsAsciiAlpha(this char ch)
        {
            int ascii = ch;
            return ((ascii >= 65 && ascii <= 90) || (ascii >= 97 && ascii <= 122));
        }

        public static bool IsAsciiNonPrintable(this char ch)
        {
            int ascii = ch;
            return ((ascii >= 0 && ascii <= 31) || ascii == 127);
        }

        public static bool IsAsciiNumeric(this char ch)
        {
            int ascii = ch;
            return (ascii >= 48 && ascii <= 57);
        }

        public static bool IsAsciiOther(this char ch)
        {
            // Anything outside the other three groups counts as other, so space, punctuation and
            // every char above 127 land here.
            return !IsAsciiNumeric(ch) && !IsAsciiAlpha(ch) && !IsAsciiNonPrintable(ch);
        }
    }
}
