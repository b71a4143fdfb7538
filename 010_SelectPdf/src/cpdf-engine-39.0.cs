/// <summary>
/// Builds and reads a two-part encoded structure, writes an encrypted envelope stream for a set of
/// recipients, buffers bytes in a queue-backed stream, and does arithmetic on 409-bit binary-field
/// elements held in seven 64-bit words. SecureStreamWriter builds every recipient entry first, then
/// nests writers for the outer structure, the versioned envelope and the content, and returns a
/// stream whose Dispose closes them innermost first. The field routines are layered: Multiply and
/// Spread produce 13-word double-width results, Reduce folds those back to seven words, and Invert,
/// SquareN and Exponentiate are built from these pieces.
/// </summary>
internal sealed class ElementPair : Asn1Object {
    private ItemCollection primaryItems;
    private ItemCollection secondaryItems;

    /// <summary>
    /// Accepts one or two entries only. The first becomes the required part and the second, if
    /// present, the optional part, each converted through ItemCollection.kum. A count of 0 or 3
    /// throws ArgumentException with the count appended to the message.
    /// </summary>
    public ElementPair(ItemCollection items) {
        if (items.kuo() < 1 || items.kuo() > 2) {
            throw new System.ArgumentException(StringTable.qdu(-1703261410) + items.kuo().ToString());
        }
        primaryItems = ItemCollection.kum(items[0]);
        if (items.kuo() > 1) {
            secondaryItems = ItemCollection.kum(items[1]);
        }
    }

    /// <summary>
    /// Wraps a single value as the required part, and the optional part stays null.
    /// </summary>
    public ElementPair(cty value) {
        primaryItems = new DerSequence(value);
    }

    /// <summary>
    /// Returns null and existing ElementPair instances unchanged. An ItemCollection goes through
    /// the one-or-two-entry constructor, so its size rule applies here too, and any other type
    /// throws.
    /// </summary>
    public static ElementPair FromObject(object value) {
        if (value == null || value is ElementPair) {
            return (ElementPair)value;
        }
        if (value is ItemCollection) {
            return new ElementPair((ItemCollection)value);
        }
        throw new System.ArgumentException(StringTable.qdu(-1703272706) + ListFactory.gjp(value) + StringTable.qdu(-1703252805));
    }

    /// <summary>
    /// Converts every entry of the required part in order, so the array length equals the entry
    /// count.
    /// </summary>
    public cty[] ToCtyArray() {
        cty[] result = new cty[primaryItems.kuo()];
        for (int i = 0; i != primaryItems.kuo(); i++) {
            result[i] = cty.xvi(primaryItems[i]);
        }
        return result;
    }

    /// <summary>
    /// Returns null, not an empty array, when the structure was built without an optional part.
    /// </summary>
    public ma[] ToMaArray() {
        if (secondaryItems == null) {
            return null;
        }
        ma[] result = new ma[secondaryItems.kuo()];
        for (int i = 0; i != secondaryItems.kuo(); i++) {
            result[i] = ma.hbp(secondaryItems[i]);
        }
        return result;
    }

    /// <summary>
    /// Re-encodes the structure as a sequence holding the required part followed by the optional
    /// part.
    /// </summary>
    public override Asn1Object2 ekp() {
        ItemList3 list = new ItemList3(primaryItems);
        list.evq(secondaryItems);
        return new DerSequence(list);
    }
}

internal sealed class SecureStreamWriter : AlgorithmNames {
    private object originatorInfo;
    private object unprotectedAttributes;
    private int bufferSize;
    private bool useAlternateMode;

    public void SetBufferSize(int size) {
        bufferSize = size;
    }

    public void SetUseAlternateMode(bool value) {
        useAlternateMode = value;
    }

    /// <summary>
    /// The version is 2 when either originatorInfo or unprotectedAttributes is set, and 0
    /// otherwise. OpenWithCipher writes it first inside the envelope.
    /// </summary>
    private Counter GetVersion() {
        int version;
        if (originatorInfo != null || unprotectedAttributes != null) {
            version = 2;
        } else {
            version = 0;
        }
        return new Counter(version);
    }

    /// <summary>
    /// Derives the content key from parameters, then builds the algorithm identifier and cipher
    /// parameter from it. It then asks every builder in okf for a recipient entry using that key
    /// and okg. All entries are built before OpenWithCipher writes anything, so a failing builder
    /// ends the call with a CertificateException before any byte reaches output.
    /// </summary>
    private System.IO.Stream OpenInternal(System.IO.Stream output, string algorithm, CipherResult parameters) {
        byte[] keyBytes = parameters.kvt();
        KeyParameter key = KeyParameterFactory.xwx(algorithm, keyBytes);
        ItemList3 recipients;
        Asn1Object algorithmParameters = okj(algorithm, keyBytes);
        AlgorithmIdentifier2 algorithmId;
        CipherParameter cipherParameter;
        // The out parameter carries the cipher parameter that OpenWithCipher later gives to the
        // cipher. The returned identifier is written into the content header.
        algorithmId = okj(algorithm, key, algorithmParameters, out cipherParameter);
        recipients = new ItemList3();
        foreach (IBuilderFactory builder in okf) {
            try {
                recipients.evp(builder.BuildEnvelope(key, okg));
            } catch (CryptoException3 cryptoError) {
                throw new CertificateException(StringTable.qdu(-1703192257), cryptoError);
            } catch (dmc keyError) {
                throw new CertificateException(StringTable.qdu(-1703192368), keyError);
            }
        }
        return OpenWithCipher(output, algorithmId, cipherParameter, recipients);
    }

    /// <summary>
    /// Writers are nested. outerWriter writes Defaults.ele and opens the envelope, envelopedWriter
    /// holds the version, the recipient set and the content header, and contentWriter holds the
    /// encrypted octets. None is closed here: the returned stream closes them on Dispose, so
    /// callers must dispose it to finish the structure.
    /// </summary>
    private System.IO.Stream OpenWithCipher(System.IO.Stream output, AlgorithmIdentifier2 algorithmId, CipherParameter cipherParameter, ItemList3 recipients) {
        try {
            BufferStream outerWriter = new BufferStream(output);
            outerWriter.ovm(Defaults.ele);
            BufferStream envelopedWriter = new BufferStream(outerWriter.ovn(), 0, true);
            envelopedWriter.ovm(GetVersion());
            System.IO.Stream envelopedStream = envelopedWriter.ovn();
            ItemWriter2 recipientWriter;
            // useAlternateMode only chooses which writer encodes the recipient set.
            if (useAlternateMode) {
                recipientWriter = new byb(envelopedStream);
            } else {
                recipientWriter = new axf(envelopedStream);
            }
            BufferStream contentWriter;
            IStringCodec cipher;
            dtj cipherStream;
            foreach (Asn1Object recipient in recipients) {
                recipientWriter.ovm(recipient);
            }
            // The recipient set is closed before contentWriter starts on the same envelopedStream,
            // so the content header follows the set instead of landing inside it.
            recipientWriter.ovo();
            contentWriter = new BufferStream(envelopedStream);
            contentWriter.ovm(Defaults.elc);
            contentWriter.ovm(algorithmId);
            // Encrypted bytes go into an octet stream sized by bufferSize, so SetBufferSize only
            // has effect when called before opening.
            System.IO.Stream octetStream = ArchiveFormat.abuz(contentWriter.ovn(), 0, false, bufferSize);
            {
                cipher = l.ekd(algorithmId.xkg());
                // The true flag and the key holder built from cipherParameter and okg prepare the
                // cipher before any content byte passes through it.
                cipher.gzj(true, new KeyHolder(cipherParameter, okg));
                {
                    cipherStream = new dtj(octetStream, null, cipher);
                    return new FinalizingStream(this, cipherStream, outerWriter, envelopedWriter, contentWriter);
                }
            }
        } catch (EncodingException encodingError) {
            throw new CertificateException(StringTable.qdu(-1703192254), encodingError);
        } catch (CryptoException3 cryptoError) {
            throw new CertificateException(StringTable.qdu(-1703192212), cryptoError);
        } catch (System.IO.IOException ioError) {
            throw new CertificateException(StringTable.qdu(-1703192306), ioError);
        }
    }

    /// <summary>
    /// Replaces the parameters' kvs value with an IPairSource that combines okg and the value
    /// already held, then opens the stream.
    /// </summary>
    public System.IO.Stream OpenWrapped(System.IO.Stream output, string algorithm) {
        CipherResult parameters = KeySizeHelper.ksb(algorithm);
        parameters.kvs(new IPairSource(okg, parameters.kvs()));
        return OpenInternal(output, algorithm, parameters);
    }

    /// <summary>
    /// Works like OpenWrapped, except that level takes the place of the value the parameters
    /// already held.
    /// </summary>
    public System.IO.Stream OpenWrappedWithLevel(System.IO.Stream output, string algorithm, int level) {
        CipherResult parameters = KeySizeHelper.ksb(algorithm);
        parameters.kvs(new IPairSource(okg, level));
        return OpenInternal(output, algorithm, parameters);
    }

    /// <summary>
    /// Stream handed to callers. Content bytes pass straight to the cipher stream, and disposing it
    /// completes every open part of the envelope.
    /// </summary>
    private sealed class FinalizingStream : ByteWriter {
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private readonly AlgorithmNames owner;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private readonly dtj cipherStream;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private readonly BufferStream outerWriter;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private readonly BufferStream envelopedWriter;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private readonly BufferStream contentWriter;

        public FinalizingStream(AlgorithmNames owner, dtj cipherStream, BufferStream outerWriter, BufferStream envelopedWriter, BufferStream contentWriter) {
            this.owner = owner;
            this.cipherStream = cipherStream;
            this.outerWriter = outerWriter;
            this.envelopedWriter = envelopedWriter;
            this.contentWriter = contentWriter;
        }

        public override void WriteByte(byte value) {
            cipherStream.WriteByte(value);
        }

        public override void Write(byte[] buffer, int offset, int count) {
            cipherStream.Write(buffer, offset, count);
        }

        /// <summary>
        /// Finishing runs innermost first. The cipher stream goes to ListFactory.gjp, then the
        /// content is closed, then the optional attributes are written and the envelope closed, and
        /// finally the outer writer. Each writer therefore closes only after the ones nested inside
        /// it.
        /// </summary>
        protected override void Dispose(bool disposing) {
            if (disposing) {
                ListFactory.gjp(cipherStream);
                contentWriter.ovo();
                // Attributes from owner.okh are written only when okh is set. They come after the
                // content and before the envelope closes, as tagged element 1.
                if (owner.okh != null) {
                    IAttributeValue attributes = new djf(owner.okh.fxe(ListFactory.gjs()).elv());
                    envelopedWriter.ovm(new uj(false, 1, (Asn1Object)attributes));
                }
                envelopedWriter.ovo();
                outerWriter.ovo();
            }
            base.Dispose(disposing);
        }
    }
}

/// <summary>
/// Reads and writes share one queue. Reads never wait: an empty queue yields 0 from Read and -1
/// from ReadByte. Length, Position and seeking are unsupported.
/// </summary>
internal sealed class BufferStream2 : System.IO.Stream {
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private readonly cub queue;

    public BufferStream2() {
        queue = new cub();
    }

    /// <summary>
    /// Returns the queued count that Read, DrainTo and DiscardBytes are limited by.
    /// </summary>
    public int GetAvailable() {
        return queue.xwf();
    }

    public override bool CanRead {
        get {
            return true;
        }
    }

    public override bool CanSeek {
        get {
            return false;
        }
    }

    public override bool CanWrite {
        get {
            return true;
        }
    }

    /// <summary>
    /// Writes go straight into the queue, so there is nothing to flush.
    /// </summary>
    public override void Flush() {}

    public override long Length {
        get {
            throw new System.NotSupportedException();
        }
    }

    /// <summary>
    /// Copies at most buffer.Length bytes. With 10 bytes queued and a 4-byte buffer, it returns 4.
    /// </summary>
    public int DrainTo(byte[] buffer) {
        int count = System.Math.Min(queue.xwf(), buffer.Length);
        queue.xwg(buffer, 0, count, 0);
        return count;
    }

    public override long Position {
        get {
            throw new System.NotSupportedException();
        }
        set {
            throw new System.NotSupportedException();
        }
    }

    public int ReadAll(byte[] buffer) {
        return Read(buffer, 0, buffer.Length);
    }

    /// <summary>
    /// Returns whatever is queued, up to count, and never waits. An empty queue gives 0, which
    /// Stream callers take as end of stream.
    /// </summary>
    public override int Read(byte[] buffer, int offset, int count) {
        int bytesToRead = System.Math.Min(queue.xwf(), count);
        queue.xwg(buffer, offset, bytesToRead, 0);
        return bytesToRead;
    }

    public override int ReadByte() {
        if (queue.xwf() == 0) {
            return -1;
        }
        // The mask keeps the result in 0–255, apart from -1, which is reserved for an empty queue.
        return queue.xwg(1, 0)[0] & 255;
    }

    public override long Seek(long offset, System.IO.SeekOrigin origin) {
        throw new System.NotSupportedException();
    }

    public override void SetLength(long value) {
        throw new System.NotSupportedException();
    }

    /// <summary>
    /// Skips at most the queued count and reports how many bytes were skipped. Asking to skip 100
    /// with 30 queued skips 30.
    /// </summary>
    public int DiscardBytes(int count) {
        int bytesToSkip = System.Math.Min(queue.xwf(), count);
        queue.xwg(bytesToSkip);
        return bytesToSkip;
    }

    public void AppendBytes(byte[] data) {
        queue.xwg(data, 0, data.Length);
    }

    public override void Write(byte[] buffer, int offset, int count) {
        queue.xwg(buffer, offset, count);
    }

    /// <summary>
    /// Single bytes go through the same array path that Write uses.
    /// </summary>
    public override void WriteByte(byte value) {
        byte[] single = new byte[1];
        single[0] = value;
        queue.xwg(single, 0, 1);
    }
}

/// <summary>
/// Field elements are seven 64-bit words, least significant first, with only the low 25 bits of
/// word 6 in use (6·64 + 25 = 409). Unreduced double-width values use 13 words.
/// </summary>
internal sealed class Sect409Field {
    /// <summary>
    /// Addition in a binary field is bitwise XOR, so there is no carry, and subtraction is the same
    /// operation.
    /// </summary>
    public static void Add(ulong[] x, ulong[] y, ulong[] z) {
        z[0] = x[0] ^ y[0];
        z[1] = x[1] ^ y[1];
        z[2] = x[2] ^ y[2];
        z[3] = x[3] ^ y[3];
        z[4] = x[4] ^ y[4];
        z[5] = x[5] ^ y[5];
        z[6] = x[6] ^ y[6];
    }

    /// <summary>
    /// Applies the same XOR to 13-word double-width values.
    /// </summary>
    public static void Xor13(ulong[] xx, ulong[] yy, ulong[] zz) {
        for (int i = 0; i < 13; i++) {
            zz[i] = xx[i] ^ yy[i];
        }
    }

    /// <summary>
    /// Adding 1 flips only bit 0 and copies the other words.
    /// </summary>
    public static void AddOne(ulong[] x, ulong[] z) {
        z[0] = x[0] ^ 1UL;
        z[1] = x[1];
        z[2] = x[2];
        z[3] = x[3];
        z[4] = x[4];
        z[5] = x[5];
        z[6] = x[6];
    }

    private static void AddTo(ulong[] x, ulong[] z) {
        z[0] ^= x[0];
        z[1] ^= x[1];
        z[2] ^= x[2];
        z[3] ^= x[3];
        z[4] ^= x[4];
        z[5] ^= x[5];
        z[6] ^= x[6];
    }

    public static ulong[] CreateElement(BigNumber value) {
        return BigIntMath.sdq(409, value);
    }

    /// <summary>
    /// Each pass maps z to z^4 + x: two square-and-reduce rounds, then x is added back. Because i
    /// runs 1, 3, …, 407, there are 204 passes.
    /// </summary>
    public static void Exponentiate(ulong[] x, ulong[] z) {
        ulong[] tt = BigIntMath.sdq(13);
        dlk.abri(x, z);
        for (int i = 1; i < 409; i += 2) {
            Spread(z, tt);
            Reduce(tt, z);
            Spread(z, tt);
            Reduce(tt, z);
            AddTo(x, z);
        }
    }

    /// <summary>
    /// Computes x^(2^409 − 2), which is the inverse of a nonzero x in a field of 2^409 elements.
    /// Writing e(n) for x^(2^(n+1) − 2), each square-then-multiply step doubles n via
    /// e(n)·e(n)^(2^n) = e(2n). The steps give e(1), e(2), e(3), e(6), e(12), and then e(24), which
    /// is kept in t2.
    /// </summary>
    public static void Invert(ulong[] x, ulong[] z) {
        if (dlk.abrj(x)) {
            throw new System.InvalidOperationException();
        }
        ulong[] t0 = dlk.abri();
        ulong[] t1 = dlk.abri();
        ulong[] t2 = dlk.abri();
        Square(x, t0);
        SquareN(t0, 1, t1);
        MultiplyAndReduce(t0, t1, t0);
        SquareN(t1, 1, t1);
        MultiplyAndReduce(t0, t1, t0);
        SquareN(t0, 3, t1);
        MultiplyAndReduce(t0, t1, t0);
        SquareN(t0, 6, t1);
        MultiplyAndReduce(t0, t1, t0);
        SquareN(t0, 12, t1);
        MultiplyAndReduce(t0, t1, t2);
        // From here t0 holds e(24)^(2^24), and the doublings give e(48), e(96), e(192) and e(384),
        // each raised to 2^24. Multiplying by t2 gives x^((2^385−2)·2^24 + 2^25 − 2) = x^(2^409 −
        // 2).
        SquareN(t2, 24, t0);
        SquareN(t0, 24, t1);
        MultiplyAndReduce(t0, t1, t0);
        SquareN(t0, 48, t1);
        MultiplyAndReduce(t0, t1, t0);
        SquareN(t0, 96, t1);
        MultiplyAndReduce(t0, t1, t0);
        SquareN(t0, 192, t1);
        MultiplyAndReduce(t0, t1, t0);
        MultiplyAndReduce(t0, t2, z);
    }

    /// <summary>
    /// The full product is 13 words before reduction, and Reduce brings it back to 7.
    /// </summary>
    public static void MultiplyAndReduce(ulong[] x, ulong[] y, ulong[] z) {
        ulong[] tt = dlk.abrj();
        Multiply(x, y, tt);
        Reduce(tt, z);
    }

    /// <summary>
    /// Adds the unreduced product into an existing 13-word accumulator, so several products can be
    /// summed with a single Reduce at the end.
    /// </summary>
    public static void MultiplyXor(ulong[] x, ulong[] y, ulong[] zz) {
        ulong[] tt = dlk.abrj();
        Multiply(x, y, tt);
        Xor13(zz, tt, zz);
    }

    /// <summary>
    /// Each high word t is folded down seven words, entering at bit 39 and again at 39 + 87 = 126
    /// (t &lt;&lt; 62 in the next word, t &gt;&gt; 2 in the one after). This is reduction by x^409
    /// + x^87 + 1. For example, bit 448 (word 7, bit 0) lands at bits 39 and 126.
    /// </summary>
    public static void Reduce(ulong[] xx, ulong[] z) {
        ulong t, z2, z3, z4, z5, z6, z1;
        ulong z0 = xx[0];
        z1 = xx[1];
        z2 = xx[2];
        z3 = xx[3];
        z4 = xx[4];
        z5 = xx[5];
        z6 = xx[6];
        ulong z7 = xx[7];
        // Words go top-down because folding words 12 to 8 adds into z5 to z7, and z7 must hold
        // those contributions before it is folded itself.
        t = xx[12];
        z5 ^= t << 39;
        z6 ^= t >> 25 ^ t << 62;
        z7 ^= t >> 2;
        t = xx[11];
        z4 ^= t << 39;
        z5 ^= t >> 25 ^ t << 62;
        z6 ^= t >> 2;
        t = xx[10];
        z3 ^= t << 39;
        z4 ^= t >> 25 ^ t << 62;
        z5 ^= t >> 2;
        t = xx[9];
        z2 ^= t << 39;
        z3 ^= t >> 25 ^ t << 62;
        z4 ^= t >> 2;
        t = xx[8];
        z1 ^= t << 39;
        z2 ^= t >> 25 ^ t << 62;
        z3 ^= t >> 2;
        t = z7;
        z0 ^= t << 39;
        z1 ^= t >> 25 ^ t << 62;
        z2 ^= t >> 2;
        // Bits at 409 and above, which start at bit 25 of word 6, are folded once more: to bit 0
        // and to bit 87 (bit 23 of word 1). This leaves word 6 below 2^25.
        ulong carry = z6 >> 25;
        z[0] = z0 ^ carry;
        z[1] = z1 ^ carry << 23;
        z[2] = z2;
        z[3] = z3;
        z[4] = z4;
        z[5] = z5;
        z[6] = z6 & 33554431UL;
    }

    /// <summary>
    /// Applies the same final fold as Reduce, in place, to a 7-word value starting at zOff.
    /// </summary>
    public static void FoldTop(ulong[] z, int zOff) {
        ulong z6 = z[zOff + 6];
        ulong carry = z6 >> 25;
        z[zOff] ^= carry;
        z[zOff + 1] ^= carry << 23;
        z[zOff + 6] = z6 & 33554431UL;
    }

    /// <summary>
    /// Splits each word through BitPacking.onp, gathers the low halves of word pairs into
    /// even0..even3 and the high halves into odd0..odd3. It then multiplies the odd values by x^44
    /// + x^205, where 205 = 3·64 + 13. That sum squares to x under Reduce's rule, so when onp
    /// separates even- and odd-indexed bits, z is the square root of x.
    /// </summary>
    public static void DecodeElement(ulong[] x, ulong[] z) {
        ulong low = BitPacking.onp(x[0]);
        ulong high = BitPacking.onp(x[1]);
        ulong even0 = low & 4294967295UL | high << 32;
        ulong odd0 = low >> 32 | high & 18446744069414584320UL;
        low = BitPacking.onp(x[2]);
        high = BitPacking.onp(x[3]);
        ulong even1 = low & 4294967295UL | high << 32;
        ulong odd1 = low >> 32 | high & 18446744069414584320UL;
        low = BitPacking.onp(x[4]);
        high = BitPacking.onp(x[5]);
        ulong even2 = low & 4294967295UL | high << 32;
        ulong odd2 = low >> 32 | high & 18446744069414584320UL;
        low = BitPacking.onp(x[6]);
        ulong even3 = low & 4294967295UL;
        ulong odd3 = low >> 32;
        z[0] = even0 ^ odd0 << 44;
        z[1] = even1 ^ odd1 << 44 ^ odd0 >> 20;
        z[2] = even2 ^ odd2 << 44 ^ odd1 >> 20;
        z[3] = even3 ^ odd3 << 44 ^ odd2 >> 20 ^ odd0 << 13;
        z[4] = odd3 >> 20 ^ odd1 << 13 ^ odd0 >> 51;
        z[5] = odd2 << 13 ^ odd1 >> 51;
        z[6] = odd3 << 13 ^ odd2 >> 51;
    }

    /// <summary>
    /// Squaring needs no multiply: Spread builds the 13-word unreduced square and Reduce folds it.
    /// </summary>
    public static void Square(ulong[] x, ulong[] z) {
        ulong[] tt = BigIntMath.sdq(13);
        Spread(x, tt);
        Reduce(tt, z);
    }

    /// <summary>
    /// Adds the unreduced square into a 13-word accumulator, the squaring counterpart of
    /// MultiplyXor.
    /// </summary>
    public static void SquareAndAdd(ulong[] x, ulong[] zz) {
        ulong[] tt = BigIntMath.sdq(13);
        Spread(x, tt);
        Xor13(zz, tt, zz);
    }

    /// <summary>
    /// Squares n times, reducing after each. Because the loop tests after a pre-decrement, n = 3
    /// squares three times and any n ≤ 1 still squares once.
    /// </summary>
    public static void SquareN(ulong[] x, int n, ulong[] z) {
        ulong[] tt = BigIntMath.sdq(13);
        Spread(x, tt);
        Reduce(tt, z);
        while ((n = n - 1) > 0) {
            Spread(z, tt);
            Reduce(tt, z);
        }
    }

    public static uint LeastSignificantBit(ulong[] x) {
        return (uint)x[0] & 1;
    }

    /// <summary>
    /// Repacks 14 limbs of 59 bits into 13 64-bit words, where limb k starts at bit 59k. Limb 12
    /// starts at 708 = 11·64 + 4, hence z12 &lt;&lt; 4 in word 11, and limb 13 at 767 = 11·64 + 63.
    /// </summary>
    protected static void ShiftLeft1(ulong[] zz) {
        ulong z1, z2, z3, z4, z5, z6, z7, z8, z9, z10, z11, z13;
        ulong z0 = zz[0];
        z1 = zz[1];
        z2 = zz[2];
        z3 = zz[3];
        z4 = zz[4];
        z5 = zz[5];
        z6 = zz[6];
        z7 = zz[7];
        z8 = zz[8];
        z9 = zz[9];
        z10 = zz[10];
        z11 = zz[11];
        ulong z12 = zz[12];
        z13 = zz[13];
        zz[0] = z0 ^ z1 << 59;
        zz[1] = z1 >> 5 ^ z2 << 54;
        zz[2] = z2 >> 10 ^ z3 << 49;
        zz[3] = z3 >> 15 ^ z4 << 44;
        zz[4] = z4 >> 20 ^ z5 << 39;
        zz[5] = z5 >> 25 ^ z6 << 34;
        zz[6] = z6 >> 30 ^ z7 << 29;
        zz[7] = z7 >> 35 ^ z8 << 24;
        zz[8] = z8 >> 40 ^ z9 << 19;
        zz[9] = z9 >> 45 ^ z10 << 14;
        zz[10] = z10 >> 50 ^ z11 << 9;
        zz[11] = z11 >> 55 ^ z12 << 4 ^ z13 << 63;
        zz[12] = z13 >> 1;
    }

    /// <summary>
    /// Cuts the element into seven 59-bit limbs using the mask 2^59 − 1. The last limb holds the
    /// remaining 409 − 6·59 = 55 bits. Limb 1, for example, takes x0's top 5 bits and x1's low 54
    /// bits.
    /// </summary>
    protected static void SplitWords(ulong[] x, ulong[] z) {
        ulong x0 = x[0];
        ulong x1 = x[1];
        ulong x2 = x[2];
        ulong x3 = x[3];
        ulong x4 = x[4];
        ulong x5 = x[5];
        ulong x6 = x[6];
        z[0] = x0 & 576460752303423487UL;
        z[1] = (x0 >> 59 ^ x1 << 5) & 576460752303423487UL;
        z[2] = (x1 >> 54 ^ x2 << 10) & 576460752303423487UL;
        z[3] = (x2 >> 49 ^ x3 << 15) & 576460752303423487UL;
        z[4] = (x3 >> 44 ^ x4 << 20) & 576460752303423487UL;
        z[5] = (x4 >> 39 ^ x5 << 25) & 576460752303423487UL;
        z[6] = x5 >> 34 ^ x6 << 30;
    }

    /// <summary>
    /// Multiplies limb by limb in a Karatsuba style: 7 diagonal products, then 21 pair products,
    /// with zz[k] holding the coefficient at bit 59k until ShiftLeft1 repacks it. u is allocated
    /// fresh, so u[0] stays zero as AccumulateProduct requires.
    /// </summary>
    protected static void Multiply(ulong[] x, ulong[] y, ulong[] zz) {
        ulong[] a = new ulong[7];
        ulong[] b = new ulong[7];
        SplitWords(x, a);
        SplitWords(y, b);
        ulong[] u = new ulong[8];
        ulong even, odd, total;
        // Each diagonal product a[i]·b[i] goes to limb 2i, with its high part in limb 2i + 1.
        for (int i = 0; i < 7; i++) {
            AccumulateProduct(u, a[i], b[i], zz, i << 1);
        }
        // These running XORs add to each limb position the diagonal products that the pair
        // products added below also contain there. Those products then cancel in GF(2), leaving
        // only the cross terms a_i·b_j + a_j·b_i.
        even = zz[0];
        odd = zz[1];
        even ^= zz[2];
        zz[1] = even ^ odd;
        odd ^= zz[3];
        even ^= zz[4];
        zz[2] = even ^ odd;
        odd ^= zz[5];
        even ^= zz[6];
        zz[3] = even ^ odd;
        odd ^= zz[7];
        even ^= zz[8];
        zz[4] = even ^ odd;
        odd ^= zz[9];
        even ^= zz[10];
        zz[5] = even ^ odd;
        odd ^= zz[11];
        even ^= zz[12];
        zz[6] = even ^ odd;
        odd ^= zz[13];
        total = even ^ odd;
        zz[7] = zz[0] ^ total;
        zz[8] = zz[1] ^ total;
        zz[9] = zz[2] ^ total;
        zz[10] = zz[3] ^ total;
        zz[11] = zz[4] ^ total;
        zz[12] = zz[5] ^ total;
        zz[13] = zz[6] ^ total;
        // Each call adds (a_i ^ a_j)·(b_i ^ b_j) at limb i + j, and the 21 calls cover every pair
        // i < j of the 7 limbs.
        AccumulateProduct(u, a[0] ^ a[1], b[0] ^ b[1], zz, 1);
        AccumulateProduct(u, a[0] ^ a[2], b[0] ^ b[2], zz, 2);
        AccumulateProduct(u, a[0] ^ a[3], b[0] ^ b[3], zz, 3);
        AccumulateProduct(u, a[1] ^ a[2], b[1] ^ b[2], zz, 3);
        AccumulateProduct(u, a[0] ^ a[4], b[0] ^ b[4], zz, 4);
        AccumulateProduct(u, a[1] ^ a[3], b[1] ^ b[3], zz, 4);
        AccumulateProduct(u, a[0] ^ a[5], b[0] ^ b[5], zz, 5);
        AccumulateProduct(u, a[1] ^ a[4], b[1] ^ b[4], zz, 5);
        AccumulateProduct(u, a[2] ^ a[3], b[2] ^ b[3], zz, 5);
        AccumulateProduct(u, a[0] ^ a[6], b[0] ^ b[6], zz, 6);
        AccumulateProduct(u, a[1] ^ a[5], b[1] ^ b[5], zz, 6);
        AccumulateProduct(u, a[2] ^ a[4], b[2] ^ b[4], zz, 6);
        AccumulateProduct(u, a[1] ^ a[6], b[1] ^ b[6], zz, 7);
        AccumulateProduct(u, a[2] ^ a[5], b[2] ^ b[5], zz, 7);
        AccumulateProduct(u, a[3] ^ a[4], b[3] ^ b[4], zz, 7);
        AccumulateProduct(u, a[2] ^ a[6], b[2] ^ b[6], zz, 8);
        AccumulateProduct(u, a[3] ^ a[5], b[3] ^ b[5], zz, 8);
        AccumulateProduct(u, a[3] ^ a[6], b[3] ^ b[6], zz, 9);
        AccumulateProduct(u, a[4] ^ a[5], b[4] ^ b[5], zz, 9);
        AccumulateProduct(u, a[4] ^ a[6], b[4] ^ b[6], zz, 10);
        AccumulateProduct(u, a[5] ^ a[6], b[5] ^ b[6], zz, 11);
        ShiftLeft1(zz);
    }

    /// <summary>
    /// Computes the carry-less product of two 59-bit limbs and XORs it into z[zOff] (low 59 bits)
    /// and z[zOff + 1] (the rest). u[k] holds the carry-less multiple k·y for k = 1..7, and u[0]
    /// must be zero. x is consumed six bits at a time as two 3-bit lookups.
    /// </summary>
    protected static void AccumulateProduct(ulong[] u, ulong x, ulong y, ulong[] z, int zOff) {
        u[1] = y;
        u[2] = u[1] << 1;
        u[3] = u[2] ^ y;
        u[4] = u[2] << 1;
        u[5] = u[4] ^ y;
        u[6] = u[3] << 1;
        u[7] = u[6] ^ y;
        uint j = (uint)x;
        int k;
        ulong g;
        ulong h = 0UL;
        // The lowest six bits of x go straight into g. The loop then handles k = 54, 48, …, 6 for
        // the higher groups.
        g = u[(int)j & 7] ^ u[(int)(j >> 3) & 7] << 3;
        k = 54;
        do {
            j = (uint)(x >> k);
            ulong t = u[(int)j & 7] ^ u[(int)(j >> 3) & 7] << 3;
            g ^= t << k;
            // t >> -k works because C# uses only the low 6 bits of a 64-bit shift count. It shifts
            // by 64 − k, collecting into h the bits of t << k that fell past bit 63.
            h ^= t >> -k;
            k -= 6;
        } while (k > 0);
        z[zOff] ^= g & 576460752303423487UL;
        // g's bits from 59 up, together with h moved up by 64 − 59 = 5, form the high part.
        z[zOff + 1] ^= g >> 59 ^ h << 5;
    }

    /// <summary>
    /// Fills a 13-word double-width result: words 0–11 come from x[0..5] through BitPacking.ono,
    /// and word 12 from the low 32 bits of x[6], which is enough since word 6 uses only 25 bits.
    /// </summary>
    protected static void Spread(ulong[] x, ulong[] zz) {
        BitPacking.ono(x, 0, 6, zz, 0);
        zz[12] = BitPacking.onq((uint)x[6]);
    }
}
