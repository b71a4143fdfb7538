/*
 * Escapes a string character by character into an identifier-safe form using backslash escapes,
 * and can prefix the escaped result with a fixed name.
 */
using System.Globalization;
using System.Text;

internal static class NameEscaper
{
    public static string ToQualifiedName(string name)
    {
        // A null or empty name yields only the prefix.
        return "NotachWebService-" + EscapeName(name);
    }

    public static string EscapeName(string s)
    {
        if (string.IsNullOrEmpty(s))
        {
            return string.Empty;
        }

        var sb = new StringBuilder(s.Length + 8);
        for (var i = 0; i < s.Length; i++)
        {
            var c = s[i];

            if (c == 0x00)
            {
                // NUL characters become the U+FFFD replacement character.
                sb.Append('\uFFFD'); // U+FFFD
                continue;
            }

            // A digit at the start, or right after a leading hyphen, is written as hex, so "1a"
            // becomes "\31 a". The space ends the hex escape so the next character is not read as
            // more hex digits.
            var needEscapeDigitAtStart = (c >= '0' && c <= '9') && (i == 0 || (i == 1 && s[0] == '-'));
            if ((c <= 0x1F) || (c == 0x7F) || needEscapeDigitAtStart)
            {
                // Control character or leading digit -- encode as a backslash + hex
                sb.Append('\\');
                sb.Append(((int)c).ToString("x2", CultureInfo.InvariantCulture));
                sb.Append(' ');
                continue;
            }

            // A lone "-" becomes "\2d".
            if (c == '-' && i == 0 && s.Length == 1)
            {
                sb.Append("\\2d");
                continue;
            }

            switch (c)
            {
                case '-':
                case '_':
                    sb.Append(c);
                    break;
                default:
                    // Other ASCII punctuation gets a backslash, so "a.b" becomes "a\.b".
                    // Characters at or above 128 pass through unchanged.
                    if ((c < 128) && !((c >= '0' && c <= '9') || (c >= 'A' && c <= 'Z') || (c >= 'a' && c <= 'z')))
                    {
                        // Escaped - add an escape backslash and get out.
                        sb.Append('\\');
                        sb.Append(c);
                        break;
                    }
                    // Alphanumeric - fall through.
                    sb.Append(c);
                    break;
            }
        }

        return sb.ToString();
    }
}
