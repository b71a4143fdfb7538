/*
 * Reads a list of named entries from a font program at a given offset. Each entry becomes a
 * FontPayload that holds the entry's name and an index array read from the position stored in the
 * entry.
 */
using System.Collections.Generic;

internal sealed class OffsetTable
{
    private IList<FontPayload> items;

    internal OffsetTable(BinaryTableReader fontProgram, int offset)
    {
        this.items = new List<FontPayload>();
        fontProgram.GetReader().SeekTo(offset);
        foreach (GlyphEntry set in fontProgram.ReadLinks(offset))
        {
            // Skips the first two bytes of the entry to reach the stored position.
            fontProgram.GetReader().SeekTo(set.Offset + 2);
            int anchorOffset = fontProgram.GetReader().ReadUInt16();
            FontPayload anchor;
            anchor = default(FontPayload);
            anchor.FontName(set.Name);
            anchor.GlyphWidths(fontProgram.ReadIndexArray(anchorOffset));
            this.items.Add(anchor);
        }
    }

    internal IList<FontPayload> GetItems()
    {
        return this.items;
    }

    internal void SetItems(IList<FontPayload> value)
    {
        this.items = value;
    }
}
