/*
 * Decodes compact integers from a bounded byte reader, and provides static helpers that convert
 * between strings, bytes, numeric bit patterns and code points, compare and hash collections, copy
 * and sort arrays, and inspect a stream prefix. ResponseContext holds a header, body and options
 * triple. AttributeTableBuilder starts from an optional attribute table and, on each call, fills
 * in content-type and message-digest entries taken from a parameter dictionary. ChainedTransform
 * builds a cipher once at construction and forwards number transforms to a key-based computation.
 * SectionReader parses two kinds of lookup subtable, each starting at a given table location, from
 * its reader's input, and appends the resulting component to the inherited components list.
 */
using System;
using System.IO;
using System.Text;
using System.Linq;
using System.Collections;
using System.Collections.Generic;

//-------------------BEGIN class: IntReader-------------------
internal sealed class IntReader
{
    /// <summary>
    /// Reads one to three bytes. A first byte from 0 to 252 is the value itself. 255 adds the next
    /// byte to 253, 254 adds the next byte to 506, and 253 is followed by a 16-bit value read as
    /// unsigned. Example: bytes 255, 10 give 263, and bytes 254, 10 give 516.
    /// </summary>
    public static int ReadPackedInt(BoundedByteReader reader)
    {
        int doubleByteMarker = 254;
        int singleByteMarker = 255;
        int baseValue = 253;
        byte first = 0;
        first = reader.ReadByte();
        // The literal 253 switches to a full 16-bit read, so first bytes 253 to 255 are never
        // returned as values themselves.
        if (UnsignedConvert.UnsignedFromByte(first) == 253)
        {
            return UnsignedConvert.UnsignedFromShort(reader.ReadInt16());
        }
        else if (UnsignedConvert.UnsignedFromByte(first) == singleByteMarker)
        {
            return UnsignedConvert.UnsignedFromByte(reader.ReadByte()) + baseValue;
        }
        else if (UnsignedConvert.UnsignedFromByte(first) == doubleByteMarker)
        {
            // The base here is 2 * 253 = 506, so this branch covers 506 to 761 and overlaps the
            // top of the 255 branch.
            return UnsignedConvert.UnsignedFromByte(reader.ReadByte()) + baseValue * 2;
        }
        else
        {
            return UnsignedConvert.UnsignedFromByte(first);
        }
    }
    /// <summary>
    /// Decodes a big-endian base-128 integer. Each byte adds its low 7 bits to the bottom of the
    /// result, and a set high bit means another byte follows. Example: 0x81 0x00 gives 1, then (1
    /// &lt;&lt; 7) | 0 = 128. At most five bytes are read, and if the fifth still has its high bit
    /// set, a DecodeException is thrown.
    /// </summary>
    public static int ReadVarUInt32(BoundedByteReader reader)
    {
        int result = 0;
        for (int index = 0; index < 5; index++)
        {
            byte current = 0;
            current = reader.ReadByte();
            // A first byte of exactly 0x80 is a zero group with a continuation bit, which is a
            // non-minimal encoding, so it is rejected.
            if (index == 0)
            {
                if (UnsignedConvert.UnsignedFromByte(current) == 128)
                {
                    throw new DecodeException(StringTable.Get(-1702961531));
                }
            }
            // -33554432 is 0xFE000000. If any of the top seven bits are already set, the next
            // 7-bit shift would push them out, so the value cannot fit in 32 bits and decoding
            // throws instead.
            if ((result & -33554432) != 0)
            {
                throw new DecodeException(StringTable.Get(-1702961531));
            }
            result = result << 7 | current & 127;
            if ((current & 128) == 0)
            {
                return result;
            }
        }
        throw new DecodeException(StringTable.Get(-1702961531));
    }
}
//-------------------END class: IntReader-------------------

//-------------------BEGIN class: DataHelper-------------------
internal static class DataHelper
{
    /// <summary>The minimum value of a supplementary code point.</summary>
    public static readonly int SurrogateOffset = unchecked((int)(0x10000));

    /// <summary>The minimum value of Character.HIGH_SURROGATE.</summary>
    public static readonly char HighSurrogateStart = '\uD800';

    /// <summary>The minimum value of Character.LOW_SURROGATE.</summary>
    public static readonly char LowSurrogateStart = '\uDC00';

    public static string CharsToString(char[] chars)
    {
        return new string(chars);
    }

    public static string CharsToString(char[] chars, int offset, int length)
    {
        return new string(chars, offset, length);
    }

    /// <summary>
    /// Encoding.UTF8 replaces invalid byte sequences with U+FFFD instead of throwing.
    /// </summary>
    public static string BytesToUtf8String(byte[] bytes, int offset, int length)
    {
        return System.Text.Encoding.UTF8.GetString(bytes, offset, length);
    }

    /// <summary>
    /// The encoding is looked up by name through EncodingFactory on every call.
    /// </summary>
    public static string BytesToString(byte[] bytes, int offset, int length, string encodingName)
    {
        return EncodingFactory.GetEncoding(encodingName).GetString(bytes, offset, length);
    }

    public static string BytesToString(byte[] bytes, int offset, int length, Encoding encoding)
    {
        return encoding.GetString(bytes, offset, length);
    }

    public static string BytesToStringByName(byte[] bytes, string encodingName)
    {
        return BytesToString(bytes, 0, bytes.Length, encodingName);
    }

    public static string BytesToString(byte[] bytes, Encoding encoding)
    {
        return encoding.GetString(bytes);
    }

    public static string BytesToUtf8String(byte[] bytes)
    {
        return BytesToUtf8String(bytes, 0, bytes.Length);
    }

    /// <summary>
    /// Round-trips through BitConverter's byte array. Both directions use the same machine byte
    /// order, so the IEEE 754 bit pattern is kept. Example: 1.0f gives 0x3F800000, which is
    /// 1065353216.
    /// </summary>
    public static int SingleToInt32Bits(float value)
    {
        float input = value;
        return BitConverter.ToInt32(BitConverter.GetBytes(input), 0);
    }

    public static long DoubleToInt64Bits(double value)
    {
        double input = value;
        return BitConverter.ToInt64(BitConverter.GetBytes(input), 0);
    }

    /// <summary>
    /// Inverse of SingleToInt32Bits: 1065353216 gives 1.0f.
    /// </summary>
    public static float Int32BitsToSingle(int value)
    {
        int input = value;
        return BitConverter.ToSingle(BitConverter.GetBytes(input), 0);
    }

    public static double Int64BitsToDouble(long value)
    {
        long input = value;
        return BitConverter.ToDouble(BitConverter.GetBytes(input), 0);
    }

    /// <summary>
    /// Convert.ToString with base 16 writes negative values as two's complement, in lower case with
    /// no prefix, so -1 gives "ffffffff".
    /// </summary>
    public static string Int32ToHexString(int value)
    {
        int input = value;
        return Convert.ToString(input, 16);
    }

    public static string Int32ToOctalString(int value)
    {
        int input = value;
        return Convert.ToString(input, 8);
    }

    /// <summary>
    /// The same reference, including two nulls, is equal, and exactly one null is not. Otherwise
    /// the counts must match and every key-value pair of the first, compared with KeyValuePair's
    /// default equality, must also appear in the second.
    /// </summary>
    public static bool DictionaryEquals<TKey, TValue>(IDictionary<TKey, TValue> first, IDictionary<TKey, TValue> second)
    {
        if (object.ReferenceEquals(first, second))
        {
            return true;
        }
        if (first == null || second == null)
        {
            return false;
        }
        return first.Count == second.Count && !first.Except(second).Any();
    }

    /// <summary>
    /// Sums the hash codes of all pairs, so the result does not depend on enumeration order, which
    /// keeps it consistent with DictionaryEquals. A null or empty dictionary gives 0.
    /// </summary>
    public static int DictionaryHashCode<TKey, TValue>(IDictionary<TKey, TValue> dictionary)
    {
        KeyValuePair<TKey, TValue> current = default(KeyValuePair<TKey, TValue>);
        int hash = 0;
        if (dictionary != null)
        {
            foreach (KeyValuePair<TKey, TValue> entry in dictionary)
            {
                current = entry;
                hash += current.GetHashCode();
            }
        }
        return hash;
    }

    /// <summary>
    /// Same null and reference rules as DictionaryEquals, then ISet.SetEquals ignores order and
    /// duplicates.
    /// </summary>
    public static bool SetEquals<T>(ISet<T> first, ISet<T> second)
    {
        if (object.ReferenceEquals(first, second))
        {
            return true;
        }
        if (first == null || second == null)
        {
            return false;
        }
        return first.SetEquals(second);
    }

    /// <summary>
    /// Order-independent sum of element hashes, consistent with SetEquals. A null set gives 0.
    /// </summary>
    public static int SetHashCode<T>(ISet<T> set)
    {
        T current = default(T);
        int hash = 0;
        if (set != null)
        {
            foreach (T item in set)
            {
                current = item;
                hash += current.GetHashCode();
            }
        }
        return hash;
    }

    /// <summary>
    /// Starts at 1 and folds each element in as 31 * hash + element hash, so order matters. For
    /// element hashes 2 and 3 the result is (31 * 1 + 2) * 31 + 3 = 1026. A null array gives 0.
    /// GetHashCode is called on every element, so elements must not be null.
    /// </summary>
    public static int ArrayHashCode<T>(T[] array)
    {
        if (array == null)
        {
            return 0;
        }
        int hash = 1;
        foreach (T item in array)
        {
            hash = 31 * hash + item.GetHashCode();
        }
        return hash;
    }

    /// <summary>
    /// A null array and an empty array each return a fixed text from the string table. Otherwise
    /// the elements go between '[' and ']', with a separator from the string table after every
    /// element except the last.
    /// </summary>
    public static string ArrayToString<T>(T[] array)
    {
        if (array == null)
        {
            return StringTable.Get(-1703219770);
        }
        if (array.Length == 0)
        {
            return StringTable.Get(-1703401266);
        }
        StringBuilder builder = new StringBuilder();
        builder.Append('[');
        // The loop has no condition and ends through the return after the last element. The empty
        // case has already returned, so index 0 always exists.
        for (int index = 0; ;)
        {
            builder.Append(array[index]);
            if (index == array.Length - 1)
            {
                return builder.Append(']').ToString();
            }
            builder.Append(StringTable.Get(-1703221007));
            index++;
        }
    }

    /// <summary>
    /// Accepts the inclusive range 0 to 0x10FFFF, including surrogate values.
    /// </summary>
    public static bool IsValidCodePoint(int codePoint)
    {
        int value = codePoint;
        return value >= 0 && codePoint <= unchecked((int)(0x10FFFF));
    }

    /// <summary>
    /// Combines a surrogate pair without checking either range. The constant removes the D800 and
    /// DC00 bases and adds 0x10000. Example: high 0xD83D and low 0xDE00 give (0x3D &lt;&lt; 10) +
    /// 0x200 + 0x10000 = 0x1F600.
    /// </summary>
    public static int ToCodePoint(char high, char low)
    {
        return unchecked(high << 10) + low + (SurrogateOffset - (HighSurrogateStart << 10) - LowSurrogateStart);
    }

    /// <summary>
    /// Quick method for constructing a mutable <code>IList</code>, given an array of
    /// elements.
    /// </summary>
    /// <remarks>
    /// Quick method for constructing a mutable <code>IList</code>, given an array of
    /// elements.
    /// </remarks>
    public static IList<T> ToList<T>(T[] array)
    {
        // The List constructor copies the elements, so later changes to the list do not affect the
        // array.
        return new List<T>(array);
    }

    public static int BinarySearch<T>(T[] array, T value)
    {
        // The array must be sorted by the default comparer. A missing value returns the bitwise
        // complement of its insertion index, for example -3 when it belongs at index 2.
        return Array.BinarySearch(array, value);
    }

    public static string Int32ToString(int value)
    {
        return value.ToString();
    }

    /// <summary>
    /// Creates a new Random on every call and returns a value in [0, 1).
    /// </summary>
    public static double NextRandomDouble()
    {
        return new Random().NextDouble();
    }

    public static void FillArray(short[] array, short value)
    {
        for (int index = 0, length = array.Length; index < length; ++index)
        {
            array[index] = value;
        }
    }

    public static void FillArray(float[] array, float value)
    {
        for (int index = 0, length = array.Length; index < length; ++index)
        {
            array[index] = value;
        }
    }

    public static void FillArray(byte[] array, byte value)
    {
        for (int index = 0, length = array.Length; index < length; ++index)
        {
            array[index] = value;
        }
    }

    /// <summary>
    /// Sort passes array.Length as toIndex, so SortRange treats toIndex as the exclusive end of the
    /// range given to ArraySorter.
    /// </summary>
    public static void Sort<T>(T[] array)
    {
        Sort<T>(array, null);
    }

    public static void Sort<T>(T[] array, IComparer<T> comparer)
    {
        SortRange<T>(array, 0, array.Length, comparer);
    }

    public static void SortRange<T>(T[] array, int fromIndex, int toIndex)
    {
        SortRange<T>(array, fromIndex, toIndex, null);
    }

    public static void SortRange<T>(T[] array, int fromIndex, int toIndex, IComparer<T> comparer)
    {
        ArraySorter.Sort<T>(array, fromIndex, toIndex, comparer);
    }

    public static void SortStrings(string[] array)
    {
        SortStrings(array, (IComparer<string>)null);
    }

    public static void SortStrings(string[] array, IComparer<string> comparer)
    {
        ArraySorter.Sort(array, comparer);
    }

    /// <summary>
    /// CompareTo returns a negative, zero or positive value. For float and double it orders NaN
    /// below every other value and equal to itself.
    /// </summary>
    public static int CompareInt32(int first, int second)
    {
        int other = second;
        return first.CompareTo(other);
    }

    public static int CompareSingle(float first, float second)
    {
        float other = second;
        return first.CompareTo(other);
    }

    public static int CompareDouble(double first, double second)
    {
        double other = second;
        return first.CompareTo(other);
    }

    /// <summary>
    /// Truncates or pads. The new array has newLength slots, the first min(source.Length,
    /// newLength) are copied, and the rest keep default(T). Example: three elements copied to
    /// length 5 leave two defaults at the end.
    /// </summary>
    public static T[] CopyOf<T>(T[] source, int newLength)
    {
        T[] copy = new T[newLength];
        Array.Copy(source, 0, copy, 0, Math.Min(source.Length, newLength));
        return copy;
    }

    /// <summary>
    /// toIndex may run past the end of source. With source length 5, from 3 and to 7, the copy has
    /// 4 slots, 2 are copied and 2 stay default(T). A toIndex below fromIndex throws an
    /// ArgumentException whose message joins both bounds.
    /// </summary>
    public static T[] CopyOfRange<T>(T[] source, int fromIndex, int toIndex)
    {
        int length = toIndex - fromIndex;
        if (length < 0)
        {
            throw new System.ArgumentException(fromIndex.ToString() + StringTable.Get
                (-1703184127) + toIndex.ToString());
        }
        T[] copy = new T[length];
        System.Array.Copy(source, fromIndex, copy, 0, System.Math.Min(source.Length - fromIndex,
            length));
        return copy;
    }

    /// <summary>
    /// Rewinds to position 0 after peeking, so the stream must support seeking. When the four
    /// characters match a fixed string from the string table, one more read is made, so the same
    /// stream comes back advanced by that read. Otherwise it comes back at its start.
    /// </summary>
    public static Stream ReadStreamPrefix(Stream stream)
    {
        // read first 4 characters
        char current;
        string prefix = string.Empty;
        for (int index = 0; index < 4; index++)
        {
            prefix = prefix + ((current = (char)StreamHelper.Read(stream)).ToString());
        }
        stream.Position = 0;
        if (prefix.Equals(StringTable.Get(-1702980526)))
        {
            StreamHelper.Read(stream);
        }
        return stream;
    }

    /// <summary>
    /// Converts a single character as a digit string. Convert.ToInt32 accepts only bases 2, 8, 10
    /// and 16 and throws FormatException for a character that is not a digit in that base. Example:
    /// 'f' in base 16 gives 15.
    /// </summary>
    public static int CharToIntInBase(char value, int radix)
    {
        char[] buffer = new char[1];
        char[] target = buffer;
        target[0] = value;
        string text = new string(buffer);
        return System.Convert.ToInt32(text, radix);
    }

    public static string CharToString(char value)
    {
        return value.ToString();
    }
}
//-------------------END class: DataHelper-------------------

//-------------------BEGIN class: ResponseContext-------------------
internal class ResponseContext
{
    private ChainContext header;

    private ValidationState body;

    private AlgorithmCore options;

    /// <summary>
    /// options is checked first, then header. Either one being null throws NullReferenceException
    /// with a message from the string table. body may be null.
    /// </summary>
    public ResponseContext(ChainContext header, ValidationState body, AlgorithmCore options)
    {
        if (options == null)
        {
            throw new System.NullReferenceException(StringTable.Get(-1703392824));
        }
        if (header == null)
        {
            throw new System.NullReferenceException(StringTable.Get(-1703392800));
        }
        this.header = header;
        this.body = body;
        this.options = options;
    }

    public ValidationState GetBody()
    {
        return body;
    }

    public ChainContext GetHeader()
    {
        return header;
    }

    public AlgorithmCore GetOptions()
    {
        return options;
    }

    /// <summary>
    /// The new context shares the same three references and does not copy what they point to.
    /// </summary>
    public object Copy()
    {
        return new ResponseContext(header, body, options);
    }

    /// <summary>
    /// Each part follows a label from the string table. Header and body each end with a newline,
    /// and options ends with a closing text instead.
    /// </summary>
    public override string ToString()
    {
        StringBuilder builder = new StringBuilder(StringTable.Get
            (-1703392891));
        builder.Append(StringTable.Get(-1703394095)).Append(GetHeader()).Append
            ('\n');
        builder.Append(StringTable.Get(-1703392834)).Append(GetBody()).Append
            ('\n');
        builder.Append(StringTable.Get(-1703394054)).Append(GetOptions()).Append
            (StringTable.Get(-1703394171));
        return builder.ToString();
    }
}
//-------------------END class: ResponseContext-------------------

//-------------------BEGIN class: AttributeTableBuilder-------------------
internal sealed class AttributeTableBuilder : IDictionaryReader
{
    /// <summary>
    /// Base attributes keyed by attribute type. BuildAttributes only reads them and works on a
    /// copy, so one builder can be reused.
    /// </summary>
    private readonly IDictionary attributes;

    public AttributeTableBuilder() : base()
    {
        attributes = ListFactory.CreateHashtable();
    }

    /// <summary>
    /// A null table starts empty, like the parameterless constructor. Otherwise the entries come
    /// from the table's ToDictionary.
    /// </summary>
    public AttributeTableBuilder(AttributeTable table)
    {
        if (table != null)
        {
            attributes = table.ToDictionary();
        }
        else
        {
            attributes = ListFactory.CreateHashtable();
        }
    }

    /// <summary>
    /// Copies the base attributes into a new hashtable. It then adds a content-type attribute and a
    /// message-digest attribute, each only when the copy lacks that type, so attributes given at
    /// construction win over parameter values. When added, the values under
    /// AttributeNames.ContentType and AttributeNames.Digest must be an ObjectIdentifier2 and a byte
    /// array, or the casts throw InvalidCastException.
    /// </summary>
    protected IDictionary BuildAttributes(IDictionary parameters)
    {
        IDictionary result = ListFactory.CreateHashtable(attributes);
        Attribute2 contentTypeAttribute;
        Attribute2 digestAttribute;

        if (!result.Contains(AttributeIds.ContentType))
        {
            ObjectIdentifier2 contentType = (ObjectIdentifier2)parameters[AttributeNames.ContentType];
            contentTypeAttribute = new Attribute2(AttributeIds.ContentType, new
                DerValueWrapper(contentType));
            // Keyed by the attribute's own type, the same id that the Contains checks look for.
            result[contentTypeAttribute.GetAttributeType()] = contentTypeAttribute;
        }
        if (!result.Contains(AttributeIds.MessageDigest))
        {
            byte[] digest = (byte[])parameters
                [AttributeNames.Digest];
            digestAttribute = new Attribute2(AttributeIds.MessageDigest, new
                DerValueWrapper(new ByteArrayWrapper(digest)));
            result[digestAttribute.GetAttributeType()] = digestAttribute;
        }
        return result;
    }

    /// <summary>
    /// Each call builds from a fresh copy, so tables made with different digests do not affect each
    /// other.
    /// </summary>
    public AttributeTable CreateTable(IDictionary parameters)
    {
        return new AttributeTable(BuildAttributes(parameters));
    }
}
//-------------------END class: AttributeTableBuilder-------------------

//-------------------BEGIN class: ChainedTransform-------------------
internal sealed class ChainedTransform : IChunkProvider, IRecordBase
{
    protected readonly CodecParameters parameters;

    protected readonly IRecordTransform codec;

    /// <summary>
    /// The cipher is created once here from the algorithm named in the parameters and then wrapped.
    /// Codec returns this same instance on every call.
    /// </summary>
    public ChainedTransform(CipherFactory3 factory, CodecParameters parameters) : base()
    {
        this.parameters = parameters;
        this.codec = new CodecWrapper(factory.CreateCipher(parameters.GetAlgorithm()));
    }

    /// <summary>
    /// Delegates to ArrayUtil2.Compute with the parameters' key information. The codec is not used
    /// here.
    /// </summary>
    public BigNumber[] Transform(BigNumber input)
    {
        return ArrayUtil2.Compute(parameters.GetKeyInfo(), input);
    }

    [System.Runtime.CompilerServices.SpecialName]
    public IRecordTransform Codec()
    {
        return codec;
    }

    /// <summary>
    /// Always true, with no check of state.
    /// </summary>
    [System.Runtime.CompilerServices.SpecialName]
    public bool IsReusable()
    {
        return true;
    }
}
//-------------------END class: ChainedTransform-------------------

//-------------------BEGIN class: SectionReader-------------------
internal sealed class SectionReader : SegmentedFilter
{
    /// <summary>
    /// Reads the grouped form. The header holds four 16-bit offsets relative to tableLocation, for
    /// the coverage and three index maps, then a group count and the group offsets. Each group is
    /// read after that. Every read follows the input's current position, so the header fields must
    /// be read in this order before any Seek.
    /// </summary>
    protected internal override void ReadGroupedItems(int tableLocation)
    {
        int groupIndex;
        int itemIndex;
        int groupCount;
        int[] groupOffsets;
        Section3 section;
        IList<ColumnBuilderBase> items;
        int itemCount;
        IList<IList<ColumnBuilderBase>> groups;
        int coverageOffset = reader
            .Input.ReadUInt16();
        int firstMapOffset = reader
            .Input.ReadUInt16();
        int secondMapOffset = reader
            .Input.ReadUInt16();
        int thirdMapOffset = reader
            .Input.ReadUInt16();
        groupCount = reader.Input
            .ReadUInt16();
        groupOffsets = reader.ReadOffsets(
            groupCount, tableLocation);
        // Coverage values go into a HashSet for membership checks. Duplicates are dropped.
        ICollection
            <int> coverage = new System.Collections.Generic.HashSet<int>(reader.ReadCoverage
            (tableLocation + coverageOffset));
        IndexMap firstMap = reader.
            ReadIndexMap(tableLocation + firstMapOffset);
        IndexMap secondMap = reader.
            ReadIndexMap(tableLocation + secondMapOffset);
        IndexMap thirdMap = reader.
            ReadIndexMap(tableLocation + thirdMapOffset);
        // The section is created before its entries because each entry is built with a reference
        // to it. The entries are attached later through SetEntries.
        section = new Section3(
            reader, flags, coverage,
            firstMap, secondMap,
            thirdMap);
        groups = new List
            <IList<ColumnBuilderBase>>
            (groupCount);
        for (groupIndex = 0; groupIndex < groupCount; groupIndex++)
        {
            items = null;
            // A zero offset marks an absent group. null is still added so list positions match
            // group indices.
            if (groupOffsets[groupIndex] != 0)
            {
                // Group offsets go straight to Seek. Item offsets are read relative to this
                // group's offset, not tableLocation.
                reader.Input.Seek(
                    groupOffsets[groupIndex]);
                itemCount = reader.Input
                    .ReadUInt16();
                int[] itemOffsets = reader.
                    ReadOffsets(itemCount, groupOffsets
                    [groupIndex]);
                items = new List
                    <ColumnBuilderBase>
                    (itemCount);
                for (itemIndex = 0; itemIndex <
                    itemCount; itemIndex++)
                {
                    reader.Input.Seek
                        (itemOffsets[itemIndex]);
                    Section3.SectionEntry entry;
                    int firstCount = reader
                        .Input.ReadUInt16();
                    int[] firstValues = reader
                        .ReadUInt16Array(firstCount);
                    int secondCount = reader
                        .Input.ReadUInt16();
                    // This array holds one value fewer than its count, so the count includes one
                    // element that is not stored in the record.
                    int[] secondValues = reader
                        .ReadUInt16Array(secondCount - 1);
                    int thirdCount = reader
                        .Input.ReadUInt16();
                    int[] thirdValues = reader
                        .ReadUInt16Array(thirdCount);
                    // Each item ends with its extents, after the three value sequences.
                    int extentCount = reader
                        .Input.ReadUInt16();
                    Extent[] extents = reader
                        .ReadExtents(extentCount);
                    entry
                         = new Section3.SectionEntry(section
                        , firstValues, secondValues,
                        thirdValues, extents);
                    items.Add(entry
                        );
                }
            }
            groups.Add(items);
        }
        // The section is appended to the inherited components list. flags and reader are inherited
        // too.
        section.SetEntries(groups);
        components.Add(section);
    }

    /// <summary>
    /// Reads the class-based form. The header holds three offset arrays, each preceded by its count
    /// and relative to tableLocation, then the extents. The coverages are read only after that.
    /// </summary>
    protected internal override void ReadSubtable(int tableLocation)
    {
        int firstCount = reader.Input
            .ReadUInt16();
        int secondCount;
        int thirdCount;
        IList<ICollection<int>>
             firstCoverages;
        IList
            <ICollection<int
            >> secondCoverages;
        IList
            <ICollection<int
            >> thirdCoverages;
        int[]
             firstOffsets = reader.ReadOffsets(
            firstCount, tableLocation);
        secondCount = reader.Input.
            ReadUInt16();
        int[]
             secondOffsets = reader.ReadOffsets(
            secondCount, tableLocation);
        thirdCount = reader.Input.
            ReadUInt16();
        int[]
             thirdOffsets = reader.ReadOffsets(
            thirdCount, tableLocation);
        // The extents are read while the input is still in the header, before ReadCoverages is
        // given the offsets to read from elsewhere in the table.
        int extentCount = reader
            .Input.ReadUInt16();
        Extent[]
             extents = reader.ReadExtents
            (extentCount);
        firstCoverages = new List
            <ICollection
            <int>>(firstCount);
        reader.ReadCoverages(firstOffsets, firstCoverages
            );
        secondCoverages = new List
            <ICollection
            <int>>(secondCount);
        reader.ReadCoverages(secondOffsets, secondCoverages
            );
        thirdCoverages = new List
            <ICollection
            <int>>(thirdCount);
        reader.ReadCoverages(thirdOffsets, thirdCoverages);
        // Adds one Table built from the three coverage lists and the extents to the inherited
        // components list.
        components.Add(new Table
            (reader, flags, new Table
            .TableData(firstCoverages,
            secondCoverages, thirdCoverages,
            extents)));
    }
}
//-------------------END class: SectionReader-------------------
