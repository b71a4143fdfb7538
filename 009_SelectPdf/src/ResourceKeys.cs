/// <summary>
/// Fixed message strings: a licensing hint meant to be appended to another message, a timeout
/// message, a template with a {0} placeholder, and short codes for HTTP statuses prefixed with
/// CHTTP. FormatMessage is a plain string.Format, so FormatMessage(aben, new object[] { "x" })
/// gives "A 304 response was received for 'x'", and a placeholder with no matching argument throws
/// FormatException.
/// </summary>
internal static class ResourceKeys
{
        public static readonly string abel = ". Consider adding PdfDocument's event OnCreateDocument and implement necessary license key assignment obtainable here: https://store.selectpdf.com/shop/purchaseonline";

        public static readonly string abem = "CHTTP304";

        public static readonly string aben = "A 304 response was received for '{0}'";

        public static readonly string abeo = "CHTTP422";

        public static readonly string abep = "CHTTP500";

        public static readonly string abeq = "Conversion timed out.";

        public static readonly string aber = "CHTTP404";

        public static readonly string abes = "CHTTP401";

        public static readonly string abet = "CHTTP301";

        public static readonly string abeu = "CHTTP402";

        public static readonly string abev = "CHTTP408";

        public static readonly string abew = "CHTTP403";

        public static readonly string abex = "CHTTP407";

        public static readonly string abey = "CHTTP405";

        public static readonly string abez = "CHTTP409";

        public static readonly string abfa = "CHTTP410";

        public static readonly string abfb = "CHTTP504";

        public static readonly string abfc = "CHTTP505";

        public static readonly string abfd = "CHTTP416";

        public static readonly string abfe = "CHTTP417";

        public static readonly string abff = "CHTTP501";

        public static readonly string abfg = "CHTTP502";

        public static readonly string abfh = "CHTTP406";

        public static string FormatMessage(string a, object[] c)
        {
                string format = a;
                return string.Format(format, c);
        }
}
