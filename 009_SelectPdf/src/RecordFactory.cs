/// <summary>
/// Builds glyph substitution rule objects from a font program and loads its content as soon as it
/// is constructed. CreateEntry maps a type code to a rule class: 2, 4, 5 and 6 each have one, and
/// any other code yields null. For type 9 it first rewrites every position in glyphs. It seeks to
/// the position, skips two bytes, reads the real type and adds a 32-bit offset. The type read last
/// is the one used.
/// </summary>
internal sealed class RecordFactory : BinaryTableReader
{
    internal RecordFactory(EndianReader fontSource, int offset, CmapTable2 location, FontSubsetter2 fromfile) : base(fontSource, offset, location, fromfile)
    {
        this.Load();
    }

    internal override ContextRule CreateEntry(int type, int payloadOffset, int[] glyphs)
    {
        if (type == 9)
        {
            for (int i = 0; i < glyphs.Length; i++)
            {
                int glyph = glyphs[i];
                this.GetReader().SeekTo(glyph);
                this.GetReader().ReadUInt16();
                type = this.GetReader().ReadInt16();
                glyph += this.GetReader().ReadInt32();
                glyphs[i] = glyph;
            }
        }

        ContextRule subSubstitution = null;
        switch (type)
        {
            case 2:
                subSubstitution = new ChainedRule(this, payloadOffset, glyphs);
                break;
            case 4:
                subSubstitution = new TemplateMatcher(this, payloadOffset, glyphs);
                break;
            case 5:
                subSubstitution = new SegmentRewriter(this, payloadOffset, glyphs);
                break;
            case 6:
                subSubstitution = new ContextSubstitution(this, payloadOffset, glyphs);
                break;
        }

        return subSubstitution;
    }
}
