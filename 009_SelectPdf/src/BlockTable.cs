/*
 * Fills a per-instance table of code point ranges, each tied to a name from StringResolver.Decode,
 * and offers two lookup helpers beside it. The constructor builds the whole table, keyed by each
 * range's first code point, so it is complete before any caller can read it. FindSortedIndex is a
 * binary search over a sorted int array that the caller supplies, using a char key, and it never
 * touches Blocks. IsFormatCharacter is static and needs no instance. It answers from one fixed
 * numeric range, the shared formatCharacters array and one single value. The only state the
 * helpers share is formatCharacters, and only the static method reads it.
 */
using System;
using System.Collections.Generic;

/// <summary>
/// Each instance owns its own Blocks dictionary, rebuilt from scratch when the instance is created,
/// so every construction costs 291 dictionary inserts and 291 Decode calls.
/// </summary>
internal sealed class BlockTable
{
    /// <summary>
    /// Shared by every instance and read only by IsFormatCharacter, which searches it with
    /// Array.BinarySearch. The values must stay in ascending order, or the search can miss values
    /// that are present. Only code points up to 917535 are ever looked up here.
    /// </summary>
    private static int[] formatCharacters;
    /// <summary>
    /// Maps the first code point of each range to its FrameRecord, and the key always equals the
    /// record's second constructor argument. Lookup works only on exact range starts, so a code
    /// point inside a range, such as 200, finds nothing directly; it must first be reduced to its
    /// start, 128. The field is internal and mutable, so other code in the assembly can change
    /// entries after construction.
    /// </summary>
    internal Dictionary<int, FrameRecord> Blocks = new Dictionary<int, FrameRecord>();
    /// <summary>
    /// The constructor does nothing but fill Blocks, so a new table always holds the full set of
    /// ranges. An exception from Decode or from a duplicate key aborts construction.
    /// </summary>
    internal BlockTable() => InitializeBlocks();

    /// <summary>
    /// Binary search over an ascending array, with the char value widened to int for every
    /// comparison. An exact match returns its index at once. On a miss, the loop ends with low
    /// above high and the method returns one less than the last midpoint probed. Example with
    /// sorted {10, 20, 30} and value 25: mid is 1 and 25 &gt; 20, so low becomes 2; mid is 2 and 25
    /// &lt; 30, so high becomes 1; the loop ends and the result is 2 - 1 = 1. Because the key is a
    /// char, only values up to 65535 can be searched.
    /// </summary>
    internal int FindSortedIndex(int[] sorted, char value)
    {
        // low and high are inclusive bounds, so an array of length n starts with high at n - 1.
        int low = 0;
        int high = sorted.Length - 1;
        // Declared outside the loop because the miss path after the loop reads its final value.
        int mid = 0;
        // A do-while runs the body once before testing low <= high, so a one-element array is
        // always probed.
        do
        {
            // Adding half the span to low keeps the intermediate sum within int range, which low +
            // high could exceed on very large arrays.
            mid = low + (high - low)/2;
            // When neither comparison holds, the value equals sorted[mid] and the window is left
            // unchanged. The equality test below must therefore return before the loop condition
            // is checked again, or the loop would probe the same element forever.
            if (value > sorted[mid])
                low = mid + 1;
            else if (value < sorted[mid])
                high = mid - 1;
            // Still compares the element at the same mid, even though low or high may have just
            // moved. This is the only exit that returns a found index.
            if (sorted[mid] == value)
                return mid;
        } while (low <= high);
        // Reached only when no element equals value. The prefix decrement gives one slot left of
        // the final probe, so if that probe was index 0 the result is -1.
        return --mid;
    }

    /// <summary>
    /// Adds the ranges in ascending order of start. Dictionary.Add throws ArgumentException on a
    /// repeated key, so a new entry needs a start that is not already present. Several ranges pass
    /// the same Decode argument and so share one name while staying separate entries. Some spans
    /// are covered by no entry at all, and a code point in such a gap belongs to no range.
    /// </summary>
    private void InitializeBlocks()
    {
        // The first four entries split 0 to 591 into adjacent ranges that all pass one Decode
        // argument, so they resolve to one name. Each range's end is one less than the next
        // entry's start.
        Blocks.Add(0, new FrameRecord(StringResolver.Decode(-75609906), 0, 127));
        Blocks.Add(128, new FrameRecord(StringResolver.Decode(-75609906), 128, 255));
        Blocks.Add(256, new FrameRecord(StringResolver.Decode(-75609906), 256, 383));
        Blocks.Add(384, new FrameRecord(StringResolver.Decode(-75609906), 384, 591));
        Blocks.Add(592, new FrameRecord(StringResolver.Decode(-75609894), 592, 687));
        Blocks.Add(688, new FrameRecord(StringResolver.Decode(-75609873), 688, 767));
        Blocks.Add(768, new FrameRecord(StringResolver.Decode(-75609970), 768, 879));
        Blocks.Add(880, new FrameRecord(StringResolver.Decode(-75609940), 880, 1023));
        Blocks.Add(1024, new FrameRecord(StringResolver.Decode(-75609929), 1024, 1279));
        // 1280 to 1327 passes the same argument as the entry at 1024, so two adjacent ranges share
        // a name.
        Blocks.Add(1280, new FrameRecord(StringResolver.Decode(-75609929), 1280, 1327));
        Blocks.Add(1328, new FrameRecord(StringResolver.Decode(-75610042), 1328, 1423));
        Blocks.Add(1424, new FrameRecord(StringResolver.Decode(-75610031), 1424, 1535));
        Blocks.Add(1536, new FrameRecord(StringResolver.Decode(-75610014), 1536, 1791));
        Blocks.Add(1792, new FrameRecord(StringResolver.Decode(-75609985), 1792, 1871));
        // 1872 to 1919 uses the same argument as 1536 to 1791, even though the entry at 1792 lies
        // between them. Ranges sharing a name need not be adjacent.
        Blocks.Add(1872, new FrameRecord(StringResolver.Decode(-75610014), 1872, 1919));
        Blocks.Add(1920, new FrameRecord(StringResolver.Decode(-75610104), 1920, 1983));
        Blocks.Add(1984, new FrameRecord(StringResolver.Decode(-75610107), 1984, 2047));
        Blocks.Add(2048, new FrameRecord(StringResolver.Decode(-75610093), 2048, 2111));
        Blocks.Add(2112, new FrameRecord(StringResolver.Decode(-75610077), 2112, 2143));
        Blocks.Add(2144, new FrameRecord(StringResolver.Decode(-75609985), 2144, 2159));
        // No entry covers 2160 to 2207: the previous entry ends at 2159 and this one starts at
        // 2208.
        Blocks.Add(2208, new FrameRecord(StringResolver.Decode(-75610014), 2208, 2303));
        Blocks.Add(2304, new FrameRecord(StringResolver.Decode(-75610051), 2304, 2431));
        Blocks.Add(2432, new FrameRecord(StringResolver.Decode(-75609662), 2432, 2559));
        Blocks.Add(2560, new FrameRecord(StringResolver.Decode(-75609636), 2560, 2687));
        Blocks.Add(2688, new FrameRecord(StringResolver.Decode(-75609617), 2688, 2815));
        Blocks.Add(2816, new FrameRecord(StringResolver.Decode(-75609602), 2816, 2943));
        Blocks.Add(2944, new FrameRecord(StringResolver.Decode(-75609718), 2944, 3071));
        Blocks.Add(3072, new FrameRecord(StringResolver.Decode(-75609722), 3072, 3199));
        Blocks.Add(3200, new FrameRecord(StringResolver.Decode(-75609709), 3200, 3327));
        Blocks.Add(3328, new FrameRecord(StringResolver.Decode(-75609683), 3328, 3455));
        Blocks.Add(3456, new FrameRecord(StringResolver.Decode(-75609667), 3456, 3583));
        Blocks.Add(3584, new FrameRecord(StringResolver.Decode(-75609777), 3584, 3711));
        Blocks.Add(3712, new FrameRecord(StringResolver.Decode(-75609766), 3712, 3839));
        Blocks.Add(3840, new FrameRecord(StringResolver.Decode(-75609776), 3840, 4095));
        Blocks.Add(4096, new FrameRecord(StringResolver.Decode(-75609758), 4096, 4255));
        Blocks.Add(4256, new FrameRecord(StringResolver.Decode(-75609732), 4256, 4351));
        Blocks.Add(4352, new FrameRecord(StringResolver.Decode(-75609841), 4352, 4607));
        Blocks.Add(4608, new FrameRecord(StringResolver.Decode(-75609832), 4608, 4991));
        Blocks.Add(4992, new FrameRecord(StringResolver.Decode(-75609813), 4992, 5023));
        Blocks.Add(5024, new FrameRecord(StringResolver.Decode(-75609807), 5024, 5119));
        Blocks.Add(5120, new FrameRecord(StringResolver.Decode(-75610432), 5120, 5759));
        Blocks.Add(5760, new FrameRecord(StringResolver.Decode(-75610413), 5760, 5791));
        Blocks.Add(5792, new FrameRecord(StringResolver.Decode(-75610385), 5792, 5887));
        Blocks.Add(5888, new FrameRecord(StringResolver.Decode(-75610373), 5888, 5919));
        Blocks.Add(5920, new FrameRecord(StringResolver.Decode(-75610379), 5920, 5951));
        Blocks.Add(5952, new FrameRecord(StringResolver.Decode(-75610489), 5952, 5983));
        Blocks.Add(5984, new FrameRecord(StringResolver.Decode(-75610477), 5984, 6015));
        Blocks.Add(6016, new FrameRecord(StringResolver.Decode(-75610462), 6016, 6143));
        Blocks.Add(6144, new FrameRecord(StringResolver.Decode(-75610434), 6144, 6319));
        Blocks.Add(6320, new FrameRecord(StringResolver.Decode(-75610432), 6320, 6399));
        Blocks.Add(6400, new FrameRecord(StringResolver.Decode(-75610546), 6400, 6479));
        Blocks.Add(6480, new FrameRecord(StringResolver.Decode(-75610534), 6480, 6527));
        Blocks.Add(6528, new FrameRecord(StringResolver.Decode(-75610537), 6528, 6623));
        Blocks.Add(6624, new FrameRecord(StringResolver.Decode(-75610523), 6624, 6655));
        Blocks.Add(6656, new FrameRecord(StringResolver.Decode(-75610615), 6656, 6687));
        Blocks.Add(6688, new FrameRecord(StringResolver.Decode(-75610600), 6688, 6831));
        Blocks.Add(6832, new FrameRecord(StringResolver.Decode(-75610581), 6832, 6911));
        Blocks.Add(6912, new FrameRecord(StringResolver.Decode(-75610573), 6912, 7039));
        Blocks.Add(7040, new FrameRecord(StringResolver.Decode(-75610174), 7040, 7103));
        Blocks.Add(7104, new FrameRecord(StringResolver.Decode(-75610158), 7104, 7167));
        Blocks.Add(7168, new FrameRecord(StringResolver.Decode(-75610130), 7168, 7247));
        Blocks.Add(7248, new FrameRecord(StringResolver.Decode(-75610117), 7248, 7295));
        // 7296 to 7311 reuses the argument of the entries at 1024 and 1280, far below it.
        Blocks.Add(7296, new FrameRecord(StringResolver.Decode(-75609929), 7296, 7311));
        Blocks.Add(7312, new FrameRecord(StringResolver.Decode(-75609732), 7312, 7359));
        Blocks.Add(7360, new FrameRecord(StringResolver.Decode(-75610174), 7360, 7375));
        Blocks.Add(7376, new FrameRecord(StringResolver.Decode(-75610230), 7376, 7423));
        Blocks.Add(7424, new FrameRecord(StringResolver.Decode(-75610211), 7424, 7551));
        Blocks.Add(7552, new FrameRecord(StringResolver.Decode(-75610211), 7552, 7615));
        Blocks.Add(7616, new FrameRecord(StringResolver.Decode(-75610581), 7616, 7679));
        Blocks.Add(7680, new FrameRecord(StringResolver.Decode(-75609906), 7680, 7935));
        Blocks.Add(7936, new FrameRecord(StringResolver.Decode(-75610196), 7936, 8191));
        Blocks.Add(8192, new FrameRecord(StringResolver.Decode(-75610184), 8192, 8303));
        Blocks.Add(8304, new FrameRecord(StringResolver.Decode(-75610298), 8304, 8351));
        Blocks.Add(8352, new FrameRecord(StringResolver.Decode(-75610268), 8352, 8399));
        Blocks.Add(8400, new FrameRecord(StringResolver.Decode(-75610581), 8400, 8447));
        Blocks.Add(8448, new FrameRecord(StringResolver.Decode(-75610353), 8448, 8527));
        Blocks.Add(8528, new FrameRecord(StringResolver.Decode(-75610348), 8528, 8591));
        Blocks.Add(8592, new FrameRecord(StringResolver.Decode(-75610309), 8592, 8703));
        Blocks.Add(8704, new FrameRecord(StringResolver.Decode(-75610316), 8704, 8959));
        Blocks.Add(8960, new FrameRecord(StringResolver.Decode(-75610940), 8960, 9215));
        Blocks.Add(9216, new FrameRecord(StringResolver.Decode(-75610904), 9216, 9279));
        Blocks.Add(9280, new FrameRecord(StringResolver.Decode(-75610893), 9280, 9311));
        Blocks.Add(9312, new FrameRecord(StringResolver.Decode(-75610985), 9312, 9471));
        Blocks.Add(9472, new FrameRecord(StringResolver.Decode(-75610960), 9472, 9599));
        Blocks.Add(9600, new FrameRecord(StringResolver.Decode(-75611066), 9600, 9631));
        Blocks.Add(9632, new FrameRecord(StringResolver.Decode(-75611029), 9632, 9727));
        Blocks.Add(9728, new FrameRecord(StringResolver.Decode(-75610940), 9728, 9983));
        Blocks.Add(9984, new FrameRecord(StringResolver.Decode(-75611022), 9984, 10175));
        Blocks.Add(10176, new FrameRecord(StringResolver.Decode(-75610940), 10176, 10223));
        Blocks.Add(10224, new FrameRecord(StringResolver.Decode(-75611123), 10224, 10239));
        Blocks.Add(10240, new FrameRecord(StringResolver.Decode(-75611120), 10240, 10495));
        Blocks.Add(10496, new FrameRecord(StringResolver.Decode(-75611123), 10496, 10623));
        Blocks.Add(10624, new FrameRecord(StringResolver.Decode(-75610940), 10624, 10751));
        Blocks.Add(10752, new FrameRecord(StringResolver.Decode(-75611123), 10752, 11007));
        Blocks.Add(11008, new FrameRecord(StringResolver.Decode(-75610940), 11008, 11263));
        Blocks.Add(11264, new FrameRecord(StringResolver.Decode(-75611077), 11264, 11359));
        Blocks.Add(11360, new FrameRecord(StringResolver.Decode(-75609906), 11360, 11391));
        Blocks.Add(11392, new FrameRecord(StringResolver.Decode(-75610680), 11392, 11519));
        Blocks.Add(11520, new FrameRecord(StringResolver.Decode(-75610683), 11520, 11567));
        Blocks.Add(11568, new FrameRecord(StringResolver.Decode(-75610653), 11568, 11647));
        Blocks.Add(11648, new FrameRecord(StringResolver.Decode(-75610638), 11648, 11743));
        Blocks.Add(11744, new FrameRecord(StringResolver.Decode(-75609929), 11744, 11775));
        Blocks.Add(11776, new FrameRecord(StringResolver.Decode(-75611123), 11776, 11903));
        Blocks.Add(11904, new FrameRecord(StringResolver.Decode(-75610726), 11904, 12031));
        Blocks.Add(12032, new FrameRecord(StringResolver.Decode(-75610736), 12032, 12255));
        // Another gap: 12256 to 12271 has no entry.
        Blocks.Add(12272, new FrameRecord(StringResolver.Decode(-75610694), 12272, 12287));
        Blocks.Add(12288, new FrameRecord(StringResolver.Decode(-75610726), 12288, 12351));
        Blocks.Add(12352, new FrameRecord(StringResolver.Decode(-75610808), 12352, 12447));
        Blocks.Add(12448, new FrameRecord(StringResolver.Decode(-75610789), 12448, 12543));
        Blocks.Add(12544, new FrameRecord(StringResolver.Decode(-75610774), 12544, 12591));
        Blocks.Add(12592, new FrameRecord(StringResolver.Decode(-75609841), 12592, 12687));
        Blocks.Add(12688, new FrameRecord(StringResolver.Decode(-75610779), 12688, 12703));
        Blocks.Add(12704, new FrameRecord(StringResolver.Decode(-75610762), 12704, 12735));
        Blocks.Add(12736, new FrameRecord(StringResolver.Decode(-75610726), 12736, 12783));
        Blocks.Add(12784, new FrameRecord(StringResolver.Decode(-75610789), 12784, 12799));
        Blocks.Add(12800, new FrameRecord(StringResolver.Decode(-75610726), 12800, 13055));
        Blocks.Add(13056, new FrameRecord(StringResolver.Decode(-75610726), 13056, 13311));
        // One entry spans all of 13312 to 19903. Width costs nothing extra, because only the start
        // is stored as the key.
        Blocks.Add(13312, new FrameRecord(StringResolver.Decode(-75610726), 13312, 19903));
        Blocks.Add(19904, new FrameRecord(StringResolver.Decode(-75610850), 19904, 19967));
        // 19968 to 40959 is also a single entry, with the same Decode argument as the entry at
        // 13312.
        Blocks.Add(19968, new FrameRecord(StringResolver.Decode(-75610726), 19968, 40959));
        Blocks.Add(40960, new FrameRecord(StringResolver.Decode(-75610837), 40960, 42127));
        Blocks.Add(42128, new FrameRecord(StringResolver.Decode(-75610837), 42128, 42191));
        Blocks.Add(42192, new FrameRecord(StringResolver.Decode(-75610848), 42192, 42239));
        Blocks.Add(42240, new FrameRecord(StringResolver.Decode(-75610817), 42240, 42559));
        Blocks.Add(42560, new FrameRecord(StringResolver.Decode(-75609929), 42560, 42655));
        Blocks.Add(42656, new FrameRecord(StringResolver.Decode(-75610827), 42656, 42751));
        Blocks.Add(42752, new FrameRecord(StringResolver.Decode(-75611455), 42752, 42783));
        Blocks.Add(42784, new FrameRecord(StringResolver.Decode(-75609906), 42784, 43007));
        Blocks.Add(43008, new FrameRecord(StringResolver.Decode(-75611411), 43008, 43055));
        Blocks.Add(43056, new FrameRecord(StringResolver.Decode(-75611408), 43056, 43071));
        Blocks.Add(43072, new FrameRecord(StringResolver.Decode(-75611513), 43072, 43135));
        Blocks.Add(43136, new FrameRecord(StringResolver.Decode(-75611501), 43136, 43231));
        Blocks.Add(43232, new FrameRecord(StringResolver.Decode(-75610051), 43232, 43263));
        Blocks.Add(43264, new FrameRecord(StringResolver.Decode(-75611488), 43264, 43311));
        Blocks.Add(43312, new FrameRecord(StringResolver.Decode(-75611469), 43312, 43359));
        Blocks.Add(43360, new FrameRecord(StringResolver.Decode(-75609841), 43360, 43391));
        Blocks.Add(43392, new FrameRecord(StringResolver.Decode(-75611572), 43392, 43487));
        Blocks.Add(43488, new FrameRecord(StringResolver.Decode(-75609758), 43488, 43519));
        Blocks.Add(43520, new FrameRecord(StringResolver.Decode(-75611553), 43520, 43615));
        Blocks.Add(43616, new FrameRecord(StringResolver.Decode(-75609758), 43616, 43647));
        Blocks.Add(43648, new FrameRecord(StringResolver.Decode(-75611542), 43648, 43743));
        Blocks.Add(43744, new FrameRecord(StringResolver.Decode(-75611547), 43744, 43775));
        Blocks.Add(43776, new FrameRecord(StringResolver.Decode(-75609832), 43776, 43823));
        Blocks.Add(43824, new FrameRecord(StringResolver.Decode(-75609906), 43824, 43887));
        Blocks.Add(43888, new FrameRecord(StringResolver.Decode(-75609807), 43888, 43967));
        Blocks.Add(43968, new FrameRecord(StringResolver.Decode(-75611547), 43968, 44031));
        // 44032 to 55215 and the following 55216 to 55295 pass the same Decode argument, so the
        // split does not change the name.
        Blocks.Add(44032, new FrameRecord(StringResolver.Decode(-75609841), 44032, 55215));
        Blocks.Add(55216, new FrameRecord(StringResolver.Decode(-75609841), 55216, 55295));
        // The three entries from 55296 to 57343 share one Decode argument and cover that span with
        // no gap.
        Blocks.Add(55296, new FrameRecord(StringResolver.Decode(-75611530), 55296, 56191));
        Blocks.Add(56192, new FrameRecord(StringResolver.Decode(-75611530), 56192, 56319));
        Blocks.Add(56320, new FrameRecord(StringResolver.Decode(-75611530), 56320, 57343));
        Blocks.Add(57344, new FrameRecord(StringResolver.Decode(-75611641), 57344, 63743));
        Blocks.Add(63744, new FrameRecord(StringResolver.Decode(-75610726), 63744, 64255));
        Blocks.Add(64256, new FrameRecord(StringResolver.Decode(-75611602), 64256, 64335));
        // Shares its Decode argument with the entries at 1536, 2208, 65136 and 126464.
        Blocks.Add(64336, new FrameRecord(StringResolver.Decode(-75610014), 64336, 65023));
        Blocks.Add(65024, new FrameRecord(StringResolver.Decode(-75611585), 65024, 65039));
        Blocks.Add(65040, new FrameRecord(StringResolver.Decode(-75611195), 65040, 65055));
        Blocks.Add(65056, new FrameRecord(StringResolver.Decode(-75611154), 65056, 65071));
        Blocks.Add(65072, new FrameRecord(StringResolver.Decode(-75610726), 65072, 65103));
        Blocks.Add(65104, new FrameRecord(StringResolver.Decode(-75611147), 65104, 65135));
        Blocks.Add(65136, new FrameRecord(StringResolver.Decode(-75610014), 65136, 65279));
        Blocks.Add(65280, new FrameRecord(StringResolver.Decode(-75611245), 65280, 65519));
        // The last entry whose values fit in a char, ending at 65535.
        Blocks.Add(65520, new FrameRecord(StringResolver.Decode(-75611209), 65520, 65535));
        // From here on, starts exceed 65535. They are valid keys in this int dictionary but cannot
        // be passed as the char value of FindSortedIndex.
        Blocks.Add(65536, new FrameRecord(StringResolver.Decode(-75611322), 65536, 65663));
        Blocks.Add(65664, new FrameRecord(StringResolver.Decode(-75611322), 65664, 65791));
        Blocks.Add(65792, new FrameRecord(StringResolver.Decode(-75611309), 65792, 65855));
        Blocks.Add(65856, new FrameRecord(StringResolver.Decode(-75611284), 65856, 65935));
        Blocks.Add(65936, new FrameRecord(StringResolver.Decode(-75611284), 65936, 65999));
        Blocks.Add(66000, new FrameRecord(StringResolver.Decode(-75611266), 66000, 66047));
        // 66048 to 66175 is left unmapped between the previous entry and this one.
        Blocks.Add(66176, new FrameRecord(StringResolver.Decode(-75611383), 66176, 66207));
        Blocks.Add(66208, new FrameRecord(StringResolver.Decode(-75611366), 66208, 66271));
        Blocks.Add(66272, new FrameRecord(StringResolver.Decode(-75610680), 66272, 66303));
        Blocks.Add(66304, new FrameRecord(StringResolver.Decode(-75518066), 66304, 66351));
        Blocks.Add(66352, new FrameRecord(StringResolver.Decode(-75611369), 66352, 66383));
        Blocks.Add(66384, new FrameRecord(StringResolver.Decode(-75611360), 66384, 66431));
        Blocks.Add(66432, new FrameRecord(StringResolver.Decode(-75611331), 66432, 66463));
        Blocks.Add(66464, new FrameRecord(StringResolver.Decode(-75611956), 66464, 66527));
        Blocks.Add(66560, new FrameRecord(StringResolver.Decode(-75611938), 66560, 66639));
        Blocks.Add(66640, new FrameRecord(StringResolver.Decode(-75611928), 66640, 66687));
        Blocks.Add(66688, new FrameRecord(StringResolver.Decode(-75611910), 66688, 66735));
        Blocks.Add(66736, new FrameRecord(StringResolver.Decode(-75611916), 66736, 66815));
        Blocks.Add(66816, new FrameRecord(StringResolver.Decode(-75612032), 66816, 66863));
        Blocks.Add(66864, new FrameRecord(StringResolver.Decode(-75612014), 66864, 66927));
        Blocks.Add(67072, new FrameRecord(StringResolver.Decode(-75611973), 67072, 67455));
        Blocks.Add(67584, new FrameRecord(StringResolver.Decode(-75612086), 67584, 67647));
        Blocks.Add(67648, new FrameRecord(StringResolver.Decode(-75612078), 67648, 67679));
        Blocks.Add(67680, new FrameRecord(StringResolver.Decode(-75612059), 67680, 67711));
        Blocks.Add(67712, new FrameRecord(StringResolver.Decode(-75612043), 67712, 67759));
        Blocks.Add(67808, new FrameRecord(StringResolver.Decode(-75612155), 67808, 67839));
        Blocks.Add(67840, new FrameRecord(StringResolver.Decode(-75612138), 67840, 67871));
        Blocks.Add(67872, new FrameRecord(StringResolver.Decode(-75612121), 67872, 67903));
        Blocks.Add(67968, new FrameRecord(StringResolver.Decode(-75612112), 67968, 67999));
        Blocks.Add(68000, new FrameRecord(StringResolver.Decode(-75611681), 68000, 68095));
        Blocks.Add(68096, new FrameRecord(StringResolver.Decode(-75611674), 68096, 68191));
        Blocks.Add(68192, new FrameRecord(StringResolver.Decode(-75611657), 68192, 68223));
        Blocks.Add(68224, new FrameRecord(StringResolver.Decode(-75611745), 68224, 68255));
        Blocks.Add(68288, new FrameRecord(StringResolver.Decode(-75611737), 68288, 68351));
        Blocks.Add(68352, new FrameRecord(StringResolver.Decode(-75611724), 68352, 68415));
        Blocks.Add(68416, new FrameRecord(StringResolver.Decode(-75611834), 68416, 68447));
        Blocks.Add(68448, new FrameRecord(StringResolver.Decode(-75611805), 68448, 68479));
        Blocks.Add(68480, new FrameRecord(StringResolver.Decode(-75611889), 68480, 68527));
        Blocks.Add(68608, new FrameRecord(StringResolver.Decode(-75611887), 68608, 68687));
        Blocks.Add(68736, new FrameRecord(StringResolver.Decode(-75611866), 68736, 68863));
        Blocks.Add(68864, new FrameRecord(StringResolver.Decode(-75596086), 68864, 68927));
        Blocks.Add(69216, new FrameRecord(StringResolver.Decode(-75596068), 69216, 69247));
        Blocks.Add(69376, new FrameRecord(StringResolver.Decode(-75596037), 69376, 69423));
        Blocks.Add(69424, new FrameRecord(StringResolver.Decode(-75596151), 69424, 69487));
        Blocks.Add(69632, new FrameRecord(StringResolver.Decode(-75596133), 69632, 69759));
        Blocks.Add(69760, new FrameRecord(StringResolver.Decode(-75596140), 69760, 69839));
        Blocks.Add(69840, new FrameRecord(StringResolver.Decode(-75596127), 69840, 69887));
        Blocks.Add(69888, new FrameRecord(StringResolver.Decode(-75596108), 69888, 69967));
        Blocks.Add(69968, new FrameRecord(StringResolver.Decode(-75596223), 69968, 70015));
        Blocks.Add(70016, new FrameRecord(StringResolver.Decode(-75596208), 70016, 70111));
        Blocks.Add(70112, new FrameRecord(StringResolver.Decode(-75609667), 70112, 70143));
        Blocks.Add(70144, new FrameRecord(StringResolver.Decode(-75596190), 70144, 70223));
        Blocks.Add(70272, new FrameRecord(StringResolver.Decode(-75596161), 70272, 70319));
        Blocks.Add(70320, new FrameRecord(StringResolver.Decode(-75596279), 70320, 70399));
        Blocks.Add(70400, new FrameRecord(StringResolver.Decode(-75596263), 70400, 70527));
        Blocks.Add(70656, new FrameRecord(StringResolver.Decode(-75596245), 70656, 70783));
        Blocks.Add(70784, new FrameRecord(StringResolver.Decode(-75596250), 70784, 70879));
        Blocks.Add(71040, new FrameRecord(StringResolver.Decode(-75596240), 71040, 71167));
        Blocks.Add(71168, new FrameRecord(StringResolver.Decode(-75595838), 71168, 71263));
        Blocks.Add(71264, new FrameRecord(StringResolver.Decode(-75610434), 71264, 71295));
        Blocks.Add(71296, new FrameRecord(StringResolver.Decode(-75595815), 71296, 71375));
        Blocks.Add(71424, new FrameRecord(StringResolver.Decode(-75595819), 71424, 71487));
        Blocks.Add(71680, new FrameRecord(StringResolver.Decode(-75595808), 71680, 71759));
        Blocks.Add(71840, new FrameRecord(StringResolver.Decode(-75595780), 71840, 71935));
        Blocks.Add(72192, new FrameRecord(StringResolver.Decode(-75595902), 72192, 72271));
        Blocks.Add(72272, new FrameRecord(StringResolver.Decode(-75595883), 72272, 72367));
        Blocks.Add(72384, new FrameRecord(StringResolver.Decode(-75595865), 72384, 72447));
        Blocks.Add(72704, new FrameRecord(StringResolver.Decode(-75595851), 72704, 72815));
        Blocks.Add(72816, new FrameRecord(StringResolver.Decode(-75595963), 72816, 72895));
        Blocks.Add(72960, new FrameRecord(StringResolver.Decode(-75595945), 72960, 73055));
        Blocks.Add(73056, new FrameRecord(StringResolver.Decode(-75595909), 73056, 73135));
        Blocks.Add(73440, new FrameRecord(StringResolver.Decode(-75596017), 73440, 73471));
        Blocks.Add(73728, new FrameRecord(StringResolver.Decode(-75596007), 73728, 74751));
        Blocks.Add(74752, new FrameRecord(StringResolver.Decode(-75595991), 74752, 74879));
        Blocks.Add(74880, new FrameRecord(StringResolver.Decode(-75596607), 74880, 75087));
        // Starts jump from an end of 75087 to 77824, so 75088 to 77823 is unmapped.
        Blocks.Add(77824, new FrameRecord(StringResolver.Decode(-75596576), 77824, 78895));
        Blocks.Add(82944, new FrameRecord(StringResolver.Decode(-75596657), 82944, 83583));
        Blocks.Add(92160, new FrameRecord(StringResolver.Decode(-75596629), 92160, 92735));
        Blocks.Add(92736, new FrameRecord(StringResolver.Decode(-75596622), 92736, 92783));
        Blocks.Add(92880, new FrameRecord(StringResolver.Decode(-75596728), 92880, 92927));
        Blocks.Add(92928, new FrameRecord(StringResolver.Decode(-75596712), 92928, 93071));
        Blocks.Add(93760, new FrameRecord(StringResolver.Decode(-75596689), 93760, 93855));
        Blocks.Add(93952, new FrameRecord(StringResolver.Decode(-75596675), 93952, 94111));
        Blocks.Add(94176, new FrameRecord(StringResolver.Decode(-75610694), 94176, 94207));
        Blocks.Add(94208, new FrameRecord(StringResolver.Decode(-75596792), 94208, 100351));
        Blocks.Add(100352, new FrameRecord(StringResolver.Decode(-75596792), 100352, 101119));
        Blocks.Add(110592, new FrameRecord(StringResolver.Decode(-75596795), 110592, 110847));
        Blocks.Add(110848, new FrameRecord(StringResolver.Decode(-75596795), 110848, 110895));
        Blocks.Add(110960, new FrameRecord(StringResolver.Decode(-75596784), 110960, 111359));
        Blocks.Add(113664, new FrameRecord(StringResolver.Decode(-75596756), 113664, 113823));
        Blocks.Add(113824, new FrameRecord(StringResolver.Decode(-75596737), 113824, 113839));
        Blocks.Add(118784, new FrameRecord(StringResolver.Decode(-75596337), 118784, 119039));
        Blocks.Add(119040, new FrameRecord(StringResolver.Decode(-75596305), 119040, 119295));
        Blocks.Add(119296, new FrameRecord(StringResolver.Decode(-75610196), 119296, 119375));
        Blocks.Add(119520, new FrameRecord(StringResolver.Decode(-75596303), 119520, 119551));
        Blocks.Add(119552, new FrameRecord(StringResolver.Decode(-75596390), 119552, 119647));
        Blocks.Add(119648, new FrameRecord(StringResolver.Decode(-75596378), 119648, 119679));
        // Shares its Decode argument with the entry at 127232.
        Blocks.Add(119808, new FrameRecord(StringResolver.Decode(-75596478), 119808, 120831));
        Blocks.Add(120832, new FrameRecord(StringResolver.Decode(-75596463), 120832, 121519));
        Blocks.Add(122880, new FrameRecord(StringResolver.Decode(-75596418), 122880, 122927));
        Blocks.Add(124928, new FrameRecord(StringResolver.Decode(-75596518), 124928, 125151));
        Blocks.Add(125184, new FrameRecord(StringResolver.Decode(-75596498), 125184, 125279));
        Blocks.Add(126064, new FrameRecord(StringResolver.Decode(-75596486), 126064, 126143));
        Blocks.Add(126464, new FrameRecord(StringResolver.Decode(-75610014), 126464, 126719));
        Blocks.Add(126976, new FrameRecord(StringResolver.Decode(-75597120), 126976, 127023));
        Blocks.Add(127024, new FrameRecord(StringResolver.Decode(-75597100), 127024, 127135));
        Blocks.Add(127136, new FrameRecord(StringResolver.Decode(-75597061), 127136, 127231));
        Blocks.Add(127232, new FrameRecord(StringResolver.Decode(-75596478), 127232, 127487));
        Blocks.Add(127488, new FrameRecord(StringResolver.Decode(-75610694), 127488, 127743));
        Blocks.Add(127744, new FrameRecord(StringResolver.Decode(-75597169), 127744, 128511));
        Blocks.Add(128512, new FrameRecord(StringResolver.Decode(-75597125), 128512, 128591));
        Blocks.Add(128592, new FrameRecord(StringResolver.Decode(-75597237), 128592, 128639));
        Blocks.Add(128640, new FrameRecord(StringResolver.Decode(-75597231), 128640, 128767));
        Blocks.Add(128768, new FrameRecord(StringResolver.Decode(-75597199), 128768, 128895));
        Blocks.Add(128896, new FrameRecord(StringResolver.Decode(-75597282), 128896, 129023));
        Blocks.Add(129024, new FrameRecord(StringResolver.Decode(-75611123), 129024, 129279));
        Blocks.Add(129280, new FrameRecord(StringResolver.Decode(-75611123), 129280, 129535));
        Blocks.Add(129536, new FrameRecord(StringResolver.Decode(-75597250), 129536, 129647));
        // The six entries from 131072 to 195103 all pass the same Decode argument. There are gaps
        // between some of them, such as 173792 to 173823.
        Blocks.Add(131072, new FrameRecord(StringResolver.Decode(-75610726), 131072, 173791));
        Blocks.Add(173824, new FrameRecord(StringResolver.Decode(-75610726), 173824, 177983));
        Blocks.Add(177984, new FrameRecord(StringResolver.Decode(-75610726), 177984, 178207));
        Blocks.Add(178208, new FrameRecord(StringResolver.Decode(-75610726), 178208, 183983));
        Blocks.Add(183984, new FrameRecord(StringResolver.Decode(-75610726), 183984, 191471));
        Blocks.Add(194560, new FrameRecord(StringResolver.Decode(-75610726), 194560, 195103));
        // Nothing is mapped between 195104 and 917503.
        Blocks.Add(917504, new FrameRecord(StringResolver.Decode(-75596862), 917504, 917631));
        Blocks.Add(917760, new FrameRecord(StringResolver.Decode(-75596839), 917760, 917999));
        // The last two entries run from 983040 to 1114111 under one Decode argument. 1114111 is
        // the highest code point in the table.
        Blocks.Add(983040, new FrameRecord(StringResolver.Decode(-75596814), 983040, 1048575));
        Blocks.Add(1048576, new FrameRecord(StringResolver.Decode(-75596814), 1048576, 1114111));
    }

    /// <summary>
    /// Returns true for 917536 through 917631, for 173, and for any code point up to 917535 that is
    /// found in formatCharacters; everything else gives false. Examples: 917540 gives true without
    /// a search, 917700 gives false without a search, and 173 gives true even if formatCharacters
    /// lacks it.
    /// </summary>
    internal static bool IsFormatCharacter(int codePoint)
    {
        bool flag = false;
        // 917535 itself is not greater than 917535, so it goes to the array search. Larger values
        // skip the search entirely, so formatCharacters only needs to hold values up to 917535.
        if (codePoint > 917535)
        {
            // Values of 917632 and above leave flag false, and the else branch is never tried for
            // them.
            if (codePoint < 917632)
                flag = true;
        }
        else if (Array.BinarySearch(formatCharacters, codePoint) > -1)
            flag = true;
        // 173 is accepted after both tests, so it counts whether or not formatCharacters holds it.
        return flag || codePoint == 173;
    }
}
