/*
 * Holds small independent helpers that share no state. Image, colour and point helpers keep values
 * and derive new ones: palette and flag queries, scaled RGB components, and box bounds and
 * containment for a pair of vectors. Encoding helpers turn values into bytes and back: UTF-8 text,
 * a two-integer signature sequence that must re-encode to exactly its input, and a table mapping
 * integer codes to character arrays. A binary-curve factory packs point coordinates into a flat
 * limb table. A key factory builds cipher parameters with a random IV sized for the chosen
 * algorithm.
 */
using System;
using System.Collections.Generic;
using System.Text;

/// <summary>
/// Image holder whose data, flags, palette and scale are kept apart from the bytes or URL given to
/// the base constructor.
/// </summary>
internal sealed class PngImage : ImageBase
{
    private byte[] data;
    private int flags;
    private ColorPalette palette;
    /// <summary>
    /// Starts at 1 until SetScale is called.
    /// </summary>
    private float scale = 1F;

    protected internal PngImage(byte[] bytes) : base(bytes, ImageFormat.PNG)
    {
    }

    protected internal PngImage(Uri url) : base(url, ImageFormat.PNG)
    {
    }

    public byte[] GetData()
    {
        return data;
    }

    public void SetData(byte[] value)
    {
        data = value;
    }

    public float GetScale()
    {
        return scale;
    }

    public void SetScale(float value)
    {
        scale = value;
    }

    public bool HasPalette()
    {
        return palette != null;
    }

    public ColorPalette GetPalette()
    {
        return palette;
    }

    public void SetPalette(ColorPalette value)
    {
        palette = value;
    }

    public int GetFlags()
    {
        return flags;
    }

    public void SetFlags(int value)
    {
        flags = value;
    }

    /// <summary>
    /// True only when the flags equal exactly 3; other bits set alongside make this false.
    /// </summary>
    public bool IsIndexed()
    {
        return flags == 3;
    }

    /// <summary>
    /// Tests bit value 2 alone, so other flag bits do not affect the result.
    /// </summary>
    public bool HasNoInterlace()
    {
        return (flags & 2) == 0;
    }
}

public sealed partial class RgbColor : ColorValue2
{
    public static readonly ColorValue2 Black = new RgbColor(0, 0, 0);
    public static readonly ColorValue2 White = new RgbColor(255, 255, 255);
    public static readonly ColorValue2 Red = new RgbColor(255, 0, 0);
    public static readonly ColorValue2 Green = new RgbColor(0, 255, 0);
    public static readonly ColorValue2 Blue = new RgbColor(0, 0, 255);

    /// <summary>
    /// Scales all three components by one factor, so their ratios stay the same. For components
    /// 0.5, 0.25 and 0 the largest is 0.5, and the factor is min(1, 0.83) / 0.5 = 1.66, giving
    /// 0.83, 0.415 and 0. Once the largest plus 0.33 reaches 1, the largest lands on exactly 1.
    /// </summary>
    public static RgbColor Brighten(RgbColor color)
    {
        float red = color.GetComponents()[0];
        float green = color.GetComponents()[1];
        float blue = color.GetComponents()[2];
        float max = Math.Max(red, Math.Max(green, blue));

        // All-zero components cannot be scaled up, so a fixed grey is returned instead.
        if (max == 0F)
        {
            return new RgbColor(84, 84, 84);
        }

        float factor = Math.Min(1F, max + 0.33F) / max;
        red *= factor;
        green *= factor;
        blue *= factor;

        return new RgbColor(red, green, blue);
    }

    /// <summary>
    /// Lowers the largest component by 0.33 and scales the others by the same ratio. For 0.5, 0.25
    /// and 0 the factor is 0.17 / 0.5 = 0.34, giving 0.17, 0.085 and 0. When the largest is below
    /// 0.33, the factor is clamped to 0 and the result is black.
    /// </summary>
    public static RgbColor Darken(RgbColor color)
    {
        float red = color.GetComponents()[0];
        float green = color.GetComponents()[1];
        float blue = color.GetComponents()[2];
        float max = Math.Max(red, Math.Max(green, blue));
        float factor = Math.Max(0F, (max - 0.33F) / max);
        red *= factor;
        green *= factor;
        blue *= factor;

        return new RgbColor(red, green, blue);
    }
}

/// <summary>
/// Two vectors that act as opposite corners of a box. They can be mapped through a transform, and
/// points or other pairs can be tested against the box.
/// </summary>
internal sealed class TransformPair
{
    private readonly Vector3 first;
    private readonly Vector3 second;

    public TransformPair(Vector3 first, Vector3 second)
    {
        this.first = first;
        this.second = second;
    }

    public Vector3 First()
    {
        return first;
    }

    public Vector3 Second()
    {
        return second;
    }

    /// <summary>
    /// Length of the vector from first to second.
    /// </summary>
    public float Gap()
    {
        return second.Subtract(first).Magnitude();
    }

    /// <summary>
    /// Uses only the x and y components, taking the smaller corner and absolute extents. For first
    /// (4, 1) and second (1, 5) it gives origin (1, 1), width 3 and height 4.
    /// </summary>
    public ElementContext Bounds()
    {
        float firstX = First().GetComponent(0);
        float firstY = First().GetComponent(1);
        float secondX = Second().GetComponent(0);
        float secondY = Second().GetComponent(1);

        return new ElementContext(
            Math.Min(firstX, secondX),
            Math.Min(firstY, secondY),
            Math.Abs(secondX - firstX),
            Math.Abs(secondY - firstY));
    }

    /// <summary>
    /// Returns a new pair and leaves this one unchanged.
    /// </summary>
    public TransformPair Map(Transform transform)
    {
        Vector3 mappedFirst = first.Transform(transform);
        Vector3 mappedSecond = second.Transform(transform);
        TransformPair result = new TransformPair(mappedFirst, mappedSecond);

        return result;
    }

    /// <summary>
    /// True when both endpoints of the other pair lie inside this box. Because the box is convex,
    /// the whole other box then lies inside it.
    /// </summary>
    public bool Matches(TransformPair other)
    {
        if (other == null)
        {
            return false;
        }

        if (!Contains(other.first))
        {
            return false;
        }

        return Contains(other.second);
    }

    /// <summary>
    /// Inclusive test on all three components: first &lt;= point &lt;= second. If first exceeds
    /// second on any axis, both checks can never pass together, so every point is rejected.
    /// </summary>
    public bool Contains(Vector3 point)
    {
        if (point == null)
        {
            return false;
        }

        Vector3 fromFirst = point.Subtract(first);

        if (fromFirst.GetComponent(0) < 0F || fromFirst.GetComponent(1) < 0F || fromFirst.GetComponent(2) < 0F)
        {
            return false;
        }

        Vector3 toSecond = second.Subtract(point);

        if (toSecond.GetComponent(0) < 0F || toSecond.GetComponent(1) < 0F || toSecond.GetComponent(2) < 0F)
        {
            return false;
        }

        return true;
    }
}

/// <summary>
/// Holds the raw bytes, whether taken from a byte source or encoded from a string. Text decodes
/// those bytes again on demand.
/// </summary>
internal sealed class Utf8Text : ExtensionBase
{
    private readonly byte[] bytes;

    public Utf8Text(ByteSource source)
    {
        bytes = source.GetBytes();
    }

    public Utf8Text(string text)
    {
        bytes = Encoding.UTF8.GetBytes(text);
    }

    public string Text()
    {
        return Encoding.UTF8.GetString(bytes, 0, bytes.Length);
    }

    /// <summary>
    /// Writes the stored bytes under the UTF-8 string tag.
    /// </summary>
    public override void WriteTo(ByteWriter2 writer)
    {
        writer.WriteEncoded(KeyMaterial.Utf8String, bytes, true);
    }
}

/// <summary>
/// Converts between a signature pair (r, s) and an encoded sequence of two integers. Each value is
/// range-checked against the given order in both directions.
/// </summary>
internal sealed class SignatureScheme : IBufferTransform
{
    public static readonly SignatureScheme Instance = new SignatureScheme();

    /// <summary>
    /// Decodes the input, takes exactly two elements and re-encodes them. If the result differs
    /// byte-for-byte from the input, it throws, so extra elements or any other layout of the same
    /// values are rejected.
    /// </summary>
    public BigNumber[] Transform(BigNumber order, byte[] encoding)
    {
        ItemCollection sequence = (ItemCollection)Asn1Object2.FromBytes(encoding);

        if (sequence.Count() == 2)
        {
            BigNumber r = ElementAt(order, sequence, 0);
            BigNumber s = ElementAt(order, sequence, 1);

            if (ArrayUtil.AreEqual(Transform(order, r, s), encoding))
            {
                return new BigNumber[] { r, s };
            }
        }

        throw new ArgumentException(StringTable.Get(-1703180521), StringTable.Get(-1703180483));
    }

    public byte[] Transform(BigNumber order, BigNumber r, BigNumber s)
    {
        Asn1Object[] items = new Asn1Object[2];
        items[0] = Wrap(order, r);
        items[1] = Wrap(order, s);

        return new DerSequence(items).GetEncoded(StringTable.Get(-1703257625));
    }

    /// <summary>
    /// Requires 0 &lt;= value &lt; order. A null order skips the upper bound, so any non-negative
    /// value passes.
    /// </summary>
    protected BigNumber ValidateRange(BigNumber order, BigNumber value)
    {
        if (value.Sign() < 0)
        {
            throw new ArgumentException(StringTable.Get(-1703182149), StringTable.Get(-1703180598));
        }

        if (order != null && value.CompareTo(order) >= 0)
        {
            throw new ArgumentException(StringTable.Get(-1703182149), StringTable.Get(-1703180598));
        }

        return value;
    }

    /// <summary>
    /// Expects the element at that index to be a Counter; its value then goes through the range
    /// check.
    /// </summary>
    protected BigNumber ElementAt(BigNumber order, ItemCollection sequence, int index)
    {
        return ValidateRange(order, ((Counter)sequence[index]).GetValue());
    }

    protected Counter Wrap(BigNumber order, BigNumber value)
    {
        return new Counter(ValidateRange(order, value));
    }
}

/// <summary>
/// Curve factory over a binary field. Its constants come from encoded table strings, its cofactor
/// is two, and it supports coordinate system 6 only. The 131 passed to the base constructor matches
/// Kind and Tag.
/// </summary>
internal sealed class PairingFactory : BinaryCurveBase2
{
    protected readonly CurvePoint pairing;

    public PairingFactory() : base(131, 2, 3, 8)
    {
        // The shared point created with null coordinates, returned by the Pairing property.
        pairing = new CurvePoint(this, null, null);
        CurveA = CreateNode(new BigNumber(1, HexCodec.DecodeText(StringTable.Get(-1703225109))));
        CurveB = CreateNode(new BigNumber(1, HexCodec.DecodeText(StringTable.Get(-1703225214))));
        Order = new BigNumber(1, HexCodec.DecodeText(StringTable.Get(-1703225238)));
        Cofactor = BigNumber.Two;
        CoordinateSystem = 6;
    }

    private static readonly FieldElement[] AffineZs = new FieldElement[]
    {
        new F2m131FieldElement(BigNumber.One)
    };

    /// <summary>
    /// Returns a fresh factory, which sets up its own constants and shared point.
    /// </summary>
    protected override CipherFactory3 CreateInstance()
    {
        return new PairingFactory();
    }

    public override bool IsSupported(int coordinateSystem)
    {
        return coordinateSystem == 6;
    }

    public override int Kind
    {
        get
        {
            return 131;
        }
    }

    public override FieldElement CreateNode(BigNumber value)
    {
        return new F2m131FieldElement(value);
    }

    protected internal override FieldElement2 CreatePairing(FieldElement x, FieldElement y, bool compressed)
    {
        return new CurvePoint(this, x, y, compressed);
    }

    protected internal override FieldElement2 CreatePairingWith(
        FieldElement x,
        FieldElement y,
        FieldElement[] zs,
        bool compressed)
    {
        return new CurvePoint(this, x, y, zs, compressed);
    }

    public override FieldElement2 Pairing
    {
        get
        {
            return pairing;
        }
    }

    public override bool IsEmpty
    {
        get
        {
            return false;
        }
    }

    public int Tag()
    {
        return 131;
    }

    public bool IsOptional()
    {
        return false;
    }

    public int Dimension()
    {
        return 2;
    }

    public int Depth()
    {
        return 3;
    }

    public int Size()
    {
        return 8;
    }

    /// <summary>
    /// Each point takes six ulongs: three limbs of x, then three of y. For offset 0 and length 2,
    /// the table holds 12 values, and the second point's x sits at positions 6 to 8. Every point
    /// must use the three-limb field element type, or the casts fail.
    /// </summary>
    public override IPageIndex CreateBatch(FieldElement2[] points, int offset, int length)
    {
        ulong[] table = new ulong[length * 3 * 2];
        int position = 0;

        for (int i = 0; i < length; i++)
        {
            FieldElement2 point = points[offset + i];

            GfArithmetic.Copy(((F2m131FieldElement)point.RawX()).Limbs, 0, table, position);
            position += 3;
            GfArithmetic.Copy(((F2m131FieldElement)point.RawY()).Limbs, 0, table, position);
            position += 3;
        }

        return new Batch(this, table, length);
    }

    /// <summary>
    /// Keeps the limb table and point count built by CreateBatch, along with the factory that made
    /// them.
    /// </summary>
    private sealed class Batch : IndexedSequence
    {
        private readonly PairingFactory outer;
        private readonly ulong[] table;
        private readonly int size;

        internal Batch(PairingFactory outer, ulong[] table, int size)
        {
            this.outer = outer;
            this.table = table;
            this.size = size;
        }
    }
}

internal sealed partial class CodePageTable : CommandSink
{
    /// <summary>
    /// Maps an integer code to the characters it stands for; a code can map to more than one
    /// character.
    /// </summary>
    private IDictionary<int, char[]> map;

    public CodePageTable()
    {
        map = new Dictionary<int, char[]>();
    }

    public static CodePageTable Default = new CodePageTable(true);

    /// <summary>
    /// Fills one entry for each code from 0 to 65536 inclusive, so the table has 65537 entries.
    /// </summary>
    public static CodePageTable BuildTable()
    {
        CodePageTable table = new CodePageTable();

        for (int code = 0; code < 65537; code++)
        {
            table.Add(code, CharConverter.FromCode(code));
        }

        return table;
    }

    public bool HasEntries()
    {
        return map.Count != 0;
    }

    public char[] ToChars(byte[] bytes)
    {
        return ToChars(bytes, 0, bytes.Length);
    }

    /// <summary>
    /// Returns the dictionary's live key view, so later additions show up in it.
    /// </summary>
    public ICollection<int> Keys()
    {
        return map.Keys;
    }

    /// <summary>
    /// Skips codes that map to more than one character, so each code in the result comes from a
    /// single character.
    /// </summary>
    public ByteMap ToCodeMap()
    {
        ByteMap result = new ByteMap();

        foreach (KeyValuePair<int, char[]> entry in map)
        {
            if (entry.Value.Length != 1)
            {
                continue;
            }

            result.Put(entry.Key, ToCode(entry.Value));
        }

        return result;
    }

    /// <summary>
    /// Packs characters from the first onward, shifting 8 bits before each next one. For characters
    /// 0x12 and 0x34 it gives 0x1234. From ToCodeMap the array always has length 1, so the result
    /// is that character's value.
    /// </summary>
    private int ToCode(char[] chars)
    {
        int code = 0;
        int index = 0;

        while (index < chars.Length - 1)
        {
            code += chars[index];
            code <<= 8;
            index++;
        }

        code += chars[chars.Length - 1];
        return code;
    }

    /// <summary>
    /// Widens each byte to a character from 0 to 255, with a shortcut for a single byte.
    /// </summary>
    private char[] ToSingleByteChars(byte[] bytes)
    {
        if (bytes.Length == 1)
        {
            return new char[] { (char)(bytes[0] & 0xFF) };
        }

        char[] chars = new char[bytes.Length];

        for (int i = 0; i < bytes.Length; i++)
        {
            chars[i] = (char)(bytes[i] & 0xFF);
        }

        return chars;
    }

    /// <summary>
    /// Reads big-endian byte pairs: bytes 0x00 and 0x41 become the character 0x0041.
    /// </summary>
    private char[] ToDoubleByteChars(byte[] bytes)
    {
        char[] chars = new char[bytes.Length / 2];

        for (int i = 0; i < bytes.Length; i += 2)
        {
            chars[i / 2] = (char)(((bytes[i] & 0xFF) << 8) + (bytes[i + 1] & 0xFF));
        }

        return chars;
    }
}

internal sealed class KeyFactory
{
    public static readonly ObjectIdentifier2 StreamAlgorithm;
    public static readonly ObjectIdentifier2 RandomAlgorithm;
    private static readonly short[] rc2Table;

    /// <summary>
    /// Chooses the IV length by algorithm family and fills it from the given random source. keySize
    /// is used only for RandomAlgorithm. Any algorithm not listed throws.
    /// </summary>
    public static AlgorithmIdentifier2 CreateKey(ObjectIdentifier2 algorithm, int keySize, RandomSource2 random)
    {
        if (algorithm.Equals(NistAlgorithms.Aes128Cbc) ||
            algorithm.Equals(NistAlgorithms.Aes192Cbc) ||
            algorithm.Equals(NistAlgorithms.Aes256Cbc) ||
            algorithm.Equals(CamelliaOids.Camellia128Cbc) ||
            algorithm.Equals(CamelliaOids.Camellia192Cbc) ||
            algorithm.Equals(CamelliaOids.Camellia256Cbc) ||
            algorithm.Equals(SeedOids.SeedCbc))
        {
            // These algorithms get a 16-byte IV.
            byte[] iv = new byte[16];
            random.NextBytes(iv);

            return new AlgorithmIdentifier2(algorithm, new ByteArrayWrapper(iv));
        }

        if (algorithm.Equals(AlgorithmIds.TripleDesCbc) ||
            algorithm.Equals(StreamAlgorithm) ||
            algorithm.Equals(OiwAlgorithms.DesCbc))
        {
            byte[] iv = new byte[8];
            random.NextBytes(iv);

            return new AlgorithmIdentifier2(algorithm, new ByteArrayWrapper(iv));
        }

        if (algorithm.Equals(RandomAlgorithm))
        {
            byte[] iv = new byte[8];
            random.NextBytes(iv);
            Cast5Parameters parameters = new Cast5Parameters(iv, keySize);

            return new AlgorithmIdentifier2(algorithm, parameters);
        }

        // Returns fixed parameters with no IV, and the random source is not used.
        if (algorithm.Equals(AlgorithmIds.Rc4))
        {
            return new AlgorithmIdentifier2(algorithm, DefaultCipher.Instance);
        }

        if (algorithm.Equals(AlgorithmIds.Rc2Cbc))
        {
            byte[] iv = new byte[8];
            random.NextBytes(iv);

            // The parameter version is read from rc2Table at index 128 and does not depend on
            // keySize.
            Rc2Parameters parameters = new Rc2Parameters(rc2Table[128], iv);

            return new AlgorithmIdentifier2(algorithm, parameters);
        }

        throw new InvalidOperationException(StringTable.Get(-1703166286));
    }
}

internal abstract class ByteChecks
{
    /// <summary>
    /// Returns true only for values 0 through 4.
    /// </summary>
    public static bool IsSmall(byte value)
    {
        if (value < 0)
        {
            return false;
        }

        return value <= 4;
    }
}
