/*
 * Turns weight text or numbers into a multiple of 100 between 100 and 900. Parse returns -1 when
 * the text yields no weight.
 */
using System;
using System.Globalization;

internal sealed class FontWeights
{
    internal static short Normalize(short weight) {
        // Integer division truncates: 450 becomes 400, 950 becomes 900, and 50 becomes 0 and is
        // then raised to 100.
        weight=(short)(weight / 100 * 100);
        if(weight < 100)
        {
            return 100;
        }
        if(weight > 900)
        {
            return 900;
        }
        return weight;
    }
    internal static short Parse(string text) {
        if(text == null || text.Length == 0)
        {
            return - 1;
        }
        // Text made only of whitespace trims to empty, fails the parse and yields -1.
        text=text.Trim().ToLowerInvariant();
        if(text == StringTable.Get(-1703007349))
        {
            return 700;
        }
        if(text == StringTable.Get(-1703007422))
        {
            return 400;
        }
        try
        {
            return Normalize((short)Convert.ToInt32(text,CultureInfo.InvariantCulture));
        }
        catch(FormatException)
        {
            return - 1;
        }
    }
}
