/*
 * Reads a font's name table and returns names stored in it. ReadFrom must run first: it reads the
 * record count and the offset of the string storage, then creates the records and the per-record
 * string cache. Lookups ask aqeg for records that match platform 3 and the given language and
 * encoding. They decode the first record whose encoding EncodingSelector supports and cache the
 * decoded string for that record.
 */
using System.Collections.Generic;
using System.Text;


using System.IO;


/// <summary>
/// Represents the OpenType Name table.
/// </summary>
internal sealed partial class NameTable2
: StructureNode
{
    #region fields

    private ushort stringOffset;
    private CharacterMetrics[] records;
    private Dictionary<CharacterMetrics, string> cache;

    #endregion // fields

    #region properties

    private string name;

    public override string GetDisplayName()
    {
        // A failed lookup leaves name null, so the search runs again on the next call.
        if (name == null)
        {
            name = FindName(GetSource(),
                (ushort)0x0409, (ushort)1);
        }

        return name;
    }
    #endregion // properties

    #region methods

    private string FindName(BinaryPacketReader a, ushort c, ushort e)
    {
        foreach (CharacterMetrics record in
            aqeg(
                3, // platform ID (Microsoft)
                c, // language ID
                e))  // encoding ID
        {
            Encoding encoding = EncodingSelector.GetEncoding(record.GetSecond());
            // Records with an unsupported encoding are skipped, and null is returned when none
            // qualify.
            if (encoding == null)
            {
                continue;
            }

            return ReadString(a, record, encoding);
        }

        return null;
    }

    private string ReadString(BinaryPacketReader a, CharacterMetrics c, System.Text.Encoding e)
    {
        string result;

        // cached value
        if (!cache.TryGetValue(c, out result))
        {
            // seek stream
            a.PushPosition();
            // The string's absolute offset is the table start plus the storage offset plus the
            // record's own offset, for example 1000 + 96 + 20 = 1116.
            long offset = Offset()
                + stringOffset
                + c.GetSixth();
            a.Seek(offset, System.IO.SeekOrigin.Begin);

            // read string
            byte[] bytes = new byte[c.GetFifth()];
            a.ReadBytes(bytes, c.GetFifth());
            // Restoring the saved position leaves the reader where the caller had it.
            a.PopPosition();
            result = e.GetString(bytes, 0, bytes.Length);

            // cache value
            cache[c] = result;
        }

        return result;
    }

    internal override string GetDisplayNameFor(ushort a, ushort c)
    {
        return FindName(GetSource(), a, c);
    }

    public override void ReadFrom(BinaryPacketReader a)
    {
        ushort record_count = a.ReadUInt16();
        stringOffset = a.ReadUInt16();
        records = new CharacterMetrics[record_count];
        cache = new Dictionary<CharacterMetrics, string>();

        // read records
        for (int i = 0; i < record_count; i++)
        {
            records[i] = new CharacterMetrics();
            records[i].ReadFrom(a);
        }
    }
    #endregion // methods

    #region class LookupEntry

    private sealed class LookupEntry
    {
        #region fields
        public int Offset;
        public ushort LanguageId;
        public ushort PlatformId;
        #endregion // fields
    }
    #endregion // class LookupEntry
}
