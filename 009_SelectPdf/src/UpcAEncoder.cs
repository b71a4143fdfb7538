/*
 * Builds the UPC-A check digit and bar character string for 11- or 12-digit numeric text, using
 * the caption instead when one is set. The constructors turn on compact mode. The check is
 * computed over the first eleven digits only. The returned characters start with '6', insert a
 * separator before the seventh digit, and end with the check digit and another '6'.
 */
using System;
using System.Drawing.Imaging;
using System.Globalization;

internal sealed partial class UpcAEncoder : GlyphTextRenderer
{
    #region Constructors
    //--------------------------------------------------------------
    /// <summary>
    /// Initializes a new instance of the <see cref="UpcAEncoder" /> class
    /// </summary>
    public UpcAEncoder()
    {
        SetCompactMode(true);
        InitializeSymbols();
    }

    /// <summary>
    /// Initializes a new instance of the <see cref="UpcAEncoder" /> class
    /// </summary>
    /// <param name="data">Data to encode</param>
    public UpcAEncoder(string data) : this()
    {
        SetText(data);
    }
    #endregion

    #region Implementation
    //--------------------------------------------------------------
    /// <summary>
    /// Include checksum info
    /// </summary>
    protected internal override char[] GetCheckCharacters()
    {
        // Text that does not parse as a number, or is not 11 or 12 characters long, yields null.
        if ((GetText().Length == 11 || GetText().Length == 12) &&
            ulong.TryParse(GetText(), NumberStyles.None, CultureInfo.InvariantCulture, out _))
        {
            var temp = ((GetCaption().Equals(string.Empty)) ? GetText() : GetCaption());

            // calculate the check value
            int oddSum = 0;
            int evenSum = 0;

            int value = 0;
            for (int i = 1; i <= temp.Length; i++)
            {
                // A twelfth digit, if present, is skipped; only the first eleven digits feed the
                // check.
                if (i <= 11)
                {
                    value = System.Convert.ToInt32(temp.Substring(i - 1, 1));
                    // evenSum collects the odd 1-based positions times three, and oddSum collects
                    // the even positions as they are.
                    if (i % 2 == 0)
                    {
                        oddSum += value;
                    }
                    else
                    {
                        evenSum += (value * 3);
                    }
                }
            }
            // For example, 03600029145 gives 3 × (0+6+0+2+1+5) = 42 plus (3+0+0+9+4) = 16, a total
            // of 58, so the check is (10 - 8) % 10 = 2. The outer % 10 turns a result of 10 into
            // 0.
            int check = (10 - (oddSum + evenSum) % 10) % 10;

            // data with separator
            var chars = temp.ToCharArray();
            string data = string.Empty;

            // create the bar characters from the source text and check value
            for (int i = 0; i < chars.Length; i++)
            {
                if (i == 0)
                {
                    data += 6.ToString();
                }

                // A separator string goes in before the seventh character, and index 11, a
                // supplied twelfth digit, is dropped.
                if (i == 6)
                {
                    data += StringResolver.Decode(-75685317) + chars[i].ToString();
                }
                else if (i != 11)
                {
                    data += chars[i].ToString();
                }
            }

            temp = data;

            // add the check value and control character
            temp += check.ToString();
            // The computed check follows the eleven digits, and a closing '6' ends the string.
            temp += 6.ToString();

            return temp.ToCharArray();
        }

        return null;
    }
    #endregion
}
