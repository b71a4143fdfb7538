/*
 * Orders glyphs by the Subclass() value of their line-break properties, ascending, with equal
 * subclasses comparing as 0.
 */
using System.Collections.Generic;

// CLASS: GlyphPositionComparer
sealed class GlyphPositionComparer : IComparer<Glyph>
{
    // METHODS
    public int Compare(Glyph x, Glyph y)
    {
        // Both arguments must be LineBreakProperties instances; anything else, including null,
        // throws InvalidOperationException.
        if (!((object)x is LineBreakProperties) || !((object)y is LineBreakProperties))
        {
            throw new System.InvalidOperationException();
        }

        LineBreakProperties cX = (LineBreakProperties)(object)x;
        LineBreakProperties cY = (LineBreakProperties)(object)y;

        if (cX.Subclass() == cY.Subclass())
        {
            return 0;
        }

        if (cX.Subclass() < cY.Subclass())
        {
            return -1;
        }
        return 1;
    }
}
