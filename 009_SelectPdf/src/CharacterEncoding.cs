/*
 * Reads a font's character-code table from binary data and maps a code to a glyph name through a
 * shared name table. Apply must run before FormatCharacter, because the code list stays null until
 * Apply fills it. The position of a code in that list is the index passed to the name table.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.Design;
using System.Diagnostics.CodeAnalysis;
using System.Drawing.Drawing2D;

internal sealed class CharacterEncoding : SourceReader, ICharacterFormatter
{
	public CharacterEncoding(FontFile2 font, NameTable names, long offset) : base(font, offset)
	{
		this.names = names;
	}

	public EntryList GetExtraData()
	{
		return this.extraData;
	}

	private void SetExtraData(EntryList value)
	{
		this.extraData = value;
	}

	private void ReadCodes(BinaryDataReader2 reader)
	{
		byte b = reader.ReadByte2();
		this.codes = new List<ushort>((int)b);
		for (int i = 0; i < (int)b; i++)
		{
			this.codes.Add((ushort)reader.ReadByte2());
		}
	}

	private void ReadRanges(BinaryDataReader2 reader)
	{
		byte b = reader.ReadByte2();
		this.codes = new List<ushort>();
		for (int i = 0; i < (int)b; i++)
		{
			byte b2 = reader.ReadByte2();
			byte b3 = reader.ReadByte2();
			this.codes.Add((ushort)b2);
			for (int j = 0; j < (int)b3; j++)
			{
				// Each range holds a first code and a count of further codes. For example, first
				// 10 with count 2 gives 10, 11, 12. The byte cast wraps, so first 254 with count 3
				// gives 254, 255, 0, 1.
				this.codes.Add((ushort)((byte)((int)b2 + j + 1)));
			}
		}
	}

	public override void Apply(BinaryDataReader2 reader)
	{
		byte op = reader.ReadByte2();
		// Bit 0 of the format byte chooses a range list over a plain code list; bit 7 means an
		// extra entry list follows the codes.
		if (BitUtility.TestBit((int)op, 0))
		{
			this.ReadRanges(reader);
		}
		else
		{
			this.ReadCodes(reader);
		}
		if (BitUtility.TestBit((int)op, 7))
		{
			this.SetExtraData(new EntryList());
			this.GetExtraData().Read(reader);
		}
	}

	public string FormatCharacter(FontFile2 font, ushort code)
	{
		// A code that is absent returns a fixed fallback string; if a code appears twice, the
		// first position is used.
		int num = this.codes.IndexOf(code);
		if (num < 0)
		{
			return StringResolver.Decode(-75514211);
		}
		return this.names.GetName((ushort)num);
	}

	private readonly NameTable names;

	private List<ushort> codes;

	private EntryList extraData;
}
