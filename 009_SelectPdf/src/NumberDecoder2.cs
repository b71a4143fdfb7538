/*
 * Decodes a real number stored as packed nibbles. It skips one leading byte, splits each following
 * byte into nibbles and maps each nibble to a character until the terminator nibble appears. It
 * then parses the collected text.
 */
using System.Collections.Generic;
using System.Globalization;

internal sealed class NumberDecoder2 : ValidatorBase
{
	private static Dictionary<PackedNibble, string> symbols;

	private static PackedNibble terminator;

	static NumberDecoder2()
	{
		symbols = new Dictionary<PackedNibble, string>();
		symbols[new PackedNibble(0)] = "0";
		symbols[new PackedNibble(1)] = "1";
		symbols[new PackedNibble(2)] = "2";
		symbols[new PackedNibble(3)] = "3";
		symbols[new PackedNibble(4)] = "4";
		symbols[new PackedNibble(5)] = "5";
		symbols[new PackedNibble(6)] = "6";
		symbols[new PackedNibble(7)] = "7";
		symbols[new PackedNibble(8)] = "8";
		symbols[new PackedNibble(9)] = "9";
		symbols[new PackedNibble(10)] = "-";
		symbols[new PackedNibble(11)] = "+";
		symbols[new PackedNibble(12)] = ".";
		symbols[new PackedNibble(13)] = string.Empty;
		symbols[new PackedNibble(14)] = " ";
		terminator = new PackedNibble(15);
	}

	public override object Evaluate(ResolvedObject source)
	{
		bool done = false;
		source.ReadByte();
		string text = string.Empty;
		while (true)
		{
			PackedNibble[] nibbles = PackedNibble.SplitNibbles(source.ReadByte());
			foreach (PackedNibble key in nibbles)
			{
				if (key == terminator)
				{
					done = true;
					break;
				}
				text += symbols[key];
			}
			// The break above leaves only the nibble loop; this flag also ends the byte loop, so
			// no byte after the terminator is read.
			if (done)
			{
				break;
			}
		}
		// Parsing is culture-invariant, so "." is always the decimal point; nibbles 1, 12, 5, 15
		// give the text "1.5" and the result 1.5.
		return double.Parse(text, NumberStyles.Any, CultureInfo.InvariantCulture.NumberFormat);
	}
}
