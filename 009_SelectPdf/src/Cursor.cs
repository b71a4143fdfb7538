/// <summary>
/// Walks a GlyphRun one glyph at a time in either direction. It skips glyphs that the font
/// program's metrics table reports through MatchesVariation for the given bytecount. Each seek
/// first clears the current glyph and moves the index one step, then keeps stepping until a glyph
/// is not skipped. When no glyph remains, current stays null and the index ends at the run's length
/// going forward, or one below its offset going backward. The section must be set before seeking.
/// </summary>
internal sealed class Cursor
{
    private GlyphRun section;

    private Glyph current;

    private int index;

    internal GlyphRun GetSection()
    {
        return this.section;
    }

    internal void SetSection(GlyphRun value)
    {
        this.section = value;
    }

    internal Glyph GetCurrent()
    {
        return this.current;
    }

    internal void SetCurrent(Glyph value)
    {
        this.current = value;
    }

    internal int GetIndex()
    {
        return this.index;
    }

    internal void SetIndex(int value)
    {
        this.index = value;
    }

    internal void SeekForward(BinaryTableReader fontProgram, int bytecount)
    {
        this.SetCurrent(null);
        this.SetIndex(this.GetIndex() + 1);
        while (this.GetIndex() < this.GetSection().GetLength())
        {
            Glyph ch = this.GetSection().GetGlyphs()[this.GetIndex()];
            if (!fontProgram.GetMetricsTable().MatchesVariation(ch.GetId(), bytecount))
            {
                this.SetCurrent(ch);
                break;
            }
            else
            {
                this.SetIndex(this.GetIndex() + 1);
            }
        }
    }

    internal void SeekBackward(BinaryTableReader fontProgram, int bytecount)
    {
        this.SetCurrent(null);
        this.SetIndex(this.GetIndex() - 1);
        while (this.GetIndex() >= this.GetSection().GetOffset())
        {
            Glyph ch = this.GetSection().GetGlyphs()[this.GetIndex()];
            if (!fontProgram.GetMetricsTable().MatchesVariation(ch.GetId(), bytecount))
            {
                this.SetCurrent(ch);
                break;
            }
            else
            {
                this.SetIndex(this.GetIndex() - 1);
            }
        }
    }
}
