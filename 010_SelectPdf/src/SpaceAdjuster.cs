/// <summary>
/// Replaces each zero- or negative-advance en, em or thin space or tab in the span list, in place,
/// with a copy of the font's code-32 glyph that keeps the original char code and gets a computed
/// advance, then returns the same list.
/// </summary>
internal sealed class SpaceAdjuster
{
    public static TextSpanList AdjustSpaces(TextSpanList spans, FontCache fontCache)
    {
        if (spans != null)
        {
            bool monospaced = fontCache.GetFont().GetDescriptor().IsMonospaced();
            Bit space = fontCache.GetGlyph(32);
            // With no code-32 glyph to copy, the list comes back unchanged.
            if (space == null)
                return spans;

            int spaceWidth = space.GetWidth();
            int count = spans.GetCount();
            for (int index = 0; index < count; index++)
            {
                Bit part = spans.GetPart(index);
                int width = 0;
                bool found = false;
                if (part.GetAdvance() <= 0)
                {
                    switch (part.GetCharCode())
                    {
                    case 8194:
                        // The advance is what remains beyond the regular space, e.g. a space width
                        // of 250 gives 500 - 250 = 250; monospaced fonts get 0 but are still
                        // replaced.
                        width = monospaced ? 0 : 500 - spaceWidth;
                        found = true;
                        break;
                    case 8195:
                        width = monospaced ? 0 : 1000 - spaceWidth;
                        found = true;
                        break;
                    case 8201:
                        width = monospaced ? 0 : 200 - spaceWidth;
                        found = true;
                        break;
                    case 9:
                        // Tabs ignore pitch: a space width of 250 gives 750.
                        width = 3 * spaceWidth;
                        found = true;
                        break;
                    }
                }
                if (found)
                {
                    Bit replacement = new Bit(space, part.GetCharCode());
                    replacement.SetAdvance((short)width);
                    spans.SetPart(index, replacement);
                }
            }
        }
        return spans;
    }
}
