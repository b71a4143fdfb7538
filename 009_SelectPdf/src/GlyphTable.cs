/// <summary>
/// Reads a substitution lookup table, runs Load on construction, and builds one rule object per
/// subtable type. In CreateEntry, type 7 entries are indirections: for each offset it seeks there,
/// skips a 16-bit field, reads the real type, and adds a signed 32-bit offset, replacing the entry
/// in place. For example, 100 plus a read 24 becomes 124. The type read from the last entry decides
/// for all entries. Types 1 to 6 then choose the rule class, and any other type returns null.
/// </summary>
internal sealed class GlyphTable : BinaryTableReader
{
    internal GlyphTable(EndianReader fontStream, int offset, CmapTable2 scriptData, FontSubsetter2 scriptRange) : base(fontStream, offset, scriptData, scriptRange)
    {
        Load();
    }
    internal override ContextRule CreateEntry(int localSubstitution_type, int localCoverage, int[] amaptingState)
    {
        if (localSubstitution_type == 7)
        {
            for (int i = 0; i < amaptingState.Length; i++)
            {
                int localGlyph = amaptingState[i];
                GetReader().SeekTo(localGlyph);
                GetReader().ReadUInt16();
                localSubstitution_type = GetReader().ReadUInt16();
                localGlyph = localGlyph + GetReader().ReadInt32();
                amaptingState[i] = localGlyph;
            }
        }

        switch (localSubstitution_type)
        {
            case 1:
                return new SubstitutionTable(this, localCoverage, amaptingState);
            case 2:
                return new LookupContext(this, localCoverage, amaptingState);
            case 3:
                return new GlyphSubstitution(this, localCoverage, amaptingState);
            case 4:
                return new LigatureSubstitution(this, localCoverage, amaptingState);
            case 5:
                return new BlockReaderBase(this, localCoverage, amaptingState);
            case 6:
                return new BlockStructureReader(this, localCoverage, amaptingState);
        }
        return null;
    }
}
