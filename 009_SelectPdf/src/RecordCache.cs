/// <summary>
/// Decodes glyph records lazily from a font program. Apply reads the sequence header and sizes the
/// slot array. The indexer then loads each slot on first access: it seeks to the record, reads its
/// bytes and runs a ContentInterpreter over them. It keeps the resulting path and mark for later
/// calls, and ResolveOffset and ApplyTransform both read slots through it.
/// </summary>
internal sealed class RecordCache : SequenceDecoder
{
	private ContentSlot[] slots;

	private FontProgram font;

	[System.Runtime.CompilerServices.IndexerName("Slot")]
	public ContentSlot this[ushort index]
	{
		get
		{
			if (slots[(int)index] == null)
			{
				// The record's offset comes from the values table and its length from ComputeDelta
				// for the same index. Each slot is loaded once and then reused.
				slots[(int)index] = LoadSlot(Fetch(), GetValues()[(int)index], ComputeDelta((int)index));
			}
			return slots[(int)index];
		}
	}

	public RecordCache(FontProgram pdfDocument, long sfntStart)
		: base(pdfDocument.GetReader(), sfntStart)
	{
		font = pdfDocument;
	}

	public int ResolveOffset(ushort glpyhID, int offset, int glyphLength)
	{
		ContentSlot slot = this[glpyhID];
		if (!slot.GetEnabled())
		{
			return offset;
		}
		// An enabled slot redirects to its stored index plus the glyph length; a disabled one
		// returns the offset unchanged.
		return slot.GetIndex() + glyphLength;
	}

	public void ApplyTransform(RenderSettings2 charData, double scale)
	{
		ItemList3 items = this[charData.GetPriority()].GetValue().CloneAll();
		AffineMatrix2 matrix = font.GetFontMatrix();
		// The negated y factor flips the vertical axis while scaling both axes by the same amount.
		matrix.AppendMatrix(scale, -scale, 0.0, 0.0);
		items.ApplyAll(matrix);
		charData.SetStyle(items);
	}

	private ContentSlot LoadSlot(BinaryDataReader2 reader, uint glyphDataOffset, int glyphLength)
	{
		// The reader's position is saved and restored around the read, so the caller's position is
		// kept.
		reader.PushPosition();
		reader.Seek(GetLimit() + glyphDataOffset, System.IO.SeekOrigin.Begin);
		byte[] buffer = new byte[glyphLength];
		reader.ReadBytes(buffer, buffer.Length);
		ContentInterpreter interpreter = new ContentInterpreter(font);
		interpreter.Initialize(buffer);
		reader.PopPosition();
		ItemList3 item = interpreter.Path();
		return new ContentSlot(item, (ushort?)interpreter.Mark());
	}

	public override void Apply(BinaryDataReader2 reader)
	{
		base.Apply(reader);
		// The array is created here with every entry null, which marks each slot as not yet
		// loaded. The indexer needs this to run first.
		slots = new ContentSlot[GetTagNumber()];
	}
}
