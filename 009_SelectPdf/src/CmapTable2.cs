/// <summary>
/// Reads two glyph-to-class maps from a font table and tests a glyph against lookup flags. The
/// constructor finds both maps through a header at entry.First, and ReadMap decodes each map in one
/// of two layouts. MatchesVariation combines the primary class with flag bits 2, 4 and 8, and the
/// secondary class with the flags' high byte.
/// </summary>
internal sealed class CmapTable2 {
    private CodeMap primaryMap;
    private CodeMap secondaryMap;
    internal CmapTable2(EndianReader reader, IntTriple entry) {
        // When entry.First is zero or less, both maps stay null.
        if (entry.First > 0)
        {
            reader.SeekTo(checked((long)entry.First));

            reader.ReadUInt16();
            reader.ReadUInt16();

            // The offsets sit at bytes 4 and 10 of the header and are relative to entry.First. An
            // offset of zero means the map is absent.
            int primaryOffset = checked(reader.ReadUInt16());

            reader.ReadUInt16();
            reader.ReadUInt16();

            int secondaryOffset = checked(reader.ReadUInt16());

            if (primaryOffset > 0)
            {
                primaryMap = ReadMap(reader, checked(primaryOffset + entry.First));
            }

            if (secondaryOffset > 0)
            {
                secondaryMap = ReadMap(reader, checked(secondaryOffset + entry.First));
            }
        }
    }

    internal CodeMap PrimaryMap() { return primaryMap; }
    internal void PrimaryMap(CodeMap value) {
        primaryMap = value;
    }

    internal CodeMap SecondaryMap() { return secondaryMap; }
    internal void SecondaryMap(CodeMap value) {
        secondaryMap = value;
    }

    private CodeMap ReadMap(EndianReader reader, int offset) {
        int count = 0;
        CodeMap result = new CodeMap();

        reader.SeekTo(checked((long)offset));

        int format = checked(reader.ReadUInt16());

        switch(format) {
        case 1:
            ushort startGlyph = reader.ReadUInt16();
            // A negative count leaves this map empty.
            short glyphCount = reader.ReadInt16();

            count = glyphCount;

            int endGlyph = checked(startGlyph + count);

            for (int glyph = startGlyph; glyph < checked(endGlyph); glyph = checked(glyph + 1))
            {
                short value = reader.ReadInt16();

                result.GetMap().Add(glyph, value);
            }

            break;
        case 2:
            // Each range maps every glyph from its start to its end inclusive to one value. A
            // later overlapping range overwrites earlier entries.
            int rangeCount = checked(reader.ReadUInt16());

            for (int range = 0; range < checked(rangeCount); range = checked(range + 1))
            {
                ushort rangeStart = reader.ReadUInt16();
                int rangeEnd = checked(reader.ReadUInt16());
                int rangeValue = checked(reader.ReadUInt16());

                for (int glyph = rangeStart; glyph <= checked(rangeEnd); glyph++)
                {
                    if (result.GetMap().ContainsKey(glyph))
                        result.GetMap()[glyph] = rangeValue;
                    else
                        result.GetMap().Add(glyph, rangeValue);
                }
            }

            break;
        default:
            // Any other layout yields null, so the matching map field stays null and its test is
            // skipped.
            result = null;

            break;
        }

        return result;
    }

    internal bool MatchesVariation(int glyphId, int lookupFlags) {
        if (primaryMap != null && (lookupFlags & (4|8|2)) != 0)
        {
            var glyphClass = primaryMap.Lookup(glyphId);

            // Class 1 with bit 2, class 2 with bit 4, or class 3 with bit 8 returns true. Any
            // other combination falls through to the secondary test.
            if (glyphClass == 1)
            {
                if ((lookupFlags & 2) != 0)
                    return true;
            }
            if (glyphClass == 3 && (lookupFlags & 8) != 0)
                return true;
            if (glyphClass == 2 && (lookupFlags & 4) != 0)
                return true;
        }

        // Example: flags 0x0300 with a secondary class of 1 give true, since 1 differs from the
        // high byte 3. A class of 3 or 0 gives false.
        return secondaryMap != null && secondaryMap.Lookup(glyphId) > 0 && lookupFlags >> 8 > 0 && secondaryMap.Lookup(glyphId) != lookupFlags >> 8;
    }
}
