/*
 * Maps a lookup type to the subtable object that parses it, passing along this factory, the lookup
 * flag and the offsets. Types 1, 2, 4, 5, 6 and 7 are handled; any other type returns null.
 */
using System.Collections.Generic;

sealed class SubtableFactory : ISampleSource
{
    public SubtableFactory(ByteStreamReader reader, int offset, CompressionMethod method, global::System.Collections.Generic.IDictionary<int, Bit> flags, int count) : base(reader, offset, method, flags, count)
    {
        rti();
    }

    protected internal override CacheBase rtf(int lookupType, int lookupFlag, int[] offsets)
    {
        // Type 9 entries are wrappers. For each offset, the reader skips one field, reads the real
        // lookup type and adds the next value as a relative offset, rewriting the caller's array
        // in place. The type read from the last entry decides the switch, and an empty array stays
        // at 9 and returns null.
        if (lookupType == 9)
        {
            int index = 0;
            while (index < offsets.Length)
            {
                int location = offsets[index];
                rsx.rat((long)location);
                rsx.rbd();
                lookupType = rsx.rbd();
                location += rsx.rbh();
                offsets[index] = location;
                index++;
            }
        }

        switch (lookupType)
        {
            case 1:
                return new avb(this, lookupFlag, offsets);
            case 2:
                return new gq(this, lookupFlag, offsets);
            case 4:
                return new bkp(this, lookupFlag, offsets);
            case 5:
                return new dnz(this, lookupFlag, offsets);
            case 6:
                return new cdb(this, lookupFlag, offsets);
            case 7:
                return new cwy(this, lookupFlag, offsets);
            default:
                return null;
        }
    }
}
