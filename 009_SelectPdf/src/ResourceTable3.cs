/*
 * Holds a table of VertexList records addressed by ElementKey entries. ReadFrom reads only the
 * count and the keys; each record is parsed on its first GetItem by seeking to the table offset
 * plus the key's ordinal. WriteTo emits the count followed by each record, writing the sentinel
 * HashKey016 for entries that could not be loaded. ReadElements reads that layout back and leaves
 * the sentinel slots null.
 */
using System.IO;

internal sealed class ResourceTable3 : DocumentElement
{
    private ElementKey[] pageobjloc;

    // cached dictionaries
    private VertexList[] pagedict;

    private VertexList LoadItem(BinaryPacketReader s, ElementKey pageloc)
    {
        // An unknown identifier yields null, and the null is not cached, so GetItem retries the
        // load on every call.
        SubstitutionRule pagetypeid = SubstitutionRule.gdj(pageloc.Identifier());
        if (pagetypeid == null)
        {
            return null;
        }

        // The reader position is saved and restored, so lazy loads do not disturb whoever is
        // reading the stream.
        s.PushPosition();
        s.Seek(this.Offset() + pageloc.Ordinal(), SeekOrigin.Begin);
        VertexList pagedict = new VertexList(this.GetOwner(), pagetypeid);
        pagedict.ReadFrom(s);
        s.PopPosition();
        return pagedict;
    }

    /// <summary>
    /// Loads through the keys that ReadFrom filled; after ReadElements a sentinel slot stays null.
    /// An index outside the count throws.
    /// </summary>
    public VertexList GetItem(int index)
    {
        if (this.pagedict[index] == null && this.pageobjloc != null)
        {
            this.pagedict[index] = this.LoadItem(this.GetSource(), this.pageobjloc[index]);
        }

        return this.pagedict[index];
    }

    public override void ReadFrom(BinaryPacketReader s)
    {
        ushort pagecount = s.ReadUInt16();
        this.pageobjloc = new ElementKey[pagecount];
        this.pagedict = new VertexList[pagecount];

        for (int i = 0; i < pagecount; i++)
        {
            this.pageobjloc[i] = new ElementKey();
            this.pageobjloc[i].LoadFrom(s);
        }
    }

    internal override void WriteTo(BinarySerializer k)
    {
        k.WriteUInt16((ushort)this.pagedict.Length);
        // Writing forces every entry to load through GetItem.
        for (int i = 0; i < this.pagedict.Length; i++)
        {
            VertexList p = this.GetItem(i);
            if (p == null)
            {
                k.WriteUInt32(KeyTable.HashKey016);
            }
            else
            {
                p.WriteTo(k);
            }
        }
    }

    internal override void ReadElements(BinaryPacketReader s)
    {
        ushort pagecount = s.ReadUInt16();
        this.pagedict = new VertexList[pagecount];
        for (int i = 0; i < pagecount; i++)
        {
            uint id = s.ReadUInt32();
            if (id != KeyTable.HashKey016)
            {
                VertexList pagedict = new VertexList(this.GetOwner(), SubstitutionRule.gdj(id));
                pagedict.ReadElements(s);
                this.pagedict[i] = pagedict;
            }
        }
    }
}
