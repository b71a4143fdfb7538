/// <summary>
/// Wraps an ISet and a collection so that reads pass through and writes to the set throw. Feeds
/// bytes into a block transform only after its first 16 bytes have filled an IV. Builds reference
/// elements from assembly and module attributes. BundleWriter collects digest OIDs and signers into
/// its names list and digests table. WrapStream then sets started and writes the outer object, a
/// version, the algorithm set and the content type. It returns a CompletionStream whose writes fan
/// out through TeeStreams to the optional data stream, the optional encapsulated content stream and
/// one DigestSink per digest. Once started, any digest not already registered causes
/// InvalidOperationException, so every signer must be added before WrapStream, and disposing the
/// returned stream calls Complete.
/// </summary>
internal sealed class ReadOnlySetView<T0> : System.Collections.Generic.ISet<T0>, System.Collections.Generic.ICollection<T0>, System.Collections.Generic.IEnumerable<T0>, System.Collections.IEnumerable {
    /// <summary>
    /// The set is kept by reference, not copied, so changes made to it through other references
    /// show up in this view.
    /// </summary>
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private System.Collections.Generic.ISet<T0> inner;
    public ReadOnlySetView(System.Collections.Generic.ISet<T0> set) {
        inner = set;
    }
    public System.Collections.Generic.IEnumerator<T0> GetEnumerator() {
        return this.inner.GetEnumerator();
    }
    System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() {
        // IEnumerator<T0> derives from IEnumerator, so this cast of the generic enumerator always
        // succeeds.
        return (System.Collections.IEnumerator) this.GetEnumerator();
    }
    /// <summary>
    /// Every mutating member throws the same NotSupportedException, including the explicit
    /// ISet&lt;T0&gt;.Add below, so the view never changes the wrapped set.
    /// </summary>
    public void Add(T0 item) {
        throw new System.NotSupportedException(StringTable.Get(-1702957026));
    }
    public void UnionWith(System.Collections.Generic.IEnumerable<T0> other) {
        throw new System.NotSupportedException(StringTable.Get(-1702957026));
    }
    public void IntersectWith(System.Collections.Generic.IEnumerable<T0> other) {
        throw new System.NotSupportedException(StringTable.Get(-1702957026));
    }
    public void ExceptWith(System.Collections.Generic.IEnumerable<T0> other) {
        throw new System.NotSupportedException(StringTable.Get(-1702957026));
    }
    public void SymmetricExceptWith(System.Collections.Generic.IEnumerable<T0> other) {
        throw new System.NotSupportedException(StringTable.Get(-1702957026));
    }
    public bool IsSubsetOf(System.Collections.Generic.IEnumerable<T0> other) {
        // The set comparisons do not modify anything, so the wrapped set answers them using
        // whatever equality comparer it was built with.
        return this.inner.IsSubsetOf(other);
    }
    public bool IsSupersetOf(System.Collections.Generic.IEnumerable<T0> other) {
        return this.inner.IsSupersetOf(other);
    }
    public bool IsProperSupersetOf(System.Collections.Generic.IEnumerable<T0> other) {
        return this.inner.IsProperSupersetOf(other);
    }
    public bool IsProperSubsetOf(System.Collections.Generic.IEnumerable<T0> other) {
        return this.inner.IsProperSubsetOf(other);
    }
    public bool Overlaps(System.Collections.Generic.IEnumerable<T0> other) {
        return this.inner.Overlaps(other);
    }
    public bool SetEquals(System.Collections.Generic.IEnumerable<T0> other) {
        return this.inner.SetEquals(other);
    }
    bool System.Collections.Generic.ISet<T0>.Add(T0 item) {
        throw new System.NotSupportedException(StringTable.Get(-1702957026));
    }
    public void Clear() {
        throw new System.NotSupportedException(StringTable.Get(-1702957026));
    }
    public bool Contains(T0 item) {
        return this.inner.Contains(item);
    }
    /// <summary>
    /// Argument checks for array and arrayIndex come from the wrapped set's CopyTo.
    /// </summary>
    public void CopyTo(T0[] array, int arrayIndex) {
        this.inner.CopyTo(array, arrayIndex);
    }
    public bool Remove(T0 item) {
        throw new System.NotSupportedException(StringTable.Get(-1702957026));
    }
    public int Count {
        get {
            return this.inner.Count;
        }
    }
    /// <summary>
    /// This is true whatever the wrapped set reports, which keeps it consistent with the throwing
    /// mutators above.
    /// </summary>
    public bool IsReadOnly {
        get {
            return true;
        }
    }
}
/// <summary>
/// The first 16 input bytes are collected as an IV. A BufferedTransform is then built from the
/// copied key and that IV, and every later byte goes through it.
/// </summary>
internal sealed class CipherBlockTransform : IBlockSource {
    private BufferedTransform transform;
    /// <summary>
    /// This is a private copy of keyData from offset for length bytes, so later changes to the
    /// caller's array do not reach the transform.
    /// </summary>
    private byte[] key;
    /// <summary>
    /// This becomes true once ivOffset reaches 16. Until then transform is null.
    /// </summary>
    private bool initialized;
    /// <summary>
    /// This counts the IV bytes gathered so far, from 0 to 16, across any number of TransformBlock
    /// calls.
    /// </summary>
    private int ivOffset;
    private byte[] iv = new byte[16];
    public CipherBlockTransform(byte[] keyData, int offset, int length) {
        this.key = new byte[length];
        System.Array.Copy((System.Array) keyData, offset, (System.Array) this.key, 0, length);
    }
    public byte[] TransformBlock(byte[] input, int offset, int length) {
        if (this.initialized)
            return this.transform.ProcessBytes(input, offset, length);
        // For example, with ivOffset 10 and a 20-byte call, taken is min(6, 20) = 6. That
        // completes the IV, and the other 14 bytes go to the new transform in this same call.
        int taken = System.Math.Min(this.iv.Length - this.ivOffset, length);
        System.Array.Copy((System.Array) input, offset, (System.Array) this.iv, this.ivOffset, taken);
        offset += taken;
        length -= taken;
        this.ivOffset += taken;
        if (this.ivOffset == this.iv.Length) {
            this.transform = new BufferedTransform(false, this.key, this.iv);
            this.initialized = true;
            // If the call ended exactly at the IV boundary, nothing is left to process and the
            // method falls through to return null.
            if (length > 0)
                return this.transform.ProcessBytes(input, offset, length);
        }
        // Null means no output yet: either the IV is still incomplete or this call held only IV
        // bytes. Callers must accept null from any call.
        return (byte[]) null;
    }
    public byte[] TransformFinalBlock() {
        // If fewer than 16 bytes ever arrived, no transform exists, and the final step returns
        // null rather than throwing.
        if (this.transform == null)
            return (byte[]) null;
        return this.transform.DoFinal();
    }
}
/// <summary>
/// This forwards every ReadOnlyCollectionBase member to an ICollectionEx. Unlike ReadOnlySetView,
/// IsReadOnly and IsFixedSize come from the wrapped collection instead of being fixed.
/// </summary>
internal sealed class CollectionAdapter : ReadOnlyCollectionBase {
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private readonly ICollectionEx inner;
    public CollectionAdapter(ICollectionEx collection) {
        inner = collection;
    }
    public override bool Contains(object item) {
        return this.inner.Contains(item);
    }
    public override void CopyTo(System.Array array, int index) {
        this.inner.CopyTo(array, index);
    }
    public override int Count {
        get {
            return this.inner.Count;
        }
    }
    public override System.Collections.IEnumerator GetEnumerator() {
        return this.inner.GetEnumerator();
    }

    [System.Runtime.CompilerServices.SpecialName]
    public override bool IsFixedSize() {
        return this.inner.IsFixedSize();
    }

    /// <summary>
    /// The value is whatever the wrapped collection reports, so this adapter can report false.
    /// </summary>
    [System.Runtime.CompilerServices.SpecialName]
    public override bool IsReadOnly() {
        return this.inner.IsReadOnly();
    }
    public override bool IsSynchronized {
        get {
            return this.inner.IsSynchronized;
        }
    }
    /// <summary>
    /// This is the wrapped collection's own SyncRoot, so locking it here and locking it through the
    /// wrapped collection use the same object.
    /// </summary>
    public override object SyncRoot {
        get {
            return this.inner.SyncRoot;
        }
    }
}
/// <summary>
/// This builds an element of kind Reference. The With methods cast SetAttribute's result to
/// ReferenceBuilder so calls can be chained, and the getters read typed values back from the
/// attribute map by the same keys.
/// </summary>
internal sealed class ReferenceBuilder : ElementBuilder {
    public override AttributeKey Kind() {
        return AttributeKey.Reference;
    }

    public ReferenceBuilder WithAssembly(TextValue assembly) {
        return (ReferenceBuilder) this.SetAttribute(AttributeKey.Assembly, (Value) assembly);
    }

    public TextValue Assembly() {
        return this.GetAttributes().GetText(AttributeKey.Assembly);
    }

    public NodeList Module() {
        return this.GetAttributes().GetNodes(AttributeKey.Module);
    }

    public ReferenceBuilder WithModule(NodeList module) {
        return (ReferenceBuilder) this.SetAttribute(AttributeKey.Module, (Value) module);
    }
}
internal sealed partial class BundleWriter : BundleWriterBase {
    /// <summary>
    /// WrapStream sets this. After that point RegisterName accepts only names already listed and
    /// AddName cannot create new digests.
    /// </summary>
    private bool started;
    /// <summary>
    /// This is passed to ArchiveFormat.CreateOutputStream for encapsulated content. It is 0 unless
    /// SetBufferSize is called before WrapStream.
    /// </summary>
    private int bufferSize;
    /// <summary>
    /// Each private AddSigner call adds one EntryRecord here, pairing the signer's entry with its
    /// digest OID.
    /// </summary>
    private readonly System.Collections.IList signerEntries = ListFactory.CreateList();
    /// <summary>
    /// This holds the digest OIDs exactly as registered, including those coming from OnSignerAdded.
    /// WrapStream writes each one into the algorithm set.
    /// </summary>
    private readonly ICollectionEx names = (ICollectionEx) new OidList();
    /// <summary>
    /// Entries are keyed by canonical digest name. Two OIDs with the same canonical name share one
    /// digest object, which receives the content once.
    /// </summary>
    private readonly System.Collections.IDictionary digests = ListFactory.CreateHashtable();
    private readonly System.Collections.IDictionary auxiliaryDigests = ListFactory.CreateHashtable();
    public BundleWriter() {
    }
    public BundleWriter(RandomSource2 random)
      : base(random) {
    }
    private static readonly ReflectionMapper mapper = ReflectionMapper.Instance;
    public void SetBufferSize(int size) {
        this.bufferSize = size;
    }
    public void AddNames(string[] values) {
        this.AddNames((System.Collections.IEnumerable) values);
    }
    public void AddNames(System.Collections.IEnumerable values) {
        // Each element is cast to string by the foreach, so a non-string element throws
        // InvalidCastException. Elements before it stay registered.
        foreach (string value in values)
            this.AddName(value);
    }
    public void AddSigner(AlgorithmCore privateKey, ChainElement certificate, string digestOid) {
        // The short overloads default the signed attributes to an empty DefaultAttributeReader and
        // pass no unsigned reader.
        this.AddSigner(privateKey, certificate, digestOid, (IDictionaryReader) new DefaultAttributeReader(), (IDictionaryReader) null);
    }
    public void AddSigner(AlgorithmCore privateKey, ChainElement certificate, string encryptionOid, string digestOid) {
        this.AddSigner(privateKey, certificate, encryptionOid, digestOid, (IDictionaryReader) new DefaultAttributeReader(), (IDictionaryReader) null);
    }
    public void AddSigner(AlgorithmCore privateKey, ChainElement certificate, string digestOid, AttributeTable signedAttributes, AttributeTable unsignedAttributes) {
        // With AttributeTable arguments, signed attributes go through DefaultAttributeReader and
        // unsigned ones through SimpleAttributeReader.
        this.AddSigner(privateKey, certificate, digestOid, (IDictionaryReader) new DefaultAttributeReader(signedAttributes), (IDictionaryReader) new SimpleAttributeReader(unsignedAttributes));
    }
    public void AddSigner(AlgorithmCore privateKey, ChainElement certificate, string encryptionOid, string digestOid, AttributeTable signedAttributes, AttributeTable unsignedAttributes) {
        this.AddSigner(privateKey, certificate, encryptionOid, digestOid, (IDictionaryReader) new DefaultAttributeReader(signedAttributes), (IDictionaryReader) new SimpleAttributeReader(unsignedAttributes));
    }
    public void AddSigner(AlgorithmCore privateKey, ChainElement certificate, string digestOid, IDictionaryReader signedAttributes, IDictionaryReader unsignedAttributes) {
        // When no encryption OID is given, the mapper resolves one from the private key and the
        // digest OID.
        this.AddSigner(privateKey, certificate, BundleWriter.mapper.ResolveClassName(privateKey, digestOid), digestOid, signedAttributes, unsignedAttributes);
    }
    public void AddSigner(AlgorithmCore privateKey, ChainElement certificate, string encryptionOid, string digestOid, IDictionaryReader signedAttributes, IDictionaryReader unsignedAttributes) {
        // Certificate overloads turn the certificate into a SignerIdentifier, and byte[] overloads
        // turn the key identifier into one. Both paths end in the private AddSigner.
        this.AddSigner(privateKey, BundleWriterBase.CreateSignerIdentifier(certificate), encryptionOid, digestOid, signedAttributes, unsignedAttributes);
    }
    public void AddSigner(AlgorithmCore privateKey, byte[] keyIdentifier, string digestOid) {
        this.AddSigner(privateKey, keyIdentifier, digestOid, (IDictionaryReader) new DefaultAttributeReader(), (IDictionaryReader) null);
    }
    public void AddSigner(AlgorithmCore privateKey, byte[] keyIdentifier, string encryptionOid, string digestOid) {
        this.AddSigner(privateKey, keyIdentifier, encryptionOid, digestOid, (IDictionaryReader) new DefaultAttributeReader(), (IDictionaryReader) null);
    }
    public void AddSigner(AlgorithmCore privateKey, byte[] keyIdentifier, string digestOid, AttributeTable signedAttributes, AttributeTable unsignedAttributes) {
        this.AddSigner(privateKey, keyIdentifier, digestOid, (IDictionaryReader) new DefaultAttributeReader(signedAttributes), (IDictionaryReader) new SimpleAttributeReader(unsignedAttributes));
    }
    public void AddSigner(AlgorithmCore privateKey, byte[] keyIdentifier, string digestOid, IDictionaryReader signedAttributes, IDictionaryReader unsignedAttributes) {
        this.AddSigner(privateKey, keyIdentifier, BundleWriter.mapper.ResolveClassName(privateKey, digestOid), digestOid, signedAttributes, unsignedAttributes);
    }
    public void AddSigner(AlgorithmCore privateKey, byte[] keyIdentifier, string encryptionOid, string digestOid, IDictionaryReader signedAttributes, IDictionaryReader unsignedAttributes) {
        this.AddSigner(privateKey, BundleWriterBase.CreateSignerIdentifier(keyIdentifier), encryptionOid, digestOid, signedAttributes, unsignedAttributes);
    }
    private void AddSigner(AlgorithmCore privateKey, SignerIdentifier identifier, string encryptionOid, string digestOid, IDictionaryReader signedAttributes, IDictionaryReader unsignedAttributes) {
        // The digest is registered before the entry is built. If the ArtifactEntry constructor
        // then throws, the digest OID stays registered but no signer is added.
        this.AddName(digestOid);
        BundleWriter.ArtifactEntry entry = new BundleWriter.ArtifactEntry(this, privateKey, identifier, digestOid, encryptionOid, signedAttributes, unsignedAttributes);
        this.signerEntries.Add((object) new BundleWriter.EntryRecord((ILinkResolver) entry, digestOid));
    }
    /// <summary>
    /// Signers added by the base class register only their digest OID in names, without creating a
    /// digest object. After WrapStream this throws unless that OID is already listed.
    /// </summary>
    internal override void OnSignerAdded(Signer signer) {
        this.RegisterName(signer.GetDigestAlgorithm().GetAlgorithm().GetIdentifier());
    }
    public System.IO.Stream WrapStream(System.IO.Stream output) {
        return this.WrapStream(output, false);
    }
    public System.IO.Stream WrapStream(System.IO.Stream output, bool encapsulate) {
        return this.WrapStream(output, BundleWriterBase.DefaultContentType, encapsulate);
    }
    public System.IO.Stream WrapStream(System.IO.Stream output, bool encapsulate, System.IO.Stream dataOutput) {
        return this.WrapStream(output, BundleWriterBase.DefaultContentType, encapsulate, dataOutput);
    }
    public System.IO.Stream WrapStream(System.IO.Stream output, string contentType, bool encapsulate) {
        return this.WrapStream(output, contentType, encapsulate, (System.IO.Stream) null);
    }
    /// <summary>
    /// Both output streams must be writable. dataOutput may be null, in which case content reaches
    /// only the encapsulated stream, if any, and the digests.
    /// </summary>
    public System.IO.Stream WrapStream(System.IO.Stream output, string contentType, bool encapsulate, System.IO.Stream dataOutput) {
        if (output == null)
            throw new System.ArgumentNullException(StringTable.Get(-1703191483));
        if (!output.CanWrite)
            throw new System.ArgumentException(StringTable.Get(-1703191470), StringTable.Get(-1703191438));
        if (dataOutput != null && !dataOutput.CanWrite)
            throw new System.ArgumentException(StringTable.Get(-1703191470), StringTable.Get(-1703191537));
        // This is set before anything is written, so signers added from here on must reuse digests
        // that are already registered.
        this.started = true;
        BufferStream signedData;
        // Three nested BufferStreams are built: root carries the outer type OID, signedData is
        // written into root's output, and content is written into signedData's output.
        BufferStream root = new BufferStream(output);
        root.AddObject(Defaults.SignedDataType);
        signedData = new BufferStream(root.GetOutputStream(), 0, true);
        BufferStream content;
        ObjectIdentifier2 contentOid = contentType == null ? (ObjectIdentifier2) null : new ObjectIdentifier2(contentType);
        // The version comes first, computed from certificates, revocations, content type and
        // signers, followed by the digest algorithm set.
        signedData.AddObject(this.GetVersion(contentOid));
        ItemList3 algorithms = new ItemList3();
        byte[] encoded;
        System.IO.Stream contentStream, target, digestTarget;
        // Every registered name, including those that have no digest object, is written with
        // DefaultCipher.Instance as its parameters.
        foreach (string name in this.names) {
            algorithms.Add((Asn1Object) new AlgorithmIdentifier2(new ObjectIdentifier2(name), (Asn1Object) DefaultCipher.Instance));
        }
        encoded = new DerValueWrapper(algorithms).GetEncoded();
        signedData.GetOutputStream().Write(encoded, 0, encoded.Length);
        content = new BufferStream(signedData.GetOutputStream());
        content.AddObject(contentOid);
        // Content bytes are embedded in the structure only when encapsulate is true. Otherwise
        // they reach only dataOutput and the digests.
        contentStream = !encapsulate ? (System.IO.Stream) null : (System.IO.Stream) ArchiveFormat.CreateOutputStream(content.GetOutputStream(), 0, true, this.bufferSize);
        // If both streams are null, Combine returns a NullWriter, so the content is discarded but
        // still digested.
        target = BundleWriter.Combine(dataOutput, contentStream);
        // The digests are chained on top of the target, so every write reaches the target and each
        // digest.
        digestTarget = BundleWriter.AttachDigests((System.Collections.ICollection) this.digests.Values, target);
        return (System.IO.Stream) new BundleWriter.CompletionStream(this, digestTarget, contentType, root, signedData, content);
    }
    /// <summary>
    /// Before start, every name is appended. After start, only membership is checked, and an
    /// unknown name throws InvalidOperationException.
    /// </summary>
    private void RegisterName(string name) {
        if (!this.started) {
            this.names.Add((object) name);
            return;
        }
        if (!this.names.Contains((object) name))
            throw new System.InvalidOperationException(StringTable.Get(-1703191548));
    }
    /// <summary>
    /// For example, a second OID with the same canonical name as an earlier one is added to names
    /// but reuses the existing digest.
    /// </summary>
    private void AddName(string name) {
        this.RegisterName(name);
        string canonicalName = BundleWriter.mapper.GetCanonicalName(name);
        IByteBuffer digest = (IByteBuffer) this.digests[(object) canonicalName];
        if (digest != null)
            return;
        // After start, a listed name that has no digest, such as one registered through
        // OnSignerAdded, cannot get one because the content streams are already wired.
        if (this.started)
            throw new System.InvalidOperationException(StringTable.Get(-1703197730));
        digest = BundleWriter.mapper.LoadWithFallback(canonicalName);
        this.digests[(object) canonicalName] = (object) digest;
    }
    /// <summary>
    /// A null content still produces the structure with no content bytes. The stream is disposed
    /// either way, which triggers Complete.
    /// </summary>
    internal void WriteContent(System.IO.Stream output, string contentType, bool encapsulate, System.IO.Stream dataOutput, IValueStore content) {
        System.IO.Stream stream = this.WrapStream(output, contentType, encapsulate, dataOutput);
        if (content != null)
            content.WriteTo(stream);
        ListFactory.SafeDispose((System.IDisposable) stream);
    }
    /// <summary>
    /// Certificates tagged 3, or any tagged revocation, give 5; tag 2 gives 4. Tag 1, a non-data
    /// content type or a version-3 signer give 3, and anything else gives 1. For example, only a
    /// tag-1 certificate with data content gives 3.
    /// </summary>
    private Counter GetVersion(ObjectIdentifier2 contentOid) {
        Asn1Helper tagged;
        bool hasTagThree = false;
        bool hasTaggedRevocation = false;
        bool hasTagOne = false;
        bool hasTagTwo = false;
        if (this.Certificates != null) {
            foreach (object item in this.Certificates) {
                tagged = item as Asn1Helper;
                if (tagged != null) {
                    if (tagged.TagNumber() == 1) {
                        hasTagOne = true;
                    }
                    else if (tagged.TagNumber() == 2) {
                        hasTagTwo = true;
                    }
                    else if (tagged.TagNumber() == 3) {
                        hasTagThree = true;
                        // The loop stops at tag 3 because 5 is the highest result and no other
                        // item can change it.
                        break;
                    }
                }
            }
        }
        if (hasTagThree)
            return new Counter(5);
        if (this.Revocations != null) {
            foreach (object item in this.Revocations) {
                // The tag of a revocation item is not examined; being an Asn1Helper is enough to
                // give 5.
                if (item is Asn1Helper) {
                    hasTaggedRevocation = true;
                    break;
                }
            }
        }
        if (hasTaggedRevocation)
            return new Counter(5);
        if (hasTagTwo)
            return new Counter(4);
        return hasTagOne || !Defaults.DataType.Equals((object) contentOid) || this.HasVersionThreeSigner(this.Signers) ? new Counter(3) : new Counter(1);
    }
    private bool HasVersionThreeSigner(System.Collections.IList signers) {
        foreach (Signer signer in signers) {
            // Each signer is converted to its ASN.1 form and re-read as a SignerRecord so its
            // version number can be read.
            if (SignerRecord.GetInstance((object) signer.ToAsn1Object()).Version().IntValue() == 3)
                return true;
        }
        return false;
    }
    /// <summary>
    /// With digests d1 and d2 this builds Tee(Tee(target, d1), d2). The order follows the
    /// hashtable's enumeration.
    /// </summary>
    private static System.IO.Stream AttachDigests(System.Collections.ICollection digestValues, System.IO.Stream target) {
        System.IO.Stream result = target;
        foreach (IByteBuffer digest in digestValues) {
            result = BundleWriter.Combine(result, (System.IO.Stream) new DigestSink(digest));
        }
        return result;
    }
    private static System.IO.Stream OrNullStream(System.IO.Stream stream) {
        if (stream == null)
            return (System.IO.Stream) new NullWriter();
        return stream;
    }
    /// <summary>
    /// A null on either side collapses to the other stream, and when both are null the result is a
    /// NullWriter, so the result is never null.
    /// </summary>
    private static System.IO.Stream Combine(System.IO.Stream first, System.IO.Stream second) {
        if (first == null)
            return BundleWriter.OrNullStream(second);
        if (second == null)
            return BundleWriter.OrNullStream(first);
        return (System.IO.Stream) new TeeStream(first, second);
    }

    private sealed partial class CompletionStream : ByteWriter {
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private readonly BundleWriter owner;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private System.IO.Stream output;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private ObjectIdentifier2 contentType;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private BufferStream rootStream;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private BufferStream signedDataStream;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private BufferStream contentStream;
        public CompletionStream(BundleWriter owner, System.IO.Stream output, string contentType, BufferStream rootStream, BufferStream signedDataStream, BufferStream contentStream) {
            this.owner = owner;
            this.output = output;
            this.contentType = new ObjectIdentifier2(contentType);
            this.rootStream = rootStream;
            this.signedDataStream = signedDataStream;
            this.contentStream = contentStream;
        }
        /// <summary>
        /// Writes go straight to the fan-out stream built in WrapStream, with no buffering here.
        /// </summary>
        public override void WriteByte(byte value) {
            this.output.WriteByte(value);
        }
        public override void Write(byte[] buffer, int offset, int count) {
            this.output.Write(buffer, offset, count);
        }
        /// <summary>
        /// Complete runs only on explicit disposal, never when Dispose is called with disposing
        /// false, and it runs before the base class disposes.
        /// </summary>
        protected override void Dispose(bool disposing) {
            if (disposing)
                this.Complete();
            base.Dispose(disposing);
        }
    }

    /// <summary>
    /// This pairs a signer's entry with the digest OID it was registered under.
    /// </summary>
    private sealed class EntryRecord {
        internal readonly ILinkResolver entry;
        internal readonly string name;
        internal EntryRecord(ILinkResolver entry, string name) {
            this.entry = entry;
            this.name = name;
        }
    }

    /// <summary>
    /// This holds one signer's identifier, algorithm OIDs and attribute readers. Its constructor
    /// chooses and initialises the signing primitive as soon as the signer is added.
    /// </summary>
    private sealed class ArtifactEntry : ILinkResolver {
        private readonly BundleWriter owner;
        private readonly SignerIdentifier identifier;
        private readonly string digestOid;
        private readonly string encryptionOid;
        private readonly IDictionaryReader signedAttributes;
        private readonly IDictionaryReader unsignedAttributes;
        private readonly string encryptionName;
        private readonly IStringStream signer;
        internal ArtifactEntry(BundleWriter owner, AlgorithmCore privateKey, SignerIdentifier identifier, string digestOid, string encryptionOid, IDictionaryReader signedAttributes, IDictionaryReader unsignedAttributes) {
            this.owner = owner;
            this.identifier = identifier;
            this.digestOid = digestOid;
            this.encryptionOid = encryptionOid;
            this.signedAttributes = signedAttributes;
            this.unsignedAttributes = unsignedAttributes;
            this.encryptionName = BundleWriter.mapper.GetDisplayName(this.encryptionOid);
            // The descriptor name is the canonical digest name, a separator, and the display name
            // of the encryption OID.
            string algorithmName = BundleWriter.mapper.GetCanonicalName(this.digestOid) + StringTable.Get(-1703192618) + this.encryptionName;
            // With signed attributes, the combined digest-and-encryption descriptor is used.
            // Without them, only two encryption names are accepted, each mapped to a fixed
            // descriptor, and any other name throws CryptoWrapException.
            if (this.signedAttributes != null)
                this.signer = BundleWriter.mapper.ParseDescriptor(algorithmName);
            else if (this.encryptionName.Equals(StringTable.Get(-1703194598)))
                this.signer = BundleWriter.mapper.ParseDescriptor(StringTable.Get(-1703194598));
            else if (this.encryptionName.Equals(StringTable.Get(-1703194608)))
                this.signer = BundleWriter.mapper.ParseDescriptor(StringTable.Get(-1703191414));
            else
                throw new CryptoWrapException(StringTable.Get(-1703191400) + this.encryptionName + StringTable.Get(-1703191378));
            // The signer is initialised with the private key and the owner's Random, so an
            // unsuitable key fails inside AddSigner rather than during writing.
            this.signer.Begin(true, (CipherParameter) new KeyHolder((CipherParameter) privateKey, owner.Random));
        }
    }
}
