/*
 * A session node that reads its state from an ArchiveStream. That state covers the connection
 * flag, extension maps, a cached peer certificate, exported data and the names of set flag bits. A
 * pair lookup table decides CanExpand and CompareNodes. Close releases the stream, and the members
 * that read it must not be called afterwards.
 */
using System.IO;

partial class SessionBase2
    : RenderNodeBase
{
    /// <summary>
    /// Set to null by Close. Members that read it would then fail.
    /// </summary>
    private ArchiveStream archive;
    protected internal int[][] ExtensionLists;
    protected internal bool IsResumable;
    private CipherSpec pendingCipher;
    private SubtableFactory securityParameters;
    private CompressionMethod compression;
    private byte[] peerCertificate;
    protected internal ByteMap LookupTable = new ByteMap();

    protected internal SessionBase2()
    {
        Storage = new ConnectionStatistics();
    }

    private SessionBase2(ArchiveStream archive)
    {
        this.archive = archive;

        // vhx(true) is called on the stream before Initialize runs.
        this.archive.vhx(true);

        Initialize();
    }

    public override bool CanExpand()
    {
        // True only when the lookup table holds at least one entry.
        return LookupTable.abuo() > 0;
    }

    public override int CompareNodes(Bit first, Bit second)
    {
        // A null on either side compares as 0 without consulting the table.
        if (first == null)
            return 0;

        if (second == null)
        {
            return 0;
        }

        // The key puts the first value in the upper 16 bits and the second in the lower 16 bits,
        // so values 1 and 2 look up 0x10002.
        return LookupTable.abus((first.nhw() << 16) + second.nhw());
    }

    public virtual bool IsConnected()
    {
        return archive.vig();
    }

    public virtual System.Collections.Generic.IDictionary<int, int[]> GetExtensions()
    {
        // Order of preference: vje first. Then vjd or vjc, chosen by the vjf flag. Then whichever
        // of the two is present. If all are null, the result is null.
        ArchiveStream.ConnectionSnapshot snapshot = archive.vid();

        if (null != snapshot.vje)
        {
            return snapshot.vje;
        }

        if (!snapshot.vjf && null != snapshot.vjd)
        {
            return snapshot.vjd;
        }

        if (snapshot.vjf && null != snapshot.vjc)
        {
            return snapshot.vjc;
        }

        if (null != snapshot.vjd)
        {
            return snapshot.vjd;
        }

        return snapshot.vjc;
    }

    public virtual byte[] GetPeerCertificate()
    {
        // A value read once is cached. After an I/O failure the field stays null, so the next call
        // tries again.
        if (null != peerCertificate)
        {
            return peerCertificate;
        }

        try
        {
            // vii is read when the stream reports connected, and vih otherwise.
            if (archive.vig())
            {
                peerCertificate = archive.vii();
            }
            else
            {
                peerCertificate = archive.vih();
            }

        }
        catch (IOException ex)
        {
            peerCertificate = null;

            throw new LoadException("Failed to get character data.", ex);
        }

        return peerCertificate;
    }

    public override int CountChildren()
    {
        // Bit 1 for vcc. Exactly one of 4 (enabled) or 32 (not enabled). 64 for ywt. 262144 when
        // yws holds or ywp exceeds 500.
        int flags = 0;

        if (Attributes.vcc())
        {
            flags |= 1;
        }

        if (IsEnabled())
        {
            flags |= 4;
        }
        else
        {
            flags |= 32;
        }

        if (Storage.ywt())
        {
            flags |= 64;
        }

        if (Storage.yws() || Storage.ywp() > 500)
        {
            flags |= 262144;
        }

        return flags;
    }

    public virtual int GetMaxFragmentLength()
    {
        return archive.vhk;
    }

    public virtual CipherSpec GetPendingCipher()
    {
        return pendingCipher;
    }

    public virtual SubtableFactory GetSecurityParameters()
    {
        return securityParameters;
    }

    public virtual CompressionMethod GetCompression()
    {
        return compression;
    }

    public virtual byte[] GetExportedData(System.Collections.Generic.ICollection<int> ids, bool flag)
    {
        byte[] data = default;

        try
        {
            byte[] exported = archive.vhx(ids, flag);
            data = exported;
        }
        catch (IOException ex)
        {
            throw new LoadException("Failed to get character data.", ex);
        }

        return data;
    }

    public virtual string[] GetFlagNames()
    {
        // vkr forms the high 32 bits. vkq is cast to uint so its sign does not fill the high half.
        // A vkq of -1 adds only 0xFFFFFFFF.
        long flags = ((long)archive.via().vkr << 32) + ((uint)archive.via().vkq);
        int count = 0;
        long bit = 1;

        // The first pass counts the set bits that have a name, and the second fills an array of
        // exactly that size. Set bits without a name are skipped in both passes.
        for (int i = 0; i < 64; ++i)
        {
            if (0 != (flags & bit) && CipherSuiteNames.yfh(i) != null)
            {
                count++;
            }
            bit <<= 1;
        }

        string[] names = new string[count];
        count = 0;
        bit = 1;

        for (int i = 0; i < 64; ++i)
        {
            if (0 != (flags & bit) && CipherSuiteNames.yfh(i) != null)
            {
                names[count++] = CipherSuiteNames.yfh(i);
            }
            bit <<= 1;
        }

        return names;
    }

    public override bool Matches(string name)
    {
        return object.Equals(archive.vhh, name);
    }

    public virtual void Close()
    {
        // Calling Close again does nothing more, because the field is already null.
        if (this.archive != null)
            this.archive.vij();
        this.archive = null;
    }

    public virtual void CollectAvailableIds(System.Collections.Generic.SortedSet<int> ids, bool skipDefault,
        System.Collections.Generic.IList<int[]> ranges)
    {
        int[] bounds;
        if (null != ranges)
        {
            // Ranges are remapped into a flat list of start and end pairs, read two at a time
            // below.
            bounds = RemapMultipleMappingRanges(ranges);
        }
        else if (!skipDefault)
        {
            // With no ranges and skipDefault false, every id from 0 to 0xFFFF is checked.
            bounds = new int[] { 0x0000, 0xFFFF };
        }
        else
        {
            bounds = new int[] { };
        }

        for (int i = 0; i < bounds.Length; i += 2)
        {
            int start = bounds[i];
            int end = bounds[i + 1];
            for (int id = start; id <= end; ++id)
            {
                if (seq(id) != null)
                {
                    // Only ids for which seq returns non-null are added. The sorted set removes
                    // duplicates across overlapping ranges.
                    ids.Add(id);
                }
            }
        }
    }
}
