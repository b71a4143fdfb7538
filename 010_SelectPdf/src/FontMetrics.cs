/*
 * Reads a font description record, then finds a font for it, falling back to a table of substitute
 * fonts. ReadHeader must run first: it fills the weight, italic angle, bold and serif markers,
 * style byte and lowercased name that LoadFont uses. LoadFont first tries the named font with
 * serif and bold flags, and only when that returns null picks a substitute, first by substrings of
 * the name and then by bits of Style. The result is cached in Font and its source kept in
 * FontSource. MeasureWidth uses Weight as a second width index for glyph metrics.
 */
using System;
using System.IO;

internal sealed class FontMetrics : IntegerHolder
{
	/// <summary>
	/// Entries are read in groups of four at 0, 4 and 8, offset by Serif (0 or 2) plus Bold (0 or
	/// 1), so 2 plus 1 picks the fourth entry of a group; entry 12 is chosen alone.
	/// </summary>
	internal static readonly string[] FallbackFonts = new string[14]
	{
		StringTable.Get(-1703007456), StringTable.Get(-1703007438), StringTable.Get(-1703007507), StringTable.Get(-1703007545), StringTable.Get(-1703007497), StringTable.Get(-1703007609), StringTable.Get(-1703007562), StringTable.Get(-1703007574), StringTable.Get(-1703007639), StringTable.Get(-1703007617),
		StringTable.Get(-1703007721), StringTable.Get(-1703007730), StringTable.Get(-1703007650), StringTable.Get(-1703360998)
	};

	internal int Weight;

	internal float ItalicAngle;

	internal int Bold;

	internal int Serif;

	internal bool Italic;

	internal bool Symbolic;

	internal int Flags;

	internal int Style;

	internal string FontName = StringTable.Get(-1702974289);

	internal RenderNodeBase Font;

	internal FontSourceInfo FontSource;

	public FontMetrics()
		: base(3)
	{
	}

	public void ReadHeader(BinaryStreamReader data)
	{
		Weight = Math.Abs(data.ReadInt16());
		data.Skip(2);
		// Divides by 1800 and multiplies by pi: a stored 150 gives 150 / 1800 * pi, about 0.2618
		// radians, or 15 degrees.
		ItalicAngle = (float)((double)data.ReadInt16() / 1800.0 * Math.PI);
		data.Skip(2);
		// Any value of 600 or more counts as bold; Serif below uses 2 so the two add into a table
		// offset from 0 to 3.
		Bold = ((data.ReadInt16() >= 600) ? 1 : 0);
		Serif = ((data.ReadByte() != 0) ? 2 : 0);
		Italic = data.ReadByte() != 0;
		Symbolic = data.ReadByte() != 0;
		Flags = data.ReadByte();
		data.Skip(3);
		Style = data.ReadByte();
		// The name is at most 32 bytes and ends at the first zero byte, leaving i as its length.
		byte[] array = new byte[32];
		int i;
		for (i = 0; i < 32; i++)
		{
			int num = data.ReadByte();
			if (num == 0)
			{
				break;
			}
			array[i] = (byte)num;
		}
		try
		{
			FontName = DataHelper.BytesToString(array, 0, i, StringTable.Get(-1702974214));
		}
		catch (ArgumentException)
		{
			// If the table encoding is rejected, the same bytes are read as UTF-8.
			FontName = DataHelper.BytesToUtf8String(array, 0, i);
		}
		// Lowercased so the substring tests in LoadFont see one consistent case.
		FontName = FontName.ToLowerInvariant();
	}

	public RenderNodeBase LoadFont()
	{
		if (Font != null)
		{
			return Font;
		}
		string text;
		// Serif becomes flag 2 and Bold flag 1, so a bold serif request passes 3.
		RenderNodeBase dqz2 = FileReader.Load(FontName, ((Serif != 0) ? 2 : 0) | ((Bold != 0) ? 1 : 0));
		FontSource = FontSourceInfo.FromName(StringTable.Get(-1703006556));
		if ((Font = dqz2) != null)
		{
			return Font;
		}
		// Each branch picks its group from name substrings and keeps the serif and bold offset.
		if (FontName.Contains(StringTable.Get(-1702974277)) || FontName.Contains(StringTable.Get(-1702974283)) || FontName.Contains(StringTable.Get(-1702974394)))
		{
			text = FallbackFonts[Serif + Bold];
		}
		else if (FontName.Contains(StringTable.Get(-1702974377)) || FontName.Contains(StringTable.Get(-1702974289)) || FontName.Contains(StringTable.Get(-1702974341)))
		{
			text = FallbackFonts[4 + Serif + Bold];
		}
		else if (FontName.Contains(StringTable.Get(-1702974346)))
		{
			// This name always selects the bold entry of the second group, whatever Bold says.
			text = FallbackFonts[4 + Serif + 1];
		}
		else if (FontName.Contains(StringTable.Get(-1702974460)) || FontName.Contains(StringTable.Get(-1702974448)) || FontName.Contains(StringTable.Get(-1702974431)))
		{
			text = FallbackFonts[8 + Serif + Bold];
		}
		else if (FontName.Contains(StringTable.Get(-1702974403)))
		{
			text = FallbackFonts[12];
		}
		else
		{
			// Bits 4 to 6 of Style select the group: Style 0x31 gives 3, the first group; Style
			// 0x05 gives 0, and its low bits 5 & 3 = 1 then also select the first group.
			int num = Style & 3;
			switch (Style >> 4 & 7)
			{
			case 3:
				text = FallbackFonts[Serif + Bold];
				break;
			case 1:
				text = FallbackFonts[8 + Serif + Bold];
				break;
			case 2:
			case 4:
			case 5:
				text = FallbackFonts[4 + Serif + Bold];
				break;
			default:
				text = ((num == 1) ? FallbackFonts[Serif + Bold] : FallbackFonts[4 + Serif + Bold]);
				break;
			}
		}
		try
		{
			Font = FileReader.Load(text);
			FontSource = FontSourceInfo.FromName(StringTable.Get(-1703006556));
		}
		catch (IOException ex)
		{
			// Rethrows the I/O failure as a general exception carrying the same message and the
			// original as inner exception.
			throw new Exception(ex.Message, ex);
		}
		return Font;
	}

	public FontSourceInfo GetFontSource()
	{
		return FontSource;
	}

	public float GetItalicAngle()
	{
		return ItalicAngle;
	}

	public bool IsItalic()
	{
		return Italic;
	}

	public bool IsSymbolic()
	{
		return Symbolic;
	}

	public float MeasureWidth(GlyphMetrics w)
	{
		// Width is the absolute difference between the glyph width at Weight and at 0, scaled by
		// UnitScale.Factor.
		return Math.Abs(w.GetWidth(Weight) - w.GetWidth(0)) * (float)UnitScale.Factor;
	}
}
