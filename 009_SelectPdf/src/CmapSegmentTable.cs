/*
 * Parses a segmented code-to-glyph table laid out like the TrueType cmap format 4 subtable, then
 * answers glyph lookups from it. Load must run first: it builds one CodeRangeMap per segment and
 * records the smallest start code, which the parameterless Mode returns.
 */
using System.Runtime.CompilerServices;

internal sealed class CmapSegmentTable : Segment2
{
    private CodeRangeMap[] segments;

    private ushort firstCode;

    [SpecialName]
    public override ushort Mode()
    {
        return firstCode;
    }

    /// <summary>
    /// Takes the first segment, in file order, whose IsBeforeEnd accepts the code; when none does,
    /// glyph 0 comes back.
    /// </summary>
    public override ushort Mode(ushort code)
    {
        foreach (CodeRangeMap segment in segments)
        {
            if (segment.IsBeforeEnd(code))
            {
                return segment.GetGlyph(code);
            }
        }
        return 0;
    }

    public override void Load(ByteReader3 reader)
    {
        reader.ReadUInt16();
        reader.ReadUInt16();
        // The stored field is twice the segment count, so a value of 8 gives 4 segments.
        ushort segmentCount = (ushort)(reader.ReadUInt16() / 2);
        reader.ReadUInt16();
        reader.ReadUInt16();
        reader.ReadUInt16();
        ushort[] endCodes = new ushort[segmentCount];
        ushort[] startCodes = new ushort[segmentCount];
        short[] idDeltas = new short[segmentCount];
        ushort[] idRangeOffsets = new ushort[segmentCount];
        segments = new CodeRangeMap[segmentCount];
        // Starts at the maximum so the start-code loop keeps the minimum; with no segments it
        // stays 65535.
        firstCode = 65535;
        for (int i = 0; i < segmentCount; i++)
        {
            endCodes[i] = reader.ReadUInt16();
        }
        // Skips the padding word that sits between the end-code and start-code arrays.
        reader.ReadUInt16();
        for (int i = 0; i < segmentCount; i++)
        {
            startCodes[i] = reader.ReadUInt16();
            if (firstCode > startCodes[i])
            {
                firstCode = startCodes[i];
            }
        }
        for (int i = 0; i < segmentCount; i++)
        {
            idDeltas[i] = reader.ReadInt16();
        }
        for (int i = 0; i < segmentCount; i++)
        {
            // Captured before the read because the offset counts from this word's own position: a
            // word at 100 holding 8 points to glyph ids at 108.
            long offsetPosition = reader.GetPosition();
            idRangeOffsets[i] = reader.ReadUInt16();
            if (idRangeOffsets[i] <= 0)
            {
                segments[i] = new CodeRangeMap(startCodes[i], endCodes[i], idDeltas[i]);
            }
            else
            {
                int returnPosition = reader.GetPosition();
                offsetPosition += idRangeOffsets[i];
                // One glyph id per code in the range, so start 32 and end 35 read 4 entries.
                ushort[] glyphIds = new ushort[endCodes[i] - startCodes[i] + 1];
                reader.SetPosition((int)offsetPosition);
                for (int j = 0; j < glyphIds.Length; j++)
                {
                    glyphIds[j] = reader.ReadUInt16();
                }
                segments[i] = new CodeRangeMap(startCodes[i], endCodes[i], idDeltas[i], glyphIds);
                // Goes back to just after the offset word so the next segment's offset is read in
                // sequence.
                reader.SetPosition(returnPosition);
            }
        }
    }
}
