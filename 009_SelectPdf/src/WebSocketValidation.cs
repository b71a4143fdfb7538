/*
 * Checks web socket arguments and state before an operation; each method returns normally on
 * acceptable input and otherwise throws, so callers call them first and go on only after they
 * return. The methods share no state.
 */
using System;
using System.Globalization;
using System.Net.WebSockets;
using System.Text;

internal static class WebSocketValidation
{
    /// <summary>
    /// Validates that the current state is one of the valid states.
    /// </summary>
    internal static void ValidateState(System.Net.WebSockets.WebSocketState a, bool p, System.Net.WebSockets.WebSocketState[] s)
    {
        string x = string.Empty;

        // A null or empty list contains no valid state, so the call falls through to the
        // WebSocketException with an empty list in its message.
        if (s != null)
        {
            if (s.Length != 0)
            {
                foreach (System.Net.WebSockets.WebSocketState y in s)
                {
                    // On a match the method returns unless p is set, in which case the match
                    // reports disposal instead; with p set, every path throws.
                    if (a == y)
                    {
                        if (p)
                        {
                            throw new ObjectDisposedException(StringResolver.Decode(-75998118));
                        }

                        return;
                    }
                }

                // The allowed states are joined into the message only after no match was found.
                x = string.Join(StringResolver.Decode(-75683172), s);
            }
        }

        throw new System.Net.WebSockets.WebSocketException(WebSocketError.InvalidState, ResourceKeys.FormatMessage(ResourceKeys.WebSocketInvalidState, new object[] { a, x }));
    }

    /// <summary>
    /// Validates the sub protocol to verify if the protocol follows RFC 2616.
    /// </summary>
    /// <param name="a">The sub protocol.</param>
    internal static void ValidateToken(string a)
    {
        // Null, empty and whitespace-only values are rejected before any character is scanned.
        if (string.IsNullOrWhiteSpace(a))
        {
            throw new ArgumentException(ResourceKeys.WebSocketEmptySubProtocol, StringResolver.Decode(-75998290));
        }

        string p = null;
        for (int s = 0; s < a.Length; s++)
        {
            char x = a[s];
            // Only codes 33 to 126 pass; a space (32) or 'é' (233) stops the scan and its numeric
            // code goes into the message.
            if (x < 33 || x > 126)
            {
                p = string.Format(CultureInfo.InvariantCulture, StringResolver.Decode(-75998299), (int)x);
                break;
            }

            // Letters and digits always pass; other printable characters fail only if they appear
            // in the resolved character set, and are then reported as themselves.
            if (!char.IsLetterOrDigit(x) && StringResolver.Decode(-75998287).IndexOf(x) >= 0)
            {
                p = x.ToString();
                break;
            }
        }

        // Only the first offending character is reported.
        if (p != null)
        {
            throw new ArgumentException(ResourceKeys.FormatMessage(ResourceKeys.WebSocketInvalidCharInProtocol, new object[] { a, p }), StringResolver.Decode(-75998370));
        }
    }

    /// <summary>
    /// Validates the close status and its description.
    /// </summary>
    /// <param name="a">The close status.</param>
    /// <param name="p">The status description.</param>
    internal static void ValidateCloseStatus(System.Net.WebSockets.WebSocketCloseStatus a, string p)
    {
        // Empty may not carry text; Empty with null or empty text passes on, and its value 1005
        // clears the range check below.
        if (a == WebSocketCloseStatus.Empty && !string.IsNullOrEmpty(p))
        {
            throw new ArgumentException(ResourceKeys.FormatMessage(ResourceKeys.WebSocketReasonWithEmptyStatus, new object[] { p, WebSocketCloseStatus.Empty }), StringResolver.Decode(-75998379));
        }

        int s = (int)a;
        // Rejects 0 through 999 plus 1006 and 1015; for example 1000 and 4000 pass, while 500 and
        // 1006 fail.
        if ((s >= 0 && s <= 999) || (s == 1006 || s == 1015))
        {
            throw new ArgumentException(ResourceKeys.FormatMessage(ResourceKeys.WebSocketInvalidCloseStatus, new object[] { s }), StringResolver.Decode(-75998368));
        }

        int x = 0;
        if (!string.IsNullOrEmpty(p))
        {
            // Measured in UTF-8 bytes rather than characters.
            x = Encoding.UTF8.GetByteCount(p);
        }

        // The limit is 123 bytes; 62 two-byte characters make 124 bytes and fail, although only 62
        // characters long.
        if (x > 123)
        {
            throw new ArgumentException(ResourceKeys.FormatMessage(ResourceKeys.WebSocketDescriptionTooLong, new object[] { p, 123 }), StringResolver.Decode(-75998337));
        }
    }

    /// <summary>
    /// Throw not supported platform exception.
    /// </summary>
    internal static void ThrowNotSupported()
    {
        throw new PlatformNotSupportedException(ResourceKeys.WebSocketNotSupported);
    }

    /// <summary>
    /// Validates the array segment.
    /// </summary>
    /// <exception cref="ArgumentNullException">Throws if array is null.</exception>
    /// <exception cref="ArgumentOutOfRangeException">Throws if offset and count are out of range.</exception>
    internal static void ValidateSegment(System.ArraySegment<byte> a, string p)
    {
        // The argument name p is prefixed to each message.
        if (a.Array == null)
        {
            string s = p;
            string x = StringResolver.Decode(-75998454);
            throw new ArgumentNullException(s + x);
        }

        // Offset may equal the array length, which allows an empty segment at the end.
        if (a.Offset < 0 || a.Offset > a.Array.Length)
        {
            string y = p;
            string @as = StringResolver.Decode(-75998457);
            throw new ArgumentOutOfRangeException(y + @as);
        }

        // Count is compared with the remaining length instead of being added to Offset, which
        // cannot overflow since Offset is already in bounds; a 10-byte array with offset 8 allows
        // count 2 but not 3.
        if (a.Count < 0 || a.Count > a.Array.Length - a.Offset)
        {
            string bw = p;
            string eu = StringResolver.Decode(-75998447);
            throw new ArgumentOutOfRangeException(bw + eu);
        }
    }

    /// <summary>
    /// Buffer validation wrapper method.
    /// </summary>
    internal static void ValidateBufferRange(byte[] a, int p, int s)
    {
        // Same three checks as ValidateSegment, for a bare array, offset and count.
        if (a == null)
        {
            throw new System.ArgumentNullException(StringResolver.Decode(-75998430));
        }

        if (p < 0 || p > a.Length)
        {
            throw new ArgumentOutOfRangeException(StringResolver.Decode(-75998407));
        }

        if (s < 0 || s > a.Length - p)
        {
            throw new ArgumentOutOfRangeException(StringResolver.Decode(-75998412));
        }
    }
}
