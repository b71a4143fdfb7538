/*
 * Parses and randomly picks enum values, multiplies curve points by a scalar using signed digits,
 * and does arithmetic in a 571-bit binary field packed into 64-bit words. It also loads source
 * data from a bundled resource, a path or a byte array; builds a signed response envelope from a
 * record chain and an EC key pair; and writes key parameter entries into an attribute dictionary.
 * Smaller helpers hold encoded key bytes, give a write-only stream that drops its input, and copy
 * grid coordinates. The field routines keep elements as 9 words and unreduced products as 18
 * words, with word 0 holding the lowest bits.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Text;

/// <summary>
/// Static helpers that check a Type is an enum before every lookup and throw ArgumentException when
/// it is not.
/// </summary>
internal abstract class EnumHelper
{
            /// <summary>
            /// A null name throws NullReferenceException at name.Length, and a rejected name throws
            /// an ArgumentException with no message.
            /// </summary>
            internal static Enum ParseEnum(Type enumType, string name)
            {
                if (!IsEnumType(enumType))
                {
                    throw new ArgumentException(StringTable.qdu(-1703399698), StringTable.qdu(-1703399800));
                }
                // Requiring a leading letter and no comma keeps numeric strings and comma-joined
                // flag lists, both of which Enum.Parse would accept, from reaching the parse.
                if (name.Length > 0 && char.IsLetter(name[0]) && name.IndexOf(',') < 0)
                {
                    // Both separators become underscores, so "Sha-256" and "Sha/256" each parse as
                    // the member Sha_256.
                    name = name.Replace('-', '_');
                    name = name.Replace('/', '_');
                    // The false argument makes the match case-sensitive, and a name with no
                    // matching member makes Enum.Parse throw ArgumentException.
                    return (Enum)Enum.Parse(enumType, name, false);
                }
                throw new ArgumentException();
            }
            internal static Array GetEnumValues(Type enumType)
            {
                if (!IsEnumType(enumType))
                {
                    throw new ArgumentException(StringTable.qdu(-1703399698), StringTable.qdu(-1703399803));
                }
                return Enum.GetValues(enumType);
            }
            internal static Enum GetRandomEnumValue(Type enumType)
            {
                Array values = GetEnumValues(enumType);
                // Masking with 2147483647 clears the sign bit, so the modulo always gives an index
                // from 0 to Length - 1. An enum with no members makes Length zero, and the modulo
                // then throws DivideByZeroException.
                int index = (int)(RandomSource.nyp() & 2147483647L) % values.Length;
                return (Enum)values.GetValue(index);
            }
            internal static bool IsEnumType(Type enumType)
            {
                return enumType.IsEnum;
            }
        }
/// <summary>
/// Multiplies a curve point by a BigNumber scalar by recoding the scalar into signed digits and
/// then running a left-to-right double-and-add over a cached table of odd multiples.
/// </summary>
internal sealed class ScalarMultiplier : InterpolatorBase
{
            /// <summary>
            /// Key under which curve.fmk caches the point table for each base point, so later
            /// multiplications of the same point can reuse it.
            /// </summary>
            internal static readonly string LookupKey = StringTable.qdu(-1703390711);
            /// <summary>
            /// Only CurvePointExpression inputs on a BinaryCurveBase2 curve are accepted; anything
            /// else throws ArgumentException or InvalidCastException.
            /// </summary>
            protected override FieldElement2 ScalarMultiply(FieldElement2 point, BigNumber k)
            {
                if (!(point is CurvePointExpression))
                {
                    throw new ArgumentException(StringTable.qdu(-1703390694));
                }
                CurvePointExpression p = (CurvePointExpression)point;
                BinaryCurveBase2 curve = (BinaryCurveBase2)p.rwu();
                int fieldSize = curve.fmm();
                // The curve coefficient is narrowed to sbyte, and later steps pick their tables by
                // whether it is zero.
                sbyte a = (sbyte)curve.yft().fgc().jjr();
                sbyte mu = TableBuilder.fnh((int)a);
                BigNumber[] s = curve.joe();
                // The scalar is reduced with the field size, the coefficient, the curve's joe
                // values and mu, and the result rho is what gets turned into digits.
                EndpointPair rho = TableBuilder.fnh(k, fieldSize, a, s, mu, (sbyte)10);
                CurvePointExpression result = MultiplyReduced(p, rho, a, mu);
                return result;
            }

            private CurvePointExpression MultiplyReduced(CurvePointExpression p, EndpointPair rho, sbyte a, sbyte mu)
            {
                // The alpha table passed to the digit recoding depends on the coefficient: fnd
                // when a is 0, fnf otherwise.
                EndpointPair[] alpha = a == (sbyte)0 ? TableBuilder.fnd : TableBuilder.fnf;
                BigNumber tw = TableBuilder.fnh(mu, 4);
                // Recodes rho into signed digits with width 4 and modulus 16. Digit index 0 is the
                // least significant, which is why MultiplyFromDigits walks the array backwards.
                sbyte[] digits = TableBuilder.fnh(mu, rho, (sbyte)4, BigNumber.jjj(16L), tw, alpha);
                CurvePointExpression result = MultiplyFromDigits(p, digits);
                return result;
            }

            /// <summary>
            /// Each nonzero digit d selects entry d &gt;&gt; 1 of the table, or of its negation for
            /// d &lt; 0, so the table must hold the odd multiples in order. For example, digit 5
            /// selects entry 2 and digit -3 selects negated entry 1.
            /// </summary>
            private static CurvePointExpression MultiplyFromDigits(CurvePointExpression p, sbyte[] digits)
            {
                BinaryCurveBase2 curve = (BinaryCurveBase2)p.rwu();
                sbyte a = (sbyte)curve.yft().fgc().jjr();
                CurvePointExpression[] table = ((ItemListHolder)curve.fmk(p, LookupKey, new WindowTerm(p, a))).GetItems();
                CurvePointExpression result;
                int count, i;
                // Negations are built once for the whole table, so negative digits cost a lookup
                // rather than a negation each time.
                CurvePointExpression[] negated = new CurvePointExpression[table.Length];
                for (i = 0; i < table.Length; i++)
                {
                    negated[i] = (CurvePointExpression)table[i].fhd();
                }
                // The accumulator starts from the curve's fml value before any digit is applied.
                result = (CurvePointExpression)p.rwu().fml();
                count = 0;
                // count holds how many digit positions have gone by since the last addition.
                // Scaling is batched, so a run of zero digits costs one CreateScaled call.
                for (i = digits.Length - 1; i >= 0; i--)
                {
                    count++;
                    int digit = digits[i];
                    if (digit != 0)
                    {
                        // For digits [1, 0, 3] read from index 2 down: at index 2, count is 1 and
                        // entry 1 is added; at index 1 the digit is zero; at index 0,
                        // CreateScaled(2) runs and then entry 0 is added.
                        result = result.CreateScaled(count);
                        count = 0;
                        FieldElement2 term = digit > 0 ? table[digit >> 1] : negated[-digit >> 1];
                        result = (CurvePointExpression)result.ScaleByElement(term);
                    }
                }
                // Zero digits at the low end still leave positions uncounted, and those must be
                // applied or the result would be short by a power of the scale.
                if (count > 0)
                {
                    result = result.CreateScaled(count);
                }
                return result;
            }

            /// <summary>
            /// Holds the base point and curve coefficient that are handed to curve.fmk when the
            /// window table has to be built.
            /// </summary>
            private sealed class WindowTerm : IMapTransform
            {
                private readonly CurvePointExpression basePoint;
                private readonly sbyte coefficient;
                internal WindowTerm(CurvePointExpression basePoint, sbyte coefficient)
                {
                    this.basePoint = basePoint;
                    this.coefficient = coefficient;
                }
            }
        }
/// <summary>
/// Turns a source path, a bundled resource name or raw source bytes into a ByteStreamReader, and
/// works out where the matching target comes from.
/// </summary>
internal sealed class ResourceLoader
{
            private string sourcePath;
            private string targetPath;
            private byte[] targetData;
            private byte[] sourceData;
            private bool loaded;
            /// <summary>
            /// One encoder wraps every byte array or path before it becomes a ByteStreamReader.
            /// </summary>
            private ContentEncoder encoder = new ContentEncoder();
            public ResourceLoader(string sourcePath, string targetPath, byte[] sourceData, byte[] targetData)
            {
                this.sourceData = sourceData;
                this.targetData = targetData;
                this.sourcePath = sourcePath;
                this.targetPath = targetPath;
            }
            /// <summary>
            /// The checks run in a fixed order: a reserved-word source path, then any other source
            /// path, then sourceData. A reserved-word sourcePath is therefore never opened as a
            /// file, even when sourceData is also set.
            /// </summary>
            public ByteStreamReader Load()
            {
                string resourceName;
                // Reset on each call, so IsLoaded reports true only if the most recent Load took
                // the bundled-resource branch.
                loaded = false;
                if (ReservedWords.IsKeyword(sourcePath))
                {
                    loaded = true;
                    byte[] buffer = new byte[1024];
                    Stream stream = null;
                    try
                    {
                        // The resource name is the sourcePath wrapped in a fixed prefix and
                        // suffix. A missing resource throws a LoadException formatted with that
                        // name.
                        resourceName = StringTable.qdu(-1702961335) + sourcePath + StringTable.qdu(-1703006837);
                        stream = ResourceLocator.nsn(resourceName);
                        if (stream == null)
                        {
                            throw new LoadException(StringTable.qdu(-1702961321)).ygo(new object[] { resourceName });
                        }
                        MemoryStream output = new MemoryStream();
                        int count;
                        // Reading stops only when StreamHelper.jos returns a negative count. A
                        // zero count is written as nothing and the loop goes on.
                        while ((count = StreamHelper.jos(stream, buffer)) >= 0)
                        {
                            output.Write(buffer, 0, count);
                        }
                        buffer = output.ToArray();
                    }
                    finally
                    {
                        // Errors while disposing are swallowed, so a failed close cannot hide the
                        // data already read or the exception already in flight.
                        if (stream != null)
                        {
                            try
                            {
                                stream.Dispose();
                            }
                            catch (Exception)
                            {
                            }
                        }
                    }
                    return new ByteStreamReader(encoder.abyc(buffer));
                }
                if (sourcePath != null)
                {
                    // This is the same suffix the bundled resource names use, so paths ending in
                    // it are opened directly without conversion. The match ignores case.
                    if (sourcePath.ToLowerInvariant().EndsWith(StringTable.qdu(-1703006837)))
                    {
                        return new ByteStreamReader(encoder.abyc(sourcePath));
                    }
                    // Paths with the second suffix are run through Serializer.oqk into memory. The
                    // file reader is released before the converted bytes are wrapped.
                    if (sourcePath.ToLowerInvariant().EndsWith(StringTable.qdu(-1703006848)))
                    {
                        MemoryStream converted = new MemoryStream();
                        ByteStreamReader fileReader = new ByteStreamReader(encoder.abyc(sourcePath));
                        try
                        {
                            Serializer.oqk(fileReader, converted);
                        }
                        finally
                        {
                            fileReader.rav();
                        }
                        return new ByteStreamReader(encoder.abyc(converted.ToArray()));
                    }
                    // Any other path ending is rejected with a LoadException naming the path.
                    throw new LoadException(StringTable.qdu(-1702961398)).ygo(new object[] { sourcePath });
                }
                if (sourceData != null)
                {
                    ByteStreamReader reader = new ByteStreamReader(encoder.abyc(sourceData));
                    // Data that already starts with the expected 16-character header is returned
                    // as it is. HasExpectedHeader leaves the reader at position 0.
                    if (HasExpectedHeader(reader))
                    {
                        return reader;
                    }
                    MemoryStream output = new MemoryStream();
                    try
                    {
                        Serializer.oqk(reader, output);
                    }
                    catch (Exception)
                    {
                        // Any failure while converting is reported as this LoadException, without
                        // the original exception attached.
                        throw new LoadException(StringTable.qdu(-1702961376));
                    }
                    finally
                    {
                        reader.rav();
                    }
                    return new ByteStreamReader(encoder.abyc(output.ToArray()));
                }
                // Reached when sourcePath and sourceData are both null.
                throw new LoadException(StringTable.qdu(-1702961376));
            }
            /// <summary>
            /// targetData wins over targetPath. A targetPath without the matching suffix (compared
            /// ignoring case) is replaced by one derived from sourcePath.
            /// </summary>
            public ByteStreamReader ResolveTarget()
            {
                if (targetData != null)
                {
                    return new ByteStreamReader(encoder.abyc(targetData));
                }
                if (targetPath != null && targetPath.ToLowerInvariant().EndsWith(StringTable.qdu(-1703007214)))
                {
                    return new ByteStreamReader(encoder.abyc(targetPath));
                }
                // This overwrites the targetPath field, so later calls see the derived path. It
                // uses the first Length - 3 characters of sourcePath, so a null sourcePath throws
                // NullReferenceException and one shorter than 3 gives a negative length.
                targetPath = StreamHelper.jos(sourcePath, 0, sourcePath.Length - 3) + StringTable.qdu(-1702961468);
                return new ByteStreamReader(encoder.abyc(targetPath));
            }
            public bool IsLoaded()
            {
                return loaded;
            }
            public string GetSourcePath()
            {
                return sourcePath;
            }
            /// <summary>
            /// Reads 16 bytes, each cast to a char, and compares them ordinally with a fixed
            /// header. Shorter input returns false.
            /// </summary>
            private bool HasExpectedHeader(ByteStreamReader reader)
            {
                StringBuilder header = new StringBuilder(16);
                for (int i = 0; i < 16; i++)
                {
                    try
                    {
                        header.Append((char)reader.raz());
                    }
                    catch (EndOfStreamException)
                    {
                        // The reader is rewound on both paths so the caller can read the data
                        // again from its start.
                        reader.rat(0L);
                        return false;
                    }
                }
                reader.rat(0L);
                return StringTable.qdu(-1702961454).Equals(header.ToString());
            }
        }
/// <summary>
/// A write-only sink: writes succeed and are dropped, while reads, seeking and Length throw
/// NotSupportedException.
/// </summary>
internal sealed class DiscardingStream : Stream
{
            /// <summary>
            /// Changes only through the Position setter. Write never moves it, so Position stays at
            /// whatever value was last set.
            /// </summary>
            [DebuggerBrowsable(DebuggerBrowsableState.Never)]
            private long position;
            public override void Flush()
            {
            }
            public override long Seek(long offset, SeekOrigin origin)
            {
                throw new NotSupportedException();
            }
            public override void SetLength(long value)
            {
                throw new NotSupportedException();
            }
            public override int Read(byte[] buffer, int offset, int count)
            {
                throw new NotSupportedException();
            }
            /// <summary>
            /// Arguments are not checked, so even a null buffer is accepted without an exception.
            /// </summary>
            public override void Write(byte[] buffer, int offset, int count)
            {
            }
            public override bool CanRead
            {
                get
                {
                    return false;
                }
            }
            public override bool CanSeek
            {
                get
                {
                    return false;
                }
            }
            public override bool CanWrite
            {
                get
                {
                    return true;
                }
            }
            public override long Length
            {
                get
                {
                    throw new NotSupportedException();
                }
            }
            public override long Position
            {
                get
                {
                    return position;
                }
                set
                {
                    position = value;
                }
            }
        }
/// <summary>
/// Builds a response context for a record chain, using the EC key pair carried by the options.
/// </summary>
internal sealed class EnvelopeBuilder
{
            /// <summary>
            /// The options must hold an EcKeyPair, or ArgumentException is thrown naming the type
            /// expected. The EnvelopeHelper calls then run in order on the first chain element and
            /// the key's resource, and the signing time goes into the last call.
            /// </summary>
            public ResponseContext BuildEnvelope(RecordSet records, ChainOptions options)
            {
                IValueHolder holder = options.kaw();
                if (!(holder is EcKeyPair))
                {
                    throw new ArgumentException(StringTable.qdu(-1703394532) + typeof(EcKeyPair).FullName, StringTable.qdu(-1703395327));
                }
                EcKeyPair keyPair = (EcKeyPair)holder;
                IResource resource = keyPair.riy();
                RecordSet related = EnvelopeHelper.acpm(resource, options);
                // context is created from records and options before the other helper calls, and
                // this method returns that same object once they have run.
                ResponseContext context = EnvelopeHelper.acpk(records, options);
                // Only the first record of the copied list is treated as the chain element, and
                // CopyItems is called again later for the last helper call.
                ChainElement first = (ChainElement)records.CopyItems()[0];
                EnvelopeHelper.acpl(first, options);
                EnvelopeHelper.acpk(first, options);
                EnvelopeHelper.acpl(resource, options);
                EnvelopeHelper.acpk(resource, records, related, options);
                EnvelopeHelper.acpk(resource, options);
                DateTime time;
                try
                {
                    // The time comes from Clock.abzy with a null record set and -1. Any failure
                    // there is rethrown as an IndexedItemException that keeps the cause.
                    time = Clock.abzy(options, (RecordSet)null, -1);
                }
                catch (Exception ex)
                {
                    throw new IndexedItemException(StringTable.qdu(-1703395298), ex);
                }
                EnvelopeHelper.acpk(resource, options, first, time, records.CopyItems());
                return context;
            }
        }
internal sealed class ParametersWriter : ParametersBase
{
            /// <summary>
            /// Always sets aeth first. The legacy flag picks numbers 3 and 2 with the key at top
            /// level; otherwise it writes 4 and 4 with the key inside a nested filter, and
            /// alternate chooses what afjt and afjs name.
            /// </summary>
            protected internal override void WriteKeyParameters(AttributeSet dictionary, bool legacy, bool alternate)
            {
                dictionary.aagt(AttributeKey.aeth, (Value)AttributeKey.aeju);
                // The same NodeList from gez is used in both layouts: at top level in the legacy
                // one, and inside the filter in the other.
                NodeList key = gez();
                // The legacy branch returns early and writes no filter entries.
                if (legacy)
                {
                    dictionary.aagt(AttributeKey.afft, new NumberValue(3));
                    dictionary.aagt(AttributeKey.afno, new NumberValue(2));
                    dictionary.aagt(AttributeKey.afkc, (Value)AttributeKey.aejo);
                    dictionary.aagt(AttributeKey.afgd, key);
                    return;
                }
                dictionary.aagt(AttributeKey.afft, new NumberValue(4));
                dictionary.aagt(AttributeKey.afno, new NumberValue(4));
                dictionary.aagt(AttributeKey.afkc, (Value)AttributeKey.aejp);
                // The filter is stored under aepv inside a second dictionary, and that dictionary
                // goes under aenp on the main one.
                AttributeSet filter = new AttributeSet();
                filter.aagt(AttributeKey.afgd, key);
                filter.aagt(AttributeKey.aesb, (Value)BooleanValue.pkp);
                filter.aagt(AttributeKey.aenq, (Value)AttributeKey.afnp);
                AttributeSet filters = new AttributeSet();
                filters.aagt(AttributeKey.aepv, (Value)filter);
                dictionary.aagt(AttributeKey.aenp, filters);
                // With alternate set, aers names aepv, and afjt and afjs both name aews. Without
                // it, afjt and afjs name aepv directly and aers is not written.
                if (alternate)
                {
                    dictionary.aagt(AttributeKey.aers, (Value)AttributeKey.aepv);
                    dictionary.aagt(AttributeKey.afjt, (Value)AttributeKey.aews);
                    dictionary.aagt(AttributeKey.afjs, (Value)AttributeKey.aews);
                    return;
                }
                dictionary.aagt(AttributeKey.afjt, (Value)AttributeKey.aepv);
                dictionary.aagt(AttributeKey.afjs, (Value)AttributeKey.aepv);
            }
        }
/// <summary>
/// Holds key bytes together with an algorithm identifier. It stores the caller's array reference,
/// so later changes to that array show through OpenStream, WriteTo and Clone.
/// </summary>
internal sealed class KeyEncoding : IValueStore, IContentStream
{
            private readonly ObjectIdentifier2 algorithm;
            private readonly byte[] data;
            /// <summary>
            /// Without an identifier, Defaults.elc is used.
            /// </summary>
            public KeyEncoding(byte[] data)
            {
                algorithm = Defaults.elc;
                this.data = data;
            }
            public KeyEncoding(ObjectIdentifier2 algorithm, byte[] data)
            {
                this.data = data;
                this.algorithm = algorithm;
            }
            public ObjectIdentifier2 GetParameters()
            {
                return algorithm;
            }
            /// <summary>
            /// Each call returns a new read-only MemoryStream over the same array.
            /// </summary>
            public Stream OpenStream()
            {
                return new MemoryStream(data, false);
            }
            public void WriteTo(Stream output)
            {
                output.Write(data, 0, data.Length);
            }
            /// <summary>
            /// Returns a copy of the byte array, not a KeyEncoding.
            /// </summary>
            [Obsolete]
            public object Clone()
            {
                return data.Clone();
            }
        }
/// <summary>
/// Static arithmetic on elements of a 571-bit binary field held as 9 ulongs. Word 8 keeps only 59
/// bits, since 8 * 64 + 59 = 571. Double-width results use 18 words and must be folded back with
/// ReduceWide.
/// </summary>
internal sealed class BinaryField571
{
            private static readonly ulong[] SqrtFactor;
            /// <summary>
            /// Addition in a binary field is bitwise XOR, so z may be the same array as x or y.
            /// </summary>
            public static void Add(ulong[] x, ulong[] y, ulong[] z)
            {
                for (int i = 0; i < 9; i++)
                {
                    z[i] = x[i] ^ y[i];
                }
            }
            private static void AddAt(ulong[] x, int xOff, ulong[] y, int yOff, ulong[] z, int zOff)
            {
                for (int i = 0; i < 9; i++)
                {
                    z[zOff + i] = x[xOff + i] ^ y[yOff + i];
                }
            }
            /// <summary>
            /// Adds both operands into z, so z ends as z ^ x ^ y.
            /// </summary>
            public static void AccumulateAdd(ulong[] x, ulong[] y, ulong[] z)
            {
                for (int i = 0; i < 9; i++)
                {
                    z[i] ^= x[i] ^ y[i];
                }
            }
            private static void AccumulateAddAt(ulong[] x, int xOff, ulong[] y, int yOff, ulong[] z, int zOff)
            {
                for (int i = 0; i < 9; i++)
                {
                    z[zOff + i] ^= x[xOff + i] ^ y[yOff + i];
                }
            }
            /// <summary>
            /// Same as Add, but over the full 18-word width of unreduced products.
            /// </summary>
            public static void AddWide(ulong[] xx, ulong[] yy, ulong[] zz)
            {
                for (int i = 0; i < 18; i++)
                {
                    zz[i] = xx[i] ^ yy[i];
                }
            }
            /// <summary>
            /// Flips only bit 0, which adds the field's one.
            /// </summary>
            public static void AddOne(ulong[] x, ulong[] z)
            {
                z[0] = x[0] ^ 1uL;
                for (int i = 1; i < 9; i++)
                {
                    z[i] = x[i];
                }
            }
            private static void AddTo(ulong[] x, ulong[] z)
            {
                for (int i = 0; i < 9; i++)
                {
                    z[i] ^= x[i];
                }
            }
            /// <summary>
            /// Converts a BigNumber into 9 words through BigIntMath.sdq with a width of 571 bits.
            /// </summary>
            public static ulong[] FromBigNumber(BigNumber value)
            {
                int bits = 571;
                ulong[] words = BigIntMath.sdq(bits, value);
                return words;
            }
            /// <summary>
            /// Runs 285 passes (i = 1, 3, ..., 569), and each pass replaces z by z squared twice
            /// plus x, that is z^4 + x.
            /// </summary>
            public static void SquareRoot(ulong[] x, ulong[] z)
            {
                ulong[] tt = WordPool.xws();
                WordPool.xwr(x, z);
                for (int i = 1; i < 571; i += 2)
                {
                    ExpandSquare(z, tt);
                    ReduceWide(tt, z);
                    ExpandSquare(z, tt);
                    ReduceWide(tt, z);
                    AddTo(x, z);
                }
            }
            /// <summary>
            /// Inputs flagged by WordPool.xws are rejected before any work. Otherwise the result is
            /// x raised to 2^571 - 2, which in this field is the inverse of x.
            /// </summary>
            public static void Invert(ulong[] x, ulong[] z)
            {
                if (WordPool.xws(x))
                {
                    throw new InvalidOperationException();
                }
                ulong[] t0 = WordPool.xwr();
                ulong[] t1 = WordPool.xwr();
                ulong[] t2 = WordPool.xwr();
                // With y = x^2 held in t2, the chain builds y^(2^n - 1) for n = 2, 5, 10, 15, 30,
                // then y^(2^90 - 2^30), y^(2^150 - 2^30), y^(2^210 - 2^30), y^(2^390 - 2^30) and
                // y^(2^570 - 2^30).
                Square(x, t2);
                Square(t2, t0);
                Square(t0, t1);
                Multiply(t0, t1, t0);
                SquareRepeated(t0, 2, t1);
                Multiply(t0, t1, t0);
                Multiply(t0, t2, t0);
                SquareRepeated(t0, 5, t1);
                Multiply(t0, t1, t0);
                SquareRepeated(t1, 5, t1);
                Multiply(t0, t1, t0);
                SquareRepeated(t0, 15, t1);
                Multiply(t0, t1, t2);
                SquareRepeated(t2, 30, t0);
                SquareRepeated(t0, 30, t1);
                Multiply(t0, t1, t0);
                SquareRepeated(t0, 60, t1);
                Multiply(t0, t1, t0);
                SquareRepeated(t1, 60, t1);
                Multiply(t0, t1, t0);
                SquareRepeated(t0, 180, t1);
                Multiply(t0, t1, t0);
                SquareRepeated(t1, 180, t1);
                Multiply(t0, t1, t0);
                // Multiplying by t2 = y^(2^30 - 1) gives y^(2^570 - 1), which is x^(2^571 - 2).
                Multiply(t0, t2, z);
            }
            /// <summary>
            /// A full 18-word carry-less product followed by reduction. The product adds into the
            /// wide buffer, so that buffer has to start at zero for the result to be right.
            /// </summary>
            public static void Multiply(ulong[] x, ulong[] y, ulong[] z)
            {
                ulong[] tt = WordPool.xws();
                MultiplyWords(x, y, tt);
                ReduceWide(tt, z);
            }
            /// <summary>
            /// Adds the unreduced product into the wide accumulator zz, so several products can be
            /// summed before one ReduceWide.
            /// </summary>
            public static void MulAndAdd(ulong[] x, ulong[] y, ulong[] zz)
            {
                ulong[] tt = WordPool.xws();
                MultiplyWords(x, y, tt);
                AddWide(zz, tt, zz);
            }
            /// <summary>
            /// Multiplies x by the element whose table, from ExpandWide, is given as precomputed,
            /// then reduces. Despite the name, it does not square x.
            /// </summary>
            public static void SquareInto(ulong[] x, ulong[] precomputed, ulong[] z)
            {
                ulong[] tt = WordPool.xws();
                MultiplyWindowed(x, precomputed, tt);
                ReduceWide(tt, z);
            }
            public static void MultiplyAndAdd(ulong[] x, ulong[] precomputed, ulong[] zz)
            {
                ulong[] tt = WordPool.xws();
                MultiplyWindowed(x, precomputed, tt);
                AddWide(zz, tt, zz);
            }
            /// <summary>
            /// Builds a 288-word table. Slot 1 (offset 9) holds x, and each pass fills the slot at
            /// offset from the one at offset / 2 through BigIntMath.sdp and ReduceTop, then XORs in
            /// x to fill the slot after it. The passes use offsets 18 through 126.
            /// </summary>
            public static ulong[] ExpandWide(ulong[] x)
            {
                int size = 144;
                ulong[] table = new ulong[size << 1];
                Array.Copy(x, 0, table, 9, 9);
                int offset = 0;
                for (int i = 7; i > 0; i--)
                {
                    offset += 18;
                    BigIntMath.sdp(9, table, offset >> 1, 0uL, table, offset);
                    ReduceTop(table, offset);
                    AddAt(table, 9, table, offset, table, offset + 9);
                }
                // The second 144 words are filled from the first by BigIntMath.sdp with argument
                // 4. MultiplyWindowed reads that half, at slots 16 to 31, for the high nibble of
                // each byte.
                BigIntMath.sdp(size, table, 0, 4, 0uL, table, size);
                return table;
            }
            /// <summary>
            /// Folds words 9 to 17 into 9 words using x^571 = x^10 + x^5 + x^2 + 1. A word at bit
            /// position 576 returns at shifts 5, 7, 10 and 15, since 576 - 571 = 5. The right
            /// shifts of 59, 57, 54 and 49 carry the bits that cross into the next word up.
            /// </summary>
            public static void ReduceWide(ulong[] xx, ulong[] z)
            {
                ulong hi, acc;
                int i;
                ulong carry = xx[9];
                hi = xx[17];
                acc = carry;
                // Word 9 is held back in carry and folded last, because folding word 17 also adds
                // into it.
                carry = acc ^ hi >> 59 ^ hi >> 57 ^ hi >> 54 ^ hi >> 49;
                acc = xx[8] ^ hi << 5 ^ hi << 7 ^ hi << 10 ^ hi << 15;
                for (i = 16; i >= 10; i--)
                {
                    hi = xx[i];
                    z[i - 8] = acc ^ hi >> 59 ^ hi >> 57 ^ hi >> 54 ^ hi >> 49;
                    acc = xx[i - 9] ^ hi << 5 ^ hi << 7 ^ hi << 10 ^ hi << 15;
                }
                hi = carry;
                z[1] = acc ^ hi >> 59 ^ hi >> 57 ^ hi >> 54 ^ hi >> 49;
                acc = xx[0] ^ hi << 5 ^ hi << 7 ^ hi << 10 ^ hi << 15;
                // Bits of word 8 above bit 58 are at degree 571 or higher, so they go back into
                // word 0 at offsets 0, 2, 5 and 10.
                ulong top = z[8];
                ulong t = top >> 59;
                z[0] = acc ^ t ^ t << 2 ^ t << 5 ^ t << 10;
                z[8] = top & 576460752303423487uL;
            }
            /// <summary>
            /// The same top-word fold as the end of ReduceWide, applied to a 9-word element at
            /// offset inside a larger table.
            /// </summary>
            public static void ReduceTop(ulong[] z, int offset)
            {
                ulong top = z[offset + 8];
                ulong t = top >> 59;
                z[offset] ^= t ^ t << 2 ^ t << 5 ^ t << 10;
                z[offset + 8] = top & 576460752303423487uL;
            }
            /// <summary>
            /// Each onp result supplies its low and high 32-bit halves: the low halves go into
            /// evens and the high halves into odds. The result is odds times SqrtFactor, plus
            /// evens.
            /// </summary>
            public static void FromPackedWords(ulong[] x, ulong[] z)
            {
                ulong[] evens = WordPool.xwr();
                ulong[] odds = WordPool.xwr();
                int pos = 0;
                int i;
                ulong u0, u1;
                for (i = 0; i < 4; i++)
                {
                    u0 = BitPacking.onp(x[pos++]);
                    u1 = BitPacking.onp(x[pos++]);
                    evens[i] = u0 & 4294967295uL | u1 << 32;
                    odds[i] = u0 >> 32 | u1 & 18446744069414584320uL;
                }
                ulong last = BitPacking.onp(x[pos]);
                evens[4] = last & 4294967295uL;
                odds[4] = last >> 32;
                Multiply(odds, SqrtFactor, z);
                Add(z, evens, z);
            }
            public static void Square(ulong[] x, ulong[] z)
            {
                ulong[] tt = WordPool.xws();
                ExpandSquare(x, tt);
                ReduceWide(tt, z);
            }
            public static void SquareAdd(ulong[] x, ulong[] zz)
            {
                ulong[] tt = WordPool.xws();
                ExpandSquare(x, tt);
                AddWide(zz, tt, zz);
            }
            /// <summary>
            /// A count of 1 or less still squares once, because the first squaring happens before
            /// the loop test.
            /// </summary>
            public static void SquareRepeated(ulong[] x, int n, ulong[] z)
            {
                ulong[] tt = WordPool.xws();
                ExpandSquare(x, tt);
                ReduceWide(tt, z);
                while (--n > 0)
                {
                    ExpandSquare(z, tt);
                    ReduceWide(tt, z);
                }
            }
            /// <summary>
            /// The trace here depends on only three bits, 0, 561 (8 * 64 + 49) and 569 (8 * 64 +
            /// 57), and is their XOR.
            /// </summary>
            public static uint Trace(ulong[] x)
            {
                return (uint)(x[0] ^ x[8] >> 49 ^ x[8] >> 57) & 1u;
            }
            /// <summary>
            /// Karatsuba-style 9-word product: first the nine diagonal products x[i]*y[i], then one
            /// product per pair i &lt; j of (x[i]^x[j])*(y[i]^y[j]) added at word offset i + j. zz
            /// must start at zero because every row is added in with XOR.
            /// </summary>
            protected static void MultiplyWords(ulong[] x, ulong[] y, ulong[] zz)
            {
                ulong[] u = new ulong[16];
                for (int i = 0; i < 9; i++)
                {
                    ComputeProductRow(u, x[i], y[i], zz, i << 1);
                }
                // Running XORs of the diagonal products spread the x[i]y[i] + x[j]y[j] terms that
                // each pair's cross product needs, so the 36 pair rows below leave exactly
                // x[i]y[j] + x[j]y[i] at offset i + j.
                ulong v0 = zz[0];
                ulong v1 = zz[1];
                v0 ^= zz[2];
                zz[1] = v0 ^ v1;
                v1 ^= zz[3];
                v0 ^= zz[4];
                zz[2] = v0 ^ v1;
                v1 ^= zz[5];
                v0 ^= zz[6];
                zz[3] = v0 ^ v1;
                v1 ^= zz[7];
                v0 ^= zz[8];
                zz[4] = v0 ^ v1;
                v1 ^= zz[9];
                v0 ^= zz[10];
                zz[5] = v0 ^ v1;
                v1 ^= zz[11];
                v0 ^= zz[12];
                zz[6] = v0 ^ v1;
                v1 ^= zz[13];
                v0 ^= zz[14];
                zz[7] = v0 ^ v1;
                v1 ^= zz[15];
                v0 ^= zz[16];
                zz[8] = v0 ^ v1;
                v1 ^= zz[17];
                ulong w = v0 ^ v1;
                zz[9] = zz[0] ^ w;
                zz[10] = zz[1] ^ w;
                zz[11] = zz[2] ^ w;
                zz[12] = zz[3] ^ w;
                zz[13] = zz[4] ^ w;
                zz[14] = zz[5] ^ w;
                zz[15] = zz[6] ^ w;
                zz[16] = zz[7] ^ w;
                zz[17] = zz[8] ^ w;
                ComputeProductRow(u, x[0] ^ x[1], y[0] ^ y[1], zz, 1);
                ComputeProductRow(u, x[0] ^ x[2], y[0] ^ y[2], zz, 2);
                ComputeProductRow(u, x[0] ^ x[3], y[0] ^ y[3], zz, 3);
                ComputeProductRow(u, x[1] ^ x[2], y[1] ^ y[2], zz, 3);
                ComputeProductRow(u, x[0] ^ x[4], y[0] ^ y[4], zz, 4);
                ComputeProductRow(u, x[1] ^ x[3], y[1] ^ y[3], zz, 4);
                ComputeProductRow(u, x[0] ^ x[5], y[0] ^ y[5], zz, 5);
                ComputeProductRow(u, x[1] ^ x[4], y[1] ^ y[4], zz, 5);
                ComputeProductRow(u, x[2] ^ x[3], y[2] ^ y[3], zz, 5);
                ComputeProductRow(u, x[0] ^ x[6], y[0] ^ y[6], zz, 6);
                ComputeProductRow(u, x[1] ^ x[5], y[1] ^ y[5], zz, 6);
                ComputeProductRow(u, x[2] ^ x[4], y[2] ^ y[4], zz, 6);
                ComputeProductRow(u, x[0] ^ x[7], y[0] ^ y[7], zz, 7);
                ComputeProductRow(u, x[1] ^ x[6], y[1] ^ y[6], zz, 7);
                ComputeProductRow(u, x[2] ^ x[5], y[2] ^ y[5], zz, 7);
                ComputeProductRow(u, x[3] ^ x[4], y[3] ^ y[4], zz, 7);
                ComputeProductRow(u, x[0] ^ x[8], y[0] ^ y[8], zz, 8);
                ComputeProductRow(u, x[1] ^ x[7], y[1] ^ y[7], zz, 8);
                ComputeProductRow(u, x[2] ^ x[6], y[2] ^ y[6], zz, 8);
                ComputeProductRow(u, x[3] ^ x[5], y[3] ^ y[5], zz, 8);
                ComputeProductRow(u, x[1] ^ x[8], y[1] ^ y[8], zz, 9);
                ComputeProductRow(u, x[2] ^ x[7], y[2] ^ y[7], zz, 9);
                ComputeProductRow(u, x[3] ^ x[6], y[3] ^ y[6], zz, 9);
                ComputeProductRow(u, x[4] ^ x[5], y[4] ^ y[5], zz, 9);
                ComputeProductRow(u, x[2] ^ x[8], y[2] ^ y[8], zz, 10);
                ComputeProductRow(u, x[3] ^ x[7], y[3] ^ y[7], zz, 10);
                ComputeProductRow(u, x[4] ^ x[6], y[4] ^ y[6], zz, 10);
                ComputeProductRow(u, x[3] ^ x[8], y[3] ^ y[8], zz, 11);
                ComputeProductRow(u, x[4] ^ x[7], y[4] ^ y[7], zz, 11);
                ComputeProductRow(u, x[5] ^ x[6], y[5] ^ y[6], zz, 11);
                ComputeProductRow(u, x[4] ^ x[8], y[4] ^ y[8], zz, 12);
                ComputeProductRow(u, x[5] ^ x[7], y[5] ^ y[7], zz, 12);
                ComputeProductRow(u, x[5] ^ x[8], y[5] ^ y[8], zz, 13);
                ComputeProductRow(u, x[6] ^ x[7], y[6] ^ y[7], zz, 13);
                ComputeProductRow(u, x[6] ^ x[8], y[6] ^ y[8], zz, 14);
                ComputeProductRow(u, x[7] ^ x[8], y[7] ^ y[8], zz, 15);
            }
            /// <summary>
            /// Processes x one byte column at a time: odd words first, then even words. Each byte's
            /// low and high nibble select table rows that are added in at the word's position. The
            /// sdp calls move the accumulator left 8 bits between columns.
            /// </summary>
            protected static void MultiplyWindowed(ulong[] x, ulong[] precomputed, ulong[] zz)
            {
                uint mask = 15u;
                for (int shift = 56; shift >= 0; shift -= 8)
                {
                    for (int i = 1; i < 9; i += 2)
                    {
                        uint word = (uint)(x[i] >> shift);
                        uint low = word & mask;
                        uint high = word >> 4 & mask;
                        AccumulateAddAt(precomputed, 9 * (int)low, precomputed, 9 * ((int)high + 16), zz, i - 1);
                    }
                    BigIntMath.sdp(16, zz, 0, 8, 0uL);
                }
                for (int shift = 56; shift >= 0; shift -= 8)
                {
                    for (int i = 0; i < 9; i += 2)
                    {
                        uint word = (uint)(x[i] >> shift);
                        uint low = word & mask;
                        uint high = word >> 4 & mask;
                        AccumulateAddAt(precomputed, 9 * (int)low, precomputed, 9 * ((int)high + 16), zz, i);
                    }
                    // No shift after the last column, so the result ends aligned to bit 0.
                    if (shift > 0)
                    {
                        BigIntMath.sdp(18, zz, 0, 8, 0uL);
                    }
                }
            }
            /// <summary>
            /// Carry-less 64 by 64 bit product of x and y, added into z[zOff] (low word) and z[zOff
            /// + 1] (high word). u is scratch space for the 16 products of y by 4-bit values.
            /// </summary>
            protected static void ComputeProductRow(ulong[] u, ulong x, ulong y, ulong[] z, int zOff)
            {
                u[1] = y;
                int i;
                for (i = 2; i < 16; i += 2)
                {
                    // Each even entry is the entry at half its index shifted left by one, and the
                    // odd entry after it adds y, so u[k] is y times k for k from 0 to 15.
                    u[i] = u[i >> 1] << 1;
                    u[i + 1] = u[i] ^ y;
                }
                uint j = (uint)x;
                ulong h = 0uL;
                int k;
                ulong l = u[(int)j & 15] ^ u[(int)(j >> 4) & 15] << 4;
                k = 56;
                do
                {
                    j = (uint)(x >> k);
                    ulong g = u[(int)j & 15] ^ u[(int)(j >> 4) & 15] << 4;
                    l ^= g << k;
                    // C# masks a ulong shift count to its low 6 bits, so a shift by -k acts as a
                    // shift by 64 - k and picks out the high part of g.
                    h ^= g >> -k;
                }
                while ((k -= 8) > 0);
                // Entries of u and the << 4 push up to seven top bits of y out of the word. Each
                // pass adds x's matching part into h wherever bit 63 - p of y is set.
                for (int p = 0; p < 7; p++)
                {
                    x = (x & 18374403900871474942uL) >> 1;
                    h ^= x & (ulong)((long)(y << p) >> 63);
                }
                z[zOff] ^= l;
                z[zOff + 1] ^= h;
            }
            /// <summary>
            /// Leaves the spread-out form of x in zz through BitPacking.ono; Square, SquareAdd and
            /// SquareRepeated then reduce it or add it in.
            /// </summary>
            protected static void ExpandSquare(ulong[] x, ulong[] zz)
            {
                BitPacking.ono(x, 0, 9, zz, 0);
            }
        }
/// <summary>
/// Integer coordinate pair with public mutable fields. The constructor copies both from another
/// instance and throws NullReferenceException if other is null.
/// </summary>
internal sealed class GridPoint
{
            public int X;
            public int Y;
            public GridPoint(GridPoint other)
            {
                X = other.X;
                Y = other.Y;
            }
        }
