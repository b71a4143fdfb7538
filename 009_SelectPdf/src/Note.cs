/*
 * Maps character codes to glyph ids. ReadBody parses the source table into CodeRange runs, and
 * GetGlyphId scans those runs; Write and ReadFrom use a shorter format of their own.
 * SingleSourceProvider wraps one non-null builder as the lone element of a collection.
 */
using System;
using System.IO;

internal sealed class GlyphSegmentMap : Node
{
	#region Fields
	private CodeRange[] ranges;
	/// <summary>
	/// Smallest start code over all runs; it stays UInt16.MaxValue when ReadBody finds no runs.
	/// </summary>
	private UInt16 firstCode;
	#endregion

	#region Properties
	public override UInt16 FirstGlyphCode
	{
		get { return this.firstCode; }
	}
	#endregion

	#region Methods
	public override UInt16 GetGlyphId(UInt16 code)
	{
		// Takes the first run in read order whose end is at or past the code, so the order of runs
		// in the source decides the result; when no run qualifies, glyph 0 is returned.
		foreach (CodeRange run in this.ranges)
			if (run.EndsAtOrAfter(code))
				return run.Map(code);

		return 0;
	}
	public override void ReadBody(BinaryPacketReader reader)
	{
		reader.ReadUInt16();
		reader.ReadUInt16();
		// The stored count is doubled, so a value of 8 means 4 runs.
		UInt16 runsCount = (UInt16)(reader.ReadUInt16() / 2);
		reader.ReadUInt16();
		reader.ReadUInt16();
		reader.ReadUInt16();

		UInt16[] lefts = new UInt16[runsCount],
			glyphStart = new UInt16[runsCount];
		this.ranges = new CodeRange[runsCount];
		this.firstCode = UInt16.MaxValue;
		for (int i = 0; i < runsCount; i++)
			lefts[i] = reader.ReadUInt16();

		reader.ReadUInt16();
		for (int i = 0; i < runsCount; i++)
		{
			glyphStart[i] = reader.ReadUInt16();
			if (this.firstCode > glyphStart[i])
				this.firstCode = glyphStart[i];
		}

		Int16[] deltas = new Int16[runsCount];
		for (int i = 0; i < runsCount; i++)
			deltas[i] = reader.ReadInt16();

		UInt16[] runKinds = new UInt16[runsCount];

		for (int i = 0; i < runsCount; i++)
		{
			long runPosition = reader.GetPosition();
			runKinds[i] = reader.ReadUInt16();

			if (runKinds[i] <= 0 || lefts[i] < glyphStart[i])
			{
				this.ranges[i] = new CodeRange(glyphStart[i], lefts[i], deltas[i]);
				continue;
			}

			// The offset counts from where it was itself read: an offset of 40 read at position
			// 100 puts the values at 140, and start 65 with end 70 gives 6 values.
			runPosition += runKinds[i];
			int glyphCount = lefts[i] - glyphStart[i] + 1;
			UInt16[] values = new UInt16[glyphCount];
			reader.PushPosition();
			reader.Seek(runPosition, SeekOrigin.Begin);
			for (int j = 0; j < glyphCount; j++)
				values[j] = reader.ReadUInt16();

			this.ranges[i] = new CodeRange(glyphStart[i], lefts[i], deltas[i], values);
			reader.PopPosition();
		}
	}
	public override void Write(BinarySerializer writer)
	{
		writer.WriteUInt16(4); //Kind

		writer.WriteUInt16(this.firstCode); //First glyph
		writer.WriteUInt16((UInt16)this.ranges.Length); //Runs count

		for (int i = 0; i < this.ranges.Length; i++)
			this.ranges[i].WriteTo(writer);
	}
	/// <summary>
	/// Reads the layout that Write emits after its leading 4, so it starts at the first code.
	/// </summary>
	public override void ReadFrom(BinaryPacketReader reader)
	{
		this.firstCode = reader.ReadUInt16();
		UInt16 runsCount = reader.ReadUInt16();
		this.ranges = new CodeRange[runsCount];
		for (int i = 0; i < runsCount; i++)
		{
			CodeRange run = new CodeRange();
			run.ReadFrom(reader);
			this.ranges[i] = run;
		}
	}
	#endregion
}
internal sealed class SingleSourceProvider : DerEncodableBase
{
	private ElementBuilder source;
	#region Constructors
	public SingleSourceProvider(ElementBuilder list)
	{
		if (list == null)
			throw new ArgumentNullException(StringResolver.Decode(-75924712));

		this.source = list;
	}
	#endregion

	#region Methods
	public override EncodedValue GetMetadata()
	{
		return new ElementCollection2(new ElementList4(new DerEncodableBase[]{ this.source }));
	}
	#endregion
}
