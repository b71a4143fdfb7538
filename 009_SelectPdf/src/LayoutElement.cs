/*
 * Base for lookup subtables that match a glyph run starting at the run's current index. A subclass
 * supplies candidate rules for a glyph id through Match(int). Match(GlyphRun) tries those
 * candidates in order, and the two-argument Match checks each later position by moving a Cursor
 * with Owner and Slot.
 */
using System.Collections.Generic;

internal abstract class LayoutElement
{
    private BinaryTableReader owner;
    private int slot;

    internal abstract IList<SchemaBase> Match(int symb);
    internal LayoutElement(BinaryTableReader aamap, int symbolIndex)
    {
        owner = aamap;
        slot = symbolIndex;
    }

    internal BinaryTableReader Owner()
    {
        return owner;
    }

    internal int Slot()
    {
        return slot;
    }

    /// <summary>
    /// Returns the first candidate that matches completely and sets the run's offset to the start
    /// index and its length to the last matched index plus one. For example, start 3 with a last
    /// match at 5 gives length 6. Returns null when the index is past the end or no candidate fits.
    /// </summary>
    internal virtual SchemaBase Match(GlyphRun xmlelement)
    {
        SchemaBase ad = null;
        if (xmlelement.GetIndex() < xmlelement.GetLength())
        {
            Glyph bbg = xmlelement.GetGlyphs()[xmlelement.GetIndex()];
            foreach (SchemaBase candidate in Match(bbg.GetId()))
            {
                ad = candidate;
                int i = Match(xmlelement, ad);
                if (i == -1)
                {
                    continue;
                }
                xmlelement.SetOffset(xmlelement.GetIndex());
                xmlelement.SetLength(i + 1);
                return ad;
            }
            return null;
        }
        return null;
    }

    internal virtual int Match(GlyphRun xmlelement, SchemaBase targetContentItem)
    {
        Cursor bin = new Cursor();
        bin.SetSection(xmlelement);
        bin.SetIndex(xmlelement.GetIndex());
        int k;
        // k starts at 1 because position 0 is the glyph already used to choose this rule. The loop
        // stops at the first missing glyph or mismatch.
        for (k = 1; k < targetContentItem.GetSize(); k++)
        {
            bin.SeekForward(Owner(), Slot());
            if (bin.GetCurrent() == null || !targetContentItem.Matches(bin.GetCurrent().GetId(), k))
            {
                break;
            }
        }
        // A full match leaves k equal to the rule size, and the cursor index of the last matched
        // glyph is returned. A size-1 rule returns the start index without seeking.
        if (k == targetContentItem.GetSize())
        {
            return bin.GetIndex();
        }
        return -1;
    }
}
