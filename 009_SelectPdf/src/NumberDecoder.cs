/*
 * Decodes a packed real number. Each byte yields nibbles that map to text pieces, which are
 * concatenated until the end-marker nibble, and the text is then parsed as a double.
 */
using System.Collections.Generic;
using System.Globalization;
using System.Text;

internal sealed class NumberDecoder : ConverterBase2
{
	/// <summary>
	/// Maps nibble values 0 to 14 to their text pieces; 13 contributes nothing, and 15 is kept
	/// separately as the terminator.
	/// </summary>
	private static Dictionary<NibblePair, string> nibbleText;

	private static NibblePair endMarker;

	static NumberDecoder()
	{
		nibbleText = new Dictionary<NibblePair, string>();
		nibbleText[new NibblePair(0)] = StringResolver.Decode(-75684773);
		nibbleText[new NibblePair(1)] = StringResolver.Decode(-75684756);
		nibbleText[new NibblePair(2)] = StringResolver.Decode(-75684751);
		nibbleText[new NibblePair(3)] = StringResolver.Decode(-75684838);
		nibbleText[new NibblePair(4)] = StringResolver.Decode(-75684817);
		nibbleText[new NibblePair(5)] = StringResolver.Decode(-75684816);
		nibbleText[new NibblePair(6)] = StringResolver.Decode(-75684411);
		nibbleText[new NibblePair(7)] = StringResolver.Decode(-75684370);
		nibbleText[new NibblePair(8)] = StringResolver.Decode(-75684365);
		nibbleText[new NibblePair(9)] = StringResolver.Decode(-75684476);
		nibbleText[new NibblePair(10)] = StringResolver.Decode(-75678977);
		nibbleText[new NibblePair(11)] = StringResolver.Decode(-75684984);
		nibbleText[new NibblePair(12)] = StringResolver.Decode(-75589382);
		nibbleText[new NibblePair(13)] = string.Empty;
		nibbleText[new NibblePair(14)] = StringResolver.Decode(-75688555);
		endMarker = new NibblePair(15);
	}

	public override object Read(ValueReader2 reader)
	{
		bool done = false;
		// The leading byte is consumed without contributing to the number.
		reader.ReadByte();
		StringBuilder stringBuilder = new StringBuilder();
		do
		{
			foreach (NibblePair item in NibblePair.SplitNibbles(reader.ReadByte()))
			{
				if (item == endMarker)
				{
					done = true;
					// Stopping at the marker skips any nibble after it in the same byte.
					break;
				}
				stringBuilder.Append(nibbleText[item]);
			}
		}
		while (!done);
		// The invariant culture keeps the parse independent of the machine's locale.
		return double.Parse(stringBuilder.ToString(), NumberStyles.Any, CultureInfo.InvariantCulture.NumberFormat);
	}
}
