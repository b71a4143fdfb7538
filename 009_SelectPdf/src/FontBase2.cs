/*
 * Base for fonts whose tables come from subclasses through the abstract getters. It keeps the
 * source reader and a PointConverter built over itself. Glyph lookups go to the glyph table or
 * data block, and glyph settings are scaled through the converter. Line width and height come from
 * the header block's values. Serialize writes the name, a style word, the flags and every block in
 * a fixed order.
 */
using System;
using System.Drawing;

abstract class FontBase2 : FontFileBase
{
    private readonly PointConverter scaler;
    private readonly BinaryPacketReader source;

    internal abstract PathKind GetStorageKind();

    internal abstract ItemProperty GetPlaceholder();

    internal abstract TableDirectory GetDataBlock();

    internal abstract PackedRecord GetPackedBlock();

    internal abstract MetricsRecord GetHeaderBlock();

    internal abstract ChannelTable GetFooterBlock();

    internal abstract ValueRuleSet GetLinkBlock();

    internal abstract TableDirectory2 GetGlyphTable();

    internal abstract ushort GetFlags();

    internal abstract LayoutItem CreateEntry(ushort index);

    public FontBase2(BinaryPacketReader reader)
    {
        source = reader;
        // The converter receives this while the base constructor runs, before any subclass
        // constructor body has set its fields.
        scaler = new PointConverter(this);
    }

    internal BinaryPacketReader GetSource()
    {
        return source;
    }

    internal ushort GetUnitsPerEm2()
    {
        // Unlike GetUnitsPerEm below, this reads the header block's GetFlags value.
        return GetHeaderBlock().GetFlags();
    }

    internal PointConverter GetScaler()
    {
        return scaler;
    }

    public override short GetUnitsPerEm()
    {
        return GetHeaderBlock().GetMinValue();
    }

    public override short GetStyleIndex()
    {
        return GetHeaderBlock().GetMaxValue();
    }

    public RenderSettings2 CreateScaledGlyph(ushort first, ushort second, double scale)
    {
        RenderSettings2 settings = CreateGlyph(first, scale);
        // The link block is given the pair as (second, first), the reverse of the parameter order.
        // Both bound points are scaled with the same factor as the glyph.
        ReferencePair bounds = GetLinkBlock().ComputeBounds(second, first);
        settings.SetStartMarker((PointD)scaler.ScalePoint((Point)bounds.FirstSlot(), scale));
        settings.SetEndMarker((PointD)scaler.ScalePoint((Point)bounds.SecondSlot(), scale));
        return settings;
    }

    public RenderSettings2 CreateGlyph(ushort index, double scale)
    {
        RenderSettings2 settings = new RenderSettings2();
        // The index is stored before ScaleNode runs, so ScaleNode receives settings that already
        // carry it.
        settings.SetPriority(index);
        scaler.ScaleNode(settings, scale);
        return settings;
    }

    public override void ReadTable(RenderSettings2 settings)
    {
        // Same as CreateGlyph's scaling at a fixed factor of 1, while ReadTableScaled goes through
        // ScaleElement instead.
        scaler.ScaleNode(settings, 1d);
    }

    internal LazyObjectRef GetCharMapping(uint code)
    {
        return GetGlyphTable().GetEncodingRecord(code);
    }

    internal VertexList GetGlyphRecord(ushort index)
    {
        return GetGlyphTable().GetGlyphMetrics(index);
    }

    internal TableSection GetGlyphMetrics(ushort index)
    {
        return GetGlyphTable().GetGlyphLocation(index);
    }

    public ushort MapGlyphIndex(ushort index)
    {
        return GetDataBlock().Lookup(index);
    }

    public double ScaleWidth(double size)
    {
        // For example, min -200, max 800 and step 90 give 200 + 800 + 90 = 1090 units before
        // ToUnits applies the size.
        double units = Math.Abs(GetHeaderBlock().GetMinValue()) + Math.Abs(GetHeaderBlock().GetMaxValue()) + GetHeaderBlock().GetStepValue();
        return GetScaler().ToUnits(units, size);
    }

    public double ScaleHeight(double size)
    {
        // Height leaves out the max value and takes the step's absolute value, so the same example
        // gives 200 + 90 = 290 units.
        double units = Math.Abs(GetHeaderBlock().GetMinValue()) + Math.Abs(GetHeaderBlock().GetStepValue());
        return GetScaler().ToUnits(units, size);
    }

    public override void ReadTableScaled(RenderSettings2 settings, double scale)
    {
        scaler.ScaleElement(settings, scale);
    }

    internal void Serialize(BinarySerializer serializer)
    {
        serializer.WriteString(GetFamilyName());
        // Bit 1 marks bold and bit 2 italic, so bold italic writes 3 and neither writes 0.
        ushort style = 0;
        if (IsBoldStyle())
        {
            style |= 1;
        }
        if (IsItalicStyle())
        {
            style |= 2;
        }
        serializer.WriteUInt16(style);
        serializer.WriteUInt16(GetFlags());
        // The blocks follow the name, style and flags in this fixed order; reordering these calls
        // changes the byte layout.
        GetPackedBlock().WriteTo(serializer);
        GetDataBlock().WriteTo(serializer);
        GetHeaderBlock().WriteTo(serializer);
        GetFooterBlock().WriteTo(serializer);
        GetLinkBlock().WriteTo(serializer);
        GetGlyphTable().WriteTo(serializer);
    }
}
