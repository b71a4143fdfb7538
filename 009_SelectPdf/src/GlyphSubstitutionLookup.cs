/*
 * Holds glyph ids plus an optional firstChar and applies the substitution rules the owner ties to
 * them to a glyph array. Rules are gathered from the owner's VertexList for each id and expanded
 * to one pair per index. The pairs are sorted by index, mapped to TableSection values and cached,
 * and Transform runs them in that order. ReadFrom or ReadElements must run first, since only they
 * set sortedGlyphs.
 */
using System;
using System.Collections.Generic;

internal sealed class GlyphSubstitutionLookup : DocumentElement
{
    private ushort firstChar;
    private ushort[] sortedGlyphs;
    private List<Pair<SubstitutionRule, TableSection>> uniToNewGid;

    private IEnumerable<Pair<SubstitutionRule, TableSection>> GetUniToNewGid()
    {
        // Built on first use and then reused, so it reflects sortedGlyphs and firstChar as they
        // were at that call.
        if (this.uniToNewGid == null)
        {
            IEnumerable<Pair<SubstitutionRule, ushort>> uniToGid = this.GetUniToGid();
            this.uniToNewGid = new List<Pair<SubstitutionRule, TableSection>>(ListHelper.akkz<Pair<SubstitutionRule, ushort>>(uniToGid));
            foreach (Pair<SubstitutionRule, ushort> keyValuePair in uniToGid)
            {
                this.uniToNewGid.Add(new Pair<SubstitutionRule, TableSection>(keyValuePair.GetFirst(), this.GetOwner().ias(keyValuePair.GetSecond())));
            }
        }
        return this.uniToNewGid;
    }

    private int UniToNewComparison(Pair<SubstitutionRule, ushort> v1, Pair<SubstitutionRule, ushort> v2)
    {
        return v1.GetSecond().CompareTo(v2.GetSecond());
    }

    private IEnumerable<VertexList> GetOth()
    {
        List<VertexList> list = new List<VertexList>(this.sortedGlyphs.Length);
        for (int i = 0; i < this.sortedGlyphs.Length; i++)
        {
            VertexList oth = this.GetOwner().iav(this.sortedGlyphs[i]);
            // Ids for which the owner returns no VertexList are skipped.
            if (oth != null)
            {
                list.Add(oth);
            }
        }
        // A firstChar of 65535 adds nothing; any other value adds its VertexList, if the owner
        // returns one, after those of sortedGlyphs.
        if (this.firstChar != 65535)
        {
            VertexList first = this.GetOwner().iav(this.firstChar);
            if (first != null)
            {
                list.Add(first);
            }
        }
        return list;
    }

    private IEnumerable<Pair<SubstitutionRule, ushort>> GetUniToGid()
    {
        List<Pair<SubstitutionRule, ushort>> list = new List<Pair<SubstitutionRule, ushort>>();
        foreach (VertexList oth in this.GetOth())
        {
            ushort[] uni = oth.GetIndices();
            int i = 0;
            while (i < uni.Length)
            {
                ushort value = uni[i];
                list.Add(new Pair<SubstitutionRule, ushort>(oth.GetParent(), value));
                i++;
            }
        }
        // Sorting by index fixes the order in which Transform applies the rules; List.Sort is not
        // stable, so pairs with an equal index may come out in any relative order.
        list.Sort(new Comparison<Pair<SubstitutionRule, ushort>>(this.UniToNewComparison));
        return list;
    }

    public ObjectArray Transform(ObjectArray glyphs)
    {
        ObjectArray result = glyphs;
        foreach (Pair<SubstitutionRule, TableSection> keyValuePair in this.GetUniToNewGid())
        {
            // Each rule's output feeds the next; with no rules the input array itself is returned.
            result = keyValuePair.GetFirst().gdk(keyValuePair.GetSecond(), result);
        }
        return result;
    }

    public override void ReadFrom(BinaryPacketReader reader)
    {
        // ReadFrom skips one leading 16-bit value that ReadElements does not expect; WriteTo emits
        // the ReadElements layout: firstChar, count, then count ids.
        reader.ReadUInt16();
        this.firstChar = reader.ReadUInt16();
        ushort num = reader.ReadUInt16();
        this.sortedGlyphs = new ushort[(int)num];
        for (int i = 0; i < (int)num; i++)
        {
            this.sortedGlyphs[i] = reader.ReadUInt16();
        }
    }

    internal override void WriteTo(BinarySerializer writer)
    {
        writer.WriteUInt16(this.firstChar);
        writer.WriteUInt16((ushort)this.sortedGlyphs.Length);
        for (int i = 0; i < this.sortedGlyphs.Length; i++)
        {
            writer.WriteUInt16(this.sortedGlyphs[i]);
        }
    }

    internal override void ReadElements(BinaryPacketReader reader)
    {
        this.firstChar = reader.ReadUInt16();
        ushort num = reader.ReadUInt16();
        this.sortedGlyphs = new ushort[(int)num];
        for (int i = 0; i < (int)num; i++)
        {
            this.sortedGlyphs[i] = reader.ReadUInt16();
        }
    }
}
