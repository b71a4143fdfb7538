/*
 * Serializes a document's object graph into PDF file syntax on a BufferedWriter2. WriteDocument
 * drives the whole pass. It writes the header, runs version 2.0 clean-up, sends the document's
 * object list through WriteObjectTo, and then appends packed blocks, cross-reference data and the
 * start pointer. ResolveObject, MapReference and NextObjectNumber share objectCount,
 * nextObjectNumber and referenceMap to hand out object numbers, and xrefEntries collects one entry
 * per written number. WriteObject and EncryptTree use resolveStack so that encryption always knows
 * which object number is being resolved. A document must be given through SetDocument before
 * writing, and Release and DisposeCore tear the state down afterwards.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Security.Cryptography;
using System.Text;

public sealed partial class DocumentWriter2 : IDisposable
{
    /// <summary>
    /// Dictionary written as the trailer. GetRootDictionary builds it lazily: the reader's trailer
    /// when there is a reader, otherwise a new PdfStream2.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private PdfObject2 rootDictionary;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private Document3 document;
    /// <summary>
    /// When true, every object is renumbered. ResolveObject routes numbers through MapReference,
    /// WriteObjects writes every object rather than only modified ones, and no previous-section
    /// offset is written.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool rebuildNumbering;
    /// <summary>
    /// Entries keyed by object number. A later entry for the same number replaces the earlier one,
    /// and FindNextRange reads the keys to find contiguous runs.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private Dictionary<long, XrefEntry> xrefEntries = new Dictionary<long, XrefEntry>();
    /// <summary>
    /// Largest value any entry puts in the third cross-reference stream column, either a generation
    /// number or a packed block's entry count. CreateXrefStream sizes that column from it.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private long maxEntryField;
    /// <summary>
    /// Packed block being filled by AddToPackedBlock. Null means the next packable object opens a
    /// new block.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private RecordWriter currentBlock;
    /// <summary>
    /// Maps a reference the document already knows to the freshly numbered reference used in this
    /// output. It is created lazily and dropped whenever numbering restarts.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private Dictionary<IKey, IKey> referenceMap;
    /// <summary>
    /// Next number to try when renumbering. Zero or less makes ResolveObject fall back to the
    /// object list's count.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int nextObjectNumber;
    /// <summary>
    /// Packed blocks in creation order. Their references are assigned lazily, and they are written
    /// after all direct objects.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private List<PageRecord> packedBlocks;
    /// <summary>
    /// References currently being resolved by WriteObject. The top entry supplies the object number
    /// that EncryptObject passes to the security handler.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private Stack<IKey> resolveStack = new Stack<IKey>();
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private ObjectList3 xrefTable;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private PropertyBag3 infoDictionary;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool isResolving;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private Dictionary<PdfObject2, object> objectCache;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private List<IKey> pendingRefs;
    /// <summary>
    /// When true, newly registered objects are not given Position(-1).
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool isDeferred;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool inContentsArray;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal bool leaveOpen;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal bool writeDirect;
    /// <summary>
    /// Set by FindNextRange when the object list holds keys above the object count, so that
    /// WriteXrefSection still writes sections past that count.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool extendedRange;
    /// <summary>
    /// When true, Release clears the contents of cached objects and DisposeCore also disposes the
    /// reader.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal bool isSharedContext;
    /// <summary>
    /// DisposeCore disposes the stream only when this is set.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal bool ownsStream;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private PdfReader reader;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private PropertyBag3 trailer;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private Stream stream;
    /// <summary>
    /// Cached object count. Zero means GetObjectCount reads it again from the reader's trailer.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int objectCount;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool disposed;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal PdfDocument3 documentModel;
    /// <summary>
    /// Opens a writer over an existing stream and creates a PdfReader on the same stream, handing
    /// it this writer. Null input throws.
    /// </summary>
    public DocumentWriter2(Stream input)
    {
        if (input == null) {
            throw new ArgumentNullException(StringResolver.Decode(-75618527));
        }

        stream = input;
        reader = new PdfReader(input, this);
    }

    /// <summary>
    /// Same as the single-argument constructor, but also records leaveOpen.
    /// </summary>
    public DocumentWriter2(Stream input, bool keepOpen)
    {
        if (input == null) {
            throw new ArgumentNullException(StringResolver.Decode(-75618527));
        }

        leaveOpen = keepOpen;
        stream = input;
        reader = new PdfReader(input, this);
    }

    /// <summary>
    /// Also records writeDirect.
    /// </summary>
    internal DocumentWriter2(Stream input, bool keepOpen, bool direct)
    {
        if (input == null) {
            throw new ArgumentNullException(StringResolver.Decode(-75618527));
        }

        leaveOpen = keepOpen;
        writeDirect = direct;
        stream = input;
        reader = new PdfReader(input, this);
    }

    /// <summary>
    /// Creates a writer with no stream or reader. GetTrailer then returns null, and
    /// GetRootDictionary makes a new PdfStream2.
    /// </summary>
    public DocumentWriter2()
    {
    }

    /// <summary>
    /// Sets up renumbered output: numbering starts at firstNumber, and the given info and trailer
    /// dictionaries are used instead of being read.
    /// </summary>
    internal DocumentWriter2(int firstNumber, PropertyBag3 info, PropertyBag3 trailerDictionary) : this()
    {
        nextObjectNumber = firstNumber;
        rebuildNumbering = true;
        infoDictionary = info;
        trailer = trailerDictionary;
    }

    /// <summary>
    /// Same as the previous constructor, but keeps an existing reader as the source of objects and
    /// entries.
    /// </summary>
    internal DocumentWriter2(int firstNumber, PropertyBag3 info, PropertyBag3 trailerDictionary, PdfReader source) : this ()
    {
        nextObjectNumber = firstNumber;
        rebuildNumbering = true;
        infoDictionary = info;
        trailer = trailerDictionary;
        reader = source;
    }

    /// <summary>
    /// Passes the repair flag on to the PdfReader; IsCompressed later reports the reader's
    /// IsRepaired.
    /// </summary>
    internal DocumentWriter2(bool repair, Stream input)
    {
        if (input == null) {
            throw new ArgumentNullException(StringResolver.Decode(-75618527));
        }

        stream = input;
        reader = new PdfReader(input, this, repair);
    }

    /// <summary>
    /// Keeps the PdfDocument3 model alongside the stream and reader.
    /// </summary>
    internal DocumentWriter2(Stream input, PdfDocument3 model)
    {
        if (input == null) {
            throw new ArgumentNullException(StringResolver.Decode(-75618527));
        }

        documentModel = model;
        stream = input;
        reader = new PdfReader(input, this);
    }

    internal bool IsResolving()
    {
        return isResolving;
    }

    internal void SetResolving(bool value)
    {
        isResolving = value;
    }

    /// <summary>
    /// Fills the cache from the reader's unwrapped catalog on first use. A result that is not a
    /// PropertyBag3 leaves it null, so the lookup runs again on the next call.
    /// </summary>
    public PropertyBag3 GetTrailer()
    {
        if (trailer == null && reader != null) {
            trailer = UnwrapIndirect(reader.GetCatalog()) as PropertyBag3;
        }

        return trailer;
    }

    internal Stream GetOutputStream()
    {
        return reader.GetStream();
    }

    /// <summary>
    /// Returns the current count and raises the count by one. A count of zero is first raised to
    /// one, so zero is never handed out: a count of 0 returns 1 and leaves the count at 2.
    /// </summary>
    internal int NextObjectNumber()
    {
        int number;
        if (GetObjectCount() == 0) {
            number = GetObjectCount();
            this.SetObjectCount(number + 1);
        }

        number = GetObjectCount();
        this.SetObjectCount(number + 1);
        return number;
    }

    internal PdfReader GetContext()
    {
        return reader;
    }

    /// <summary>
    /// Reads the count lazily from the reader trailer's entry and unwraps an indirect value. With
    /// no reader or no entry it uses zero, which keeps objectCount at zero, so the lookup repeats
    /// on every call.
    /// </summary>
    internal int GetObjectCount()
    {
        NumericValue size;
        if (objectCount == 0) {
            PdfObject2 value = null;
            if (reader != null) {
                value = reader.GetTrailer().GetValue(StringResolver.Decode(-75527534));
            }

            if (value != null) {
                size = UnwrapIndirect(value) as NumericValue;
            }
            else
            {
                size = new NumericValue(0);
            }

            objectCount = size.IntValue();
        }

        return objectCount;
    }

    /// <summary>
    /// Zero is rejected; GetObjectCount treats a zero count as not yet loaded.
    /// </summary>
    internal void SetObjectCount(int value)
    {
        if (value == 0) {
            throw new ArgumentException(StringResolver.Decode(-75618510), StringResolver.Decode(-75619106));
        }

        objectCount = value;
    }

    public Document3 GetDocument()
    {
        return document;
    }

    /// <summary>
    /// Also caches the document's object list as xrefTable, which GetXrefTable, WriteObject,
    /// ResolveObject and Release rely on.
    /// </summary>
    public void SetDocument(Document3 value)
    {
        if (value == null) {
            throw new ArgumentNullException(StringResolver.Decode(-75758848));
        }

        document = value;
        xrefTable = document.GetObjectList();
    }

    internal ObjectList3 GetXrefTable()
    {
        return xrefTable;
    }

    /// <summary>
    /// Picks the trailer dictionary lazily, then on every call removes one resolved key from it if
    /// present, so callers never see that entry.
    /// </summary>
    internal PropertyBag3 GetRootDictionary()
    {
        if (rootDictionary == null) {
            PropertyBag3 dictionary;
            if (reader != null) {
                dictionary = reader.GetTrailer();
            }
            else
            {
                dictionary = new PdfStream2();
            }

            rootDictionary = dictionary;
        }

        if ((rootDictionary as PropertyBag3).ContainsKey2(StringResolver.Decode(-75619094))) {
            (rootDictionary as PropertyBag3).Remove(new PdfName(StringResolver.Decode(-75619094)));
        }

        return rootDictionary as PropertyBag3;
    }

    internal bool IsDeferred()
    {
        return isDeferred;
    }

    internal void SetDeferred(bool value)
    {
        isDeferred = value;
    }

    internal StandardSecurityHandler GetEncryptor()
    {
        return reader.GetDecryptor();
    }

    /// <summary>
    /// Null throws; otherwise the reader stores the result of CreateCopy, and GetEncryptor reads it
    /// back from there.
    /// </summary>
    internal void SetEncryptor(StandardSecurityHandler value)
    {
        if (value == null) {
            throw new ArgumentNullException(StringResolver.Decode(-75619100));
        }

        reader.SetDecryptor(value.CreateCopy());
    }

    private ObjectList3 GetDocumentObjects()
    {
        return document.GetObjectList();
    }

    /// <summary>
    /// Resolves the info dictionary from the trailer on the first call. isResolving is set during
    /// that lookup and is cleared before every return.
    /// </summary>
    internal PropertyBag3 GetInfoDictionary()
    {
        if (infoDictionary == null) {
            isResolving = true;
            infoDictionary = UnwrapIndirect(GetRootDictionary().GetValue(StringResolver.Decode(-75619084))) as PropertyBag3;
        }

        isResolving = false;
        return infoDictionary;
    }

    /// <summary>
    /// The cache is created on first request, so this never returns null. SetObjectCache may
    /// replace it or set it to null.
    /// </summary>
    public Dictionary<PdfObject2, object> GetObjectCache()
    {
        if (objectCache == null) {
            objectCache = new Dictionary<PdfObject2, object>();
        }

        return objectCache;
    }

    public void SetObjectCache(Dictionary<PdfObject2, object> value)
    {
        objectCache = value;
    }

    /// <summary>
    /// Created on first request like the object cache.
    /// </summary>
    internal List<IKey> GetPendingRefs()
    {
        if (pendingRefs == null) {
            pendingRefs = new List<IKey>();
        }

        return pendingRefs;
    }

    internal void SetPendingRefs(List<IKey> value)
    {
        pendingRefs = value;
    }

    internal bool IsCompressed()
    {
        return reader.IsRepaired();
    }

    /// <summary>
    /// Returns the target of a ValueReference. Anything else, including null, comes back unchanged.
    /// </summary>
    public static PdfObject2 UnwrapIndirect(PdfObject2 value)
    {
        ValueReference reference = value as ValueReference;
        if (reference != (ValueReference) null) {
            value = reference.GetValue();
        }

        return value;
    }

    /// <summary>
    /// Resolves a value for writing. A ValueReference yields its target. An IKey is pushed on
    /// resolveStack and resolved through the reader, or through the object list when there is no
    /// reader. It then goes through ReplacePageObject and is registered in the table if new. Its
    /// tree is encrypted when the document is encrypted, unless its type name matches a resolved
    /// name and the encryptor's GetEncryptStrings returns false. The key is popped before
    /// returning.
    /// </summary>
    public PdfObject2 WriteObject(PdfObject2 value)
    {
        IKey reference = default(IKey);
        PdfObject2 resolved;
        PdfObject2 result = value;
        ObjectList3 table;
        bool decrypt = true;
        if (value is ValueReference) {
            result = ((ValueReference) value).GetValue();
        }
        else if (value is IKey) {
            reference = value as IKey;
            resolveStack.Push(value as IKey);
            resolved = null;
            if (reader != null) {
                resolved = reader.Resolve(value);
            }
            else if (GetXrefTable().ContainsKey(reference)) {
                resolved = GetXrefTable().FindItemByKey(reference);
            }

            // Page dictionaries are swapped for page objects before the table lookup below.
            resolved = ReplacePageObject(resolved);
            table = GetXrefTable();
            // A key already in the table yields the table's item, so every use of the key shares
            // one object.
            if (resolved != null) {
                if (table.ContainsKey(reference)) {
                    table.IndexOfKey(reference);
                    resolved = table.FindItemByKey(reference);
                }
                else
                {
                    table.AddWithKey(resolved, reference);
                    if (!isDeferred) {
                        resolved.Position(-1);
                        reference.Position(-1);
                    }
                }
            }

            result = resolved;
            PropertyBag3 dictionary = resolved as PropertyBag3;
            if (dictionary != null && dictionary.ContainsKey2(StringResolver.Decode(-75527449))) {
                PdfName type = dictionary.ResolveWithFallback(StringResolver.Decode(-75527449), (string) null) as PdfName;
                if (type != (PdfName) null && type.GetName() == StringResolver.Decode(-75624401).ToString() && GetEncryptor() != null) {
                    decrypt = GetEncryptor().GetEncryptStrings();
                }
            }

            if (GetDocument().IsEncrypted() & decrypt) {
                EncryptTree(result);
            }
        }

        // EncryptObject acts only while resolveStack is not empty, so a direct value is encrypted
        // here only when reached inside an outer key resolution.
        if (GetDocument().IsEncrypted() & decrypt) {
            IFlagSource flagSource = result as IFlagSource;
            this.EncryptObject(flagSource);
        }

        if (value is IKey) {
            resolveStack.Pop();
        }

        return result;
    }

    /// <summary>
    /// Encrypts one value in place using the object number on top of resolveStack. It does nothing
    /// when the document is not encrypted, the value is null or closed, no key is being resolved,
    /// there is no encryptor, or the encryptor's GetEncryptMetadata returns true.
    /// </summary>
    private void EncryptObject(IFlagSource value)
    {
        if (GetDocument().IsEncrypted() && value != null && !value.IsClosed() && resolveStack.Count > 0 && GetEncryptor() != null && !GetEncryptor().GetEncryptMetadata()) {
            StandardSecurityHandler handler = GetEncryptor();
            long number = resolveStack.Peek().ObjectNumber;
            value.Write2(handler, number);
        }
    }

    /// <summary>
    /// Returns true when the dictionary holds one resolved marker key or its type name matches
    /// either of two resolved names. EncryptTree then skips one entry of such a dictionary.
    /// </summary>
    private static bool IsExcludedFromEncryption(PropertyBag3 dictionary)
    {
        if (dictionary.ContainsKey2(StringResolver.Decode(-75619194))) {
            return true;
        }

        PdfName type = dictionary.GetValue(StringResolver.Decode(-75527449)) as PdfName;
        if (type != (PdfName) null) {
            if (!(type.GetName() == StringResolver.Decode(-75619178))) {
                return type.GetName() == StringResolver.Decode(-75619156);
            }

            return true;
        }

        return false;
    }

    /// <summary>
    /// Walks a value depth-first and passes each reached value to EncryptObject. Read-only
    /// dictionaries and the cached info dictionary are skipped entirely. A processed dictionary is
    /// made read-only while a key is being resolved and GetEncryptMetadata is false, so a second
    /// visit skips it. Arrays are walked item by item. Text values that are closed, exempt or raw
    /// are left alone.
    /// </summary>
    private void EncryptTree(PdfObject2 value)
    {
        PropertyBag3 dictionary = value as PropertyBag3;
        ObjectArray2 array = value as ObjectArray2;
        if (dictionary != null && !dictionary.IsReadOnly()) {
            if (infoDictionary != null && dictionary == infoDictionary) {
                return;
            }

            bool excluded = IsExcludedFromEncryption(dictionary);
            // Iterates over a snapshot list of the entries rather than the dictionary itself.
            using (List<KeyValuePair<PdfName, PdfObject2>>.Enumerator entries = new List<KeyValuePair<PdfName, PdfObject2>>(dictionary.GetEntries()).GetEnumerator())
            {
                while (entries.MoveNext()) {
                    KeyValuePair<PdfName, PdfObject2> entry = entries.Current;
                    if (!excluded || !(entry.Key.GetName() == StringResolver.Decode(-75671123))) {
                        EncryptTree(entry.Value);
                    }
                }
            }

            this.EncryptObject(dictionary as IFlagSource);
            if (resolveStack.Count > 0 && GetEncryptor() != null && !GetEncryptor().GetEncryptMetadata()) {
                dictionary.SetReadOnly(true);
            }

            return;
        }

        if (array != null) {
            foreach (PdfObject2 item in array)
            {
                PdfName name = item as PdfName;
                // inContentsArray is raised once the array contains a name equal to a resolved
                // value, and is lowered after the whole array is walked.
                if (name != (PdfName) null && name.GetName().Equals(StringResolver.Decode(-75501209))) {
                    inContentsArray = true;
                }

                EncryptTree(item);
            }

            inContentsArray = false;
            return;
        }

        if (value is TextValue) {
            TextValue text = (TextValue) value;
            if (!text.IsClosed() && !text.IsExempt() && !text.IsRaw()) {
                this.EncryptObject(value as IFlagSource);
            }
        }
        else
        {
            this.EncryptObject(value as IFlagSource);
        }
    }

    /// <summary>
    /// Delegates to the reader's GetDecodedBytes. Null input throws.
    /// </summary>
    public byte[] GetRawBytes(PdfObject2 value)
    {
        if (value == null) {
            throw new ArgumentNullException(StringResolver.Decode(-75619149));
        }

        return reader.GetDecodedBytes(value);
    }

    /// <summary>
    /// Records a direct entry at a byte offset. The generation feeds maxEntryField so the third
    /// stream column is wide enough.
    /// </summary>
    public void AddEntry(long offset, IKey reference)
    {
        if (reference == (IKey) null) {
            throw new ArgumentNullException(StringResolver.Decode(-75619250));
        }

        xrefEntries[reference.ObjectNumber] = new XrefEntry(offset, reference);
        maxEntryField = Math.Max(maxEntryField, (long) reference.GenerationNumber);
    }

    /// <summary>
    /// Records an entry for an object held in a packed block. The block's entry count feeds
    /// maxEntryField, which sizes the column that WriteXrefStreamRange fills with GetOffset for
    /// packed entries.
    /// </summary>
    public void AddPackedEntry(RecordWriter block, IKey reference)
    {
        xrefEntries[reference.ObjectNumber] = new XrefEntry(this, block, reference);
        maxEntryField = Math.Max(maxEntryField, (long) block.CountEntries());
    }

    /// <summary>
    /// Like AddEntry, but can mark the entry free. WriteDocument uses it for object zero.
    /// </summary>
    public void AddEntryWithFlag(long offset, IKey reference, bool isFree)
    {
        if (reference == (IKey) null) {
            throw new ArgumentNullException(StringResolver.Decode(-75619259));
        }

        xrefEntries[reference.ObjectNumber] = new XrefEntry(offset, reference, isFree);
        maxEntryField = Math.Max(maxEntryField, (long) reference.GenerationNumber);
    }

    /// <summary>
    /// Writes the whole document in a fixed order: header, objects, packed blocks, cross-reference
    /// data, start pointer. Packed blocks follow the objects because WriteObjectTo fills them. The
    /// cross-reference data comes last because it needs every entry and the count reached by then.
    /// </summary>
    public void WriteDocument(BufferedWriter2 writer)
    {
        if (writer == null) {
            throw new ArgumentNullException(StringResolver.Decode(-75619248));
        }

        PropertyBag3 encryptDictionary;
        long previousOffset;
        PropertyBag3 collection;
        int index;
        EncryptionSettings settings;
        PropertyBag3 root;
        // Under an incremental update, the header is written only when the trailer's root
        // dictionary lacks one resolved key. The root may be stored directly or through a
        // ValueReference.
        if (trailer != null && trailer.ContainsKey2(StringResolver.Decode(-75619217)) && GetDocument().GetOptions().IsIncrementalUpdate()) {
            root = null;
            if (trailer.GetValue(StringResolver.Decode(-75619217)) is PropertyBag3) {
                root = trailer.GetValue(StringResolver.Decode(-75619217)) as PropertyBag3;
            }
            else if (trailer.GetValue(StringResolver.Decode(-75619217)) is ValueReference) {
                root = ((ValueReference) trailer.GetValue(StringResolver.Decode(-75619217))).GetValue() as PropertyBag3;
            }

            if (!root.ContainsKey2(StringResolver.Decode(-75619205))) {
                WriteHeader(writer);
            }
        }
        else
        {
            WriteHeader(writer);
        }

        // Per-write state is cleared, so a reused writer starts with no packed blocks, reference
        // map or entries.
        settings = document.GetEncryptionSettings();
        referenceMap = null;
        if (packedBlocks != null) {
            packedBlocks.Clear();
        }

        currentBlock = null;
        if (xrefEntries != null) {
            xrefEntries.Clear();
        }

        // Indirect values in the trailer are added to the object list so that WriteObjects writes
        // them too.
        RegisterTrailerReferences();
        AnnotationObject catalog;
        PdfObject2 collectionValue, encryptValue;
        long xrefPosition;
        ScriptSession pageContents;
        if (GetDocument() != null) {
            // Version 2.0 clean-up for PdfDocument2. 256-bit encryption becomes revision 6, one
            // entry is dropped from the catalog's collection dictionary, and several entries are
            // stripped from the encrypt dictionary. Each edited dictionary is marked dirty.
            if (GetDocument() is PdfDocument2 && GetDocument().GetOptions().GetVersion() == PdfVersion2.Version2_0) {
                if (settings != null && settings.GetCryptFilter() == KeyLength.Key256Bit) {
                    settings.SetCryptFilter(KeyLength.Key256BitRevision6);
                }

                catalog = GetDocument().GetCatalog();
                if (catalog != null) {
                    if (catalog.ContainsKey2(StringResolver.Decode(-75619215))) {
                        collectionValue = catalog.GetValue(StringResolver.Decode(-75619215));
                        collection = (collectionValue is ValueReference ? ((ValueReference) collectionValue).GetValue() : collectionValue) as PropertyBag3;
                        if (collection != null && collection.ContainsKey2(StringResolver.Decode(-75619328))) {
                            collection.Remove(StringResolver.Decode(-75619328));
                            collection.MarkDirty();
                        }

                        // The page contents' initialized flag is reset only when the catalog holds
                        // that collection entry.
                        pageContents = ((PdfDocument2) GetDocument()).GetPageContents();
                        if (pageContents != null) {
                            pageContents.SetIsInitialized(false);
                        }
                    }
                }

                if (GetRootDictionary() != null && GetRootDictionary().ContainsKey2(StringResolver.Decode(-75619286))) {
                    encryptValue = GetRootDictionary().GetValue(StringResolver.Decode(-75619286));
                    encryptDictionary = (encryptValue is ValueReference ? ((ValueReference) encryptValue).GetValue() : encryptValue) as PropertyBag3;
                    if (encryptDictionary != null) {
                        if (encryptDictionary.ContainsKey2(StringResolver.Decode(-75526413))) {
                            encryptDictionary.Remove(StringResolver.Decode(-75526413));
                        }

                        if (encryptDictionary.ContainsKey2(StringResolver.Decode(-75526426))) {
                            encryptDictionary.Remove(StringResolver.Decode(-75526426));
                        }

                        if (encryptDictionary.ContainsKey2(StringResolver.Decode(-75526513))) {
                            encryptDictionary.Remove(StringResolver.Decode(-75526513));
                        }

                        if (encryptDictionary.ContainsKey2(StringResolver.Decode(-75526485))) {
                            encryptDictionary.Remove(StringResolver.Decode(-75526485));
                        }

                        if (encryptDictionary.ContainsKey2(StringResolver.Decode(-75526470))) {
                            encryptDictionary.Remove(StringResolver.Decode(-75526470));
                        }

                        if (encryptDictionary.ContainsKey2(StringResolver.Decode(-75526550))) {
                            encryptDictionary.Remove(StringResolver.Decode(-75526550));
                        }

                        if (encryptDictionary.ContainsKey2(StringResolver.Decode(-75526503))) {
                            encryptDictionary.Remove(StringResolver.Decode(-75526503));
                        }

                        encryptDictionary.MarkDirty();
                    }
                }
            }
        }

        WriteObjects(writer);
        PdfStream2 xrefStream;
        // The count after the objects is saved. Packed blocks and the cross-reference stream draw
        // further numbers, and the count is restored at the end.
        int savedCount = GetObjectCount();
        WritePackedBlocks(writer);
        // Appending starts at the end of the stream, and that position is what the start pointer
        // records.
        if (writer.GetUnderlyingStream().CanSeek) {
            writer.SetPosition(writer.GetSize());
        }

        xrefPosition = writer.GetPosition();
        // Object zero is written as a free entry. Its generation of -1 prints as 65535 once
        // FormatXrefLine casts it to ushort.
        this.AddEntryWithFlag(0L, new IKey(0L, -1), true);
        // The previous offset comes from the reader but is forced to zero when numbering is
        // rebuilt, so no previous-offset entry is written.
        previousOffset = reader == null ? 0L : reader.GetXrefOffset();
        previousOffset = rebuildNumbering ? 0L : previousOffset;
        // UsesXrefStream chooses the form. The stream form writes the xref stream as an indirect
        // object with filters disabled. The other form writes two resolved strings, the table and
        // the trailer.
        if (UsesXrefStream(writer.GetPayload())) {
            IKey xrefReference;
            xrefStream = this.CreateXrefStream(previousOffset, xrefPosition, out xrefReference);
            xrefStream.DisableFilters();
            WriteIndirectObject(xrefStream, xrefReference, writer);
        }
        else
        {
            writer.SetLabel(StringResolver.Decode(-75618608));
            writer.SetLabel(StringResolver.Decode(-75751888));
            WriteXrefTable(writer);
            WriteTrailer(writer, (long) GetObjectCount(), previousOffset);
        }

        this.WriteStartXref(writer, xrefPosition);
        this.SetObjectCount(savedCount);
        // Clears the hidden flag on every object's source.
        for (index = 0; index < GetDocumentObjects().GetCount(); index++) {
            GetDocumentObjects()[index].GetSource().IsHidden(false);
        }
    }

    internal IKey GetReference(PdfObject2 value)
    {
        bool isNew;
        return this.ResolveObject(value, out isNew);
    }

    /// <summary>
    /// Finds or assigns the reference under which a value is written. isNew is set when a number
    /// was assigned here or numbering is being rebuilt. Packed blocks get their own lazy reference.
    /// Any other value is unwrapped and looked up in the object list. Hidden values only try the
    /// slot given by their stored generation, or search when that slot holds something else.
    /// </summary>
    internal IKey ResolveObject(PdfObject2 value, out bool isNew)
    {
        IKey reference;
        long number;
        int candidate;
        bool isNewEntry;
        bool assigned = false;
        if (value is RecordWriter) {
            IKey blockReference = this.GetPackedBlockReference(value as RecordWriter);
            isNew = assigned;
            return blockReference;
        }

        if (value is ValueReference) {
            value = ((ValueReference) value).GetValue();
            if (document is PdfDocument2) {
                value.IsHidden(true);
            }
        }

        if (value is ISource) {
            value = ((ISource) value).Provide();
        }

        reference = null;
        if (value.IsHidden()) {
            if (xrefTable.GetCount() > 0 && value.Generation() > 0 && xrefTable.GetCount() > value.Generation() - 1) {
                if (xrefTable[value.Generation() - 1].Equals(value)) {
                    reference = GetDocument().GetObjectList().GetValueAt(value.Generation() - 1);
                }
                else
                {
                    reference = GetDocument().GetObjectList().FindValue(value, out isNewEntry);
                }
            }
        }
        else
        {
            reference = GetDocument().GetObjectList().FindValue(value, out isNewEntry);
        }

        // A value with no reference counts as new unless its parent is Holder.Registered. A found
        // value is never new.
        if (reference == (IKey) null) {
            isNewEntry = value.Parent() != Holder.Registered;
        }
        else
        {
            isNewEntry = false;
        }

        NumericValue size;
        PdfObject2 sizeValue;
        long lastNumber;
        // When rebuilding, a missing reference takes nextObjectNumber, or the list count when that
        // is not positive. Under forceRebuild it skips numbers the reader already has, and it
        // always skips numbers keyed in the object list. Example: nextObjectNumber 5 with reader
        // entries 5 and 6 gives 7 and leaves nextObjectNumber at 7. Either way, the reference is
        // then mapped through MapReference.
        if (rebuildNumbering) {
            if (reference == (IKey) null) {
                int next;
                if (nextObjectNumber <= 0) {
                    next = GetDocument().GetObjectList().GetCount();
                }
                else
                {
                    next = nextObjectNumber++;
                }

                number = next;
                if (GetContext() != null && GetContext().forceRebuild) {
                    bool skipped = false;
                    while (true) {
                        if (!GetContext().entries.ContainsKey(number)) {
                            break;
                        }

                        skipped = true;
                        number++;
                    }

                    if (skipped) {
                        nextObjectNumber = (int) number;
                    }
                }

                // A number of zero or less becomes 1, and the counter moves to 2.
                if (number <= 0L) {
                    number = 1L;
                    nextObjectNumber = 2;
                }

                while (GetDocument().GetObjectList().entriesByKey.ContainsKey(number)) {
                    number++;
                }

                reference = new IKey(number, 0);
                if (isNewEntry) {
                    GetDocument().GetObjectList().AddWithKey(value, reference);
                    if (!isDeferred) {
                        value.Position(-1);
                        reference.Position(-1);
                    }
                }
                else
                {
                    bool attached;
                    GetDocument().GetObjectList().TryAttach(value, reference, out attached);
                }
            }

            reference = this.MapReference(reference);
        }

        // Without rebuilding, a missing reference takes NextObjectNumber, skipping numbers the
        // reader already has. A further number is drawn when the object list already keys the
        // candidate, or when the candidate equals the reader trailer's count entry.
        if (reference == (IKey) null) {
            candidate = NextObjectNumber();
            if (reader != null && reader.entries != null) {
                while (reader.entries.ContainsKey((long) candidate)) {
                    candidate = NextObjectNumber();
                }
            }

            if (GetDocument().GetObjectList().entriesByKey.ContainsKey((long) candidate)) {
                number = NextObjectNumber();
                while (GetDocument().GetObjectList().entriesByKey.ContainsKey(number) || (reader != null && reader.entries != null && reader.entries.ContainsKey(number))) {
                    number = NextObjectNumber();
                }

                reference = new IKey(number, 0);
            }
            else
            {
                size = null;
                sizeValue = null;
                if (reader != null) {
                    sizeValue = reader.GetTrailer().GetValue(StringResolver.Decode(-75527534));
                }

                if (sizeValue != null) {
                    size = UnwrapIndirect(sizeValue) as NumericValue;
                }

                if (size != null && candidate == size.IntValue()) {
                    reference = new IKey((long) NextObjectNumber(), 0);
                }
                else
                {
                    reference = new IKey((long) candidate, 0);
                }
            }

            bool attachedNew;
            // A new value is appended, attached to the reference and keyed by the last item's
            // target number if that key is missing. An existing value is only attached.
            if (isNewEntry) {
                GetDocument().GetObjectList().Add(value);
                GetDocument().GetObjectList().TryAttach(value, reference, out attachedNew);
                lastNumber = GetDocument().GetObjectList()[GetDocument().GetObjectList().GetCount() - 1].GetTarget().ObjectNumber;
                if (!GetDocument().GetObjectList().entriesByKey.ContainsKey(lastNumber)) {
                    GetDocument().GetObjectList().entriesByKey.Add(lastNumber, GetDocument().GetObjectList()[GetDocument().GetObjectList().GetCount() - 1]);
                }

                if (!isDeferred) {
                    value.Position(-1);
                }
            }
            else
            {
                GetDocument().GetObjectList().TryAttach(value, reference, out attachedNew);
            }

            // The object number is stored in the value's generation slot, which the hidden-value
            // lookup above reads back as an index plus one.
            value.Generation((int) reference.ObjectNumber);
            value.Parent(Holder.None);
            assigned = true;
        }

        isNew = assigned || rebuildNumbering;
        return reference;
    }

    /// <summary>
    /// Prepares a reader-backed writer for full renumbering. It removes the trailer entry
    /// GetObjectCount reads and one more entry, carries the current count into nextObjectNumber,
    /// and clears the count, so GetObjectCount yields zero until a count is set.
    /// </summary>
    internal void ResetForWrite()
    {
        reader.GetTrailer().Remove(StringResolver.Decode(-75527534));
        reader.GetTrailer().Remove(StringResolver.Decode(-75618658));
        if (objectCount > 0) {
            nextObjectNumber = objectCount;
        }

        objectCount = 0;
        rebuildNumbering = true;
    }

    /// <summary>
    /// Each indirect value in the trailer dictionary is added to the object list if absent, so it
    /// gets numbered and written.
    /// </summary>
    private void RegisterTrailerReferences()
    {
        foreach (PdfObject2 item in GetRootDictionary().GetValues())
        {
            ValueReference reference = item as ValueReference;
            if (!(reference != (ValueReference) null)) {
                continue;
            }

            if (!GetDocument().GetObjectList().Contains(reference.GetValue())) {
                GetDocument().GetObjectList().Add(reference.GetValue());
                if (!isDeferred) {
                    reference.GetValue().Position(-1);
                }
            }
        }
    }

    /// <summary>
    /// Replaces a plain dictionary with a page object from the document's page collection when it
    /// looks like a page. That is the case when its type name matches a resolved name and it lacks
    /// one key. It is also the case when the entry read into parent, resolved through WriteObject,
    /// holds that key and a second one while the dictionary lacks the first. The page object takes
    /// the dictionary's place in the object list. PageElement and PdfPage4 values pass through
    /// unchanged.
    /// </summary>
    private PdfObject2 ReplacePageObject(PdfObject2 value)
    {
        if (value is PageElement) {
            return value;
        }

        PropertyBag3 dictionary = value as PropertyBag3;
        if (dictionary == null || value is PdfPage4) {
            return value;
        }

        if (dictionary.ContainsKey2(StringResolver.Decode(-75527449))) {
            PdfObject2 type = dictionary.GetValue(StringResolver.Decode(-75527449));
            if (type.GetType() == typeof(PdfName) && (WriteObject(type) as PdfName).GetName() == StringResolver.Decode(-75619295) && !dictionary.ContainsKey2(StringResolver.Decode(-75619268))) {
                value = ((ISource) ((PdfDocument3) GetDocument()).GetPages().CreatePage(dictionary)).Provide();
                ObjectList3 objects = GetDocument().GetObjectList();
                int position = objects.IndexOf(dictionary);
                if (position >= 0) {
                    objects.SetItem(position, value);
                    if (!isDeferred) {
                        value.Position(-1);
                    }
                }
            }

            // Once a type entry is present, the parent check is never reached.
            return value;
        }

        if (dictionary.ContainsKey2(StringResolver.Decode(-75609455))) {
            PdfObject2 parent = dictionary.GetValue(StringResolver.Decode(-75609455));
            if (parent != null) {
                parent = WriteObject(parent);
                if (parent != null) {
                    PropertyBag3 parentDictionary = parent as PropertyBag3;
                    if (parentDictionary != null && parentDictionary.ContainsKey2(StringResolver.Decode(-75619268)) && parentDictionary.ContainsKey2(StringResolver.Decode(-75619106)) && !dictionary.ContainsKey2(StringResolver.Decode(-75619268))) {
                        value = ((ISource) ((PdfDocument3) GetDocument()).GetPages().CreatePage(dictionary)).Provide();
                        ObjectList3 objects = GetDocument().GetObjectList();
                        int position = objects.IndexOf(dictionary);
                        if (position >= 0) {
                            objects.SetItem(position, value);
                            if (!isDeferred) {
                                value.Position(-1);
                            }
                        }
                    }
                }
            }
        }

        return value;
    }

    /// <summary>
    /// Builds the cross-reference stream. It reuses the trailer dictionary when that is a
    /// PdfStream2, minus two entries. It takes its own number and records its own entry first, so
    /// it lists itself. Columns are 1 byte for the kind, the wider of position and count, and the
    /// width of maxEntryField. Example: position 70000 with count 40 and small generations gives
    /// widths 1, 3, 1.
    /// </summary>
    private PdfStream2 CreateXrefStream(long previousOffset, long position, out IKey reference)
    {
        PdfStream2 xrefStream = GetRootDictionary() as PdfStream2;
        if (xrefStream == null) {
            xrefStream = new PdfStream2();
        }
        else
        {
            xrefStream.Remove(StringResolver.Decode(-75501114));
            xrefStream.Remove(StringResolver.Decode(-75600998));
        }

        long start, count;
        int[] widths;
        ObjectArray2 sections = new ObjectArray2();
        reference = new IKey((long) NextObjectNumber(), 0);
        this.AddEntry(position, reference);
        start = 0L;
        count = 0L;
        widths = new int[] { 1, 8, 1 };
        widths[1] = Math.Max(this.GetByteWidth((ulong) position), this.GetByteWidth((ulong) GetObjectCount()));
        widths[2] = this.GetByteWidth((ulong) maxEntryField);
        using (MemoryStream buffer = new MemoryStream(100))
        {
            using (BinaryWriter binaryWriter = new BinaryWriter(buffer))
            {
                // Each contiguous run of entries becomes one start-count pair in the section array
                // and one run of binary rows.
                while ((count = this.FindNextRange(ref start)) > 0L) {
                    sections.Add(new NumericValue(start));
                    sections.Add(new NumericValue(count));
                    this.WriteXrefStreamRange(binaryWriter, start, count, widths);
                    start += count;
                }

                binaryWriter.Flush();
                xrefStream.SetBytes(buffer.ToArray());
            }
        }

        xrefStream.SetValue(StringResolver.Decode(-75618360), sections);
        xrefStream.SetValue(StringResolver.Decode(-75527534), new NumericValue(GetObjectCount()));
        if (previousOffset != 0L) {
            xrefStream.SetValue(StringResolver.Decode(-75618658), new NumericValue(previousOffset));
        }

        xrefStream.SetValue(StringResolver.Decode(-75527449), new PdfName(StringResolver.Decode(-75618869)));
        xrefStream.SetValue(StringResolver.Decode(-75685414), new ObjectArray2(widths));
        // Reader trailer entries the stream lacks are copied over, except the two removed above.
        if (reader != null) {
            PropertyBag3 readerTrailer = reader.GetTrailer();
            foreach (PdfName key in readerTrailer.GetKeys())
            {
                if (!xrefStream.ContainsKey3(key) && key.GetName() != StringResolver.Decode(-75600998) && key.GetName() != StringResolver.Decode(-75501114)) {
                    xrefStream[key] = readerTrailer[key];
                }
            }
        }

        // A previous-offset entry copied from the reader's trailer is dropped again when numbering
        // was rebuilt and no previous offset applies.
        if (previousOffset == 0L && rebuildNumbering && xrefStream.ContainsKey2(StringResolver.Decode(-75618658))) {
            xrefStream.Remove(StringResolver.Decode(-75618658));
        }

        PrepareIdentifiers(xrefStream);
        xrefStream.SetRaiseEvents(false);
        return xrefStream;
    }

    /// <summary>
    /// Returns the byte count for a value using strict upper bounds. 254 gives 1, 255 gives 2,
    /// 65535 gives 3, and anything from 4294967295 up gives 8 rather than 5 to 7.
    /// </summary>
    private int GetByteWidth(ulong value)
    {
        int width = 0;
        if (value < 4294967295ul) {
            if (value < 65535ul) {
                if (value < 255ul) {
                    width = 1;
                }
                else
                {
                    width = 2;
                }
            }
            else if (value < 16777215ul) {
                width = 3;
            }
            else
            {
                width = 4;
            }
        }
        else
        {
            width = 8;
        }

        return width;
    }

    /// <summary>
    /// Writes one binary row per object number in the range: the kind byte, then two big-endian
    /// fields whose meaning depends on the kind. Every number in the range must have an entry,
    /// which FindNextRange ensures. An unknown kind throws LayoutException.
    /// </summary>
    private void WriteXrefStreamRange(BinaryWriter binaryWriter, long start, long count, int[] widths)
    {
        for (long number = start; number < start + count; number++) {
            XrefEntry entry = xrefEntries[number];
            binaryWriter.Write((byte) entry.kind);
            switch (entry.kind)
            {
                case EntryKind2.Free:
                    this.WriteBigEndian(binaryWriter, entry.GetStreamNumber(), widths[1]);
                    this.WriteBigEndian(binaryWriter, entry.generation, widths[2]);
                    break;

                case EntryKind2.Normal:
                    this.WriteBigEndian(binaryWriter, entry.GetOffset(), widths[1]);
                    this.WriteBigEndian(binaryWriter, entry.generation, widths[2]);
                    break;

                case EntryKind2.Packed:
                    this.WriteBigEndian(binaryWriter, entry.GetStreamNumber(), widths[1]);
                    this.WriteBigEndian(binaryWriter, entry.GetOffset(), widths[2]);
                    break;

                default:
                    throw new LayoutException(StringResolver.Decode(-75618874));
            }
        }
    }

    /// <summary>
    /// Writes the low width bytes of value, most significant first; shift &lt;&lt; 3 is shift times
    /// 8. Example: 0x1234 with width 3 writes 00 12 34, and bytes above the width are dropped.
    /// </summary>
    private void WriteBigEndian(BinaryWriter binaryWriter, long value, int width)
    {
        for (int shift = width - 1; shift >= 0; shift--) {
            binaryWriter.Write((byte) (value >> (shift << 3)));
        }
    }

    /// <summary>
    /// Sets the trailer's info and identifier entries for encryption. When the security dictionary
    /// requires a password, an info dictionary is found or created and put in the object list. It
    /// is then either filled by WriteEncryptionDictionary or hidden, and the trailer gets fresh
    /// identifiers plus a reference to it. Otherwise, unless lockFlag is set, the info entry is
    /// removed, and identifiers are removed unless writeDocumentId is set.
    /// </summary>
    private void PrepareEncryption()
    {
        EncryptionSettings settings = document.GetEncryptionSettings();
        GetRootDictionary().SetRaiseEvents(false);
        if (settings.GetDictionary().RequiresPassword()) {
            PropertyBag3 info = GetInfoDictionary();
            bool attached = false;
            if (info == null) {
                info = new PropertyBag3();
                info.SetRaiseEvents(false);
                document.GetObjectList().Add(info);
                if (!isDeferred) {
                    info.Position(-1);
                }

                ValueReference reference = new ValueReference(info);
                GetRootDictionary()[StringResolver.Decode(-75619084)] = reference;
            }
            else if (!document.GetObjectList().Contains(info))
            {
                attached = true;
                info.SetRaiseEvents(false);
                document.GetObjectList().Add(info);
                if (!isDeferred) {
                    info.Position(-1);
                }
            }

            // The dictionary is hidden rather than rewritten only when settings are not dirty, the
            // document is encrypted, and info is the cached infoDictionary. Every other case
            // writes into info.
            if (!(settings.isDirty || !document.IsEncrypted() ? false : infoDictionary != null && info == infoDictionary)) {
                settings.GetDictionary().WriteEncryptionDictionary(info);
            }
            else
            {
                info.SetVisible(false);
                if (info.IsRaisingEvents()) {
                    info.SetRaiseEvents(false);
                }

                // ResetDirty is skipped only for a dictionary this method had to add to the list.
                if (!attached) {
                    info.ResetDirty(info);
                }
            }

            GetRootDictionary()[StringResolver.Decode(-75526030)] = settings.GetDictionary().CreateIdentifiers();
            GetRootDictionary()[StringResolver.Decode(-75619084)] = new ValueReference(info);
            return;
        }

        if (!settings.lockFlag) {
            if (GetRootDictionary().ContainsKey2(StringResolver.Decode(-75619084))) {
                GetRootDictionary().Remove(StringResolver.Decode(-75619084));
            }

            bool keepIdentifiers = document.GetOptions().writeDocumentId;
            if (GetRootDictionary().ContainsKey2(StringResolver.Decode(-75526030)) && !keepIdentifiers) {
                GetRootDictionary().Remove(StringResolver.Decode(-75526030));
            }
        }
    }

    /// <summary>
    /// Builds a two-element identifier array from an MD5 hash. The hash covers the current local
    /// time in a resolved format, followed by the reader stream's length when there is a reader.
    /// Both elements are the same TextValue instance.
    /// </summary>
    private ObjectArray2 CreateDocumentId()
    {
        string length = string.Empty;
        DateTime now = DateTime.Now;
        string timestamp = now.ToString(StringResolver.Decode(-75618829));
        if (GetContext() != null) {
            long streamLength = GetContext().GetStream().Length;
            length = streamLength.ToString();
        }

        string seed = timestamp + length;
        byte[] bytes = Encoding.UTF8.GetBytes(seed);
        TextValue identifier = new TextValue(MD5.Create().ComputeHash(bytes));
        ObjectArray2 identifiers = new ObjectArray2();
        identifiers.Add(identifier);
        identifiers.Add(identifier);
        return identifiers;
    }

    /// <summary>
    /// Writes the document's objects. When rebuilding, the count restarts at 1 and the reference
    /// map is dropped, so numbering starts fresh. PrepareEncryption runs before any object is
    /// written.
    /// </summary>
    private void WriteObjects(BufferedWriter2 writer)
    {
        if (writer == null) {
            throw new ArgumentNullException(StringResolver.Decode(-75618919));
        }

        PdfObject2 source;
        int index;
        ObjectArray2 identifiers;
        PropertyBag3 root;
        ObjectList3 objects = GetDocumentObjects();
        if (rebuildNumbering) {
            this.SetObjectCount(1);
            referenceMap = null;
        }

        PrepareEncryption();
        ChangeTracker tracker;
        bool skip;
        // With writeDocumentId on and GetEncryptMetadata false, an existing identifier array keeps
        // its first element and gets a new second one. Without an existing array, a fresh pair is
        // made.
        if (document.GetOptions().writeDocumentId) {
            if (!document.GetEncryptionSettings().GetEncryptMetadata()) {
                if (GetRootDictionary().ContainsKey2(StringResolver.Decode(-75526030))) {
                    identifiers = new ObjectArray2();
                    ObjectArray2 existing = GetRootDictionary().GetValue(StringResolver.Decode(-75526030)) as ObjectArray2;
                    if (existing != null && existing.GetCount() > 0) {
                        PdfObject2 first = existing[0];
                        identifiers.Add(first);
                    }

                    PdfObject2 created = CreateDocumentId()[0];
                    identifiers.Add(created);
                    GetRootDictionary()[StringResolver.Decode(-75526030)] = identifiers;
                }
                else
                {
                    GetRootDictionary()[StringResolver.Decode(-75526030)] = CreateDocumentId();
                }
            }
        }

        // Only modified objects are written, unless numbering is rebuilt, in which case all are.
        // The trailer dictionary is never written as an object, and dictionaries flagged SkipWrite
        // are skipped. Under an incremental update, an AnnotationObject is written only when the
        // trailer root lacks the key also checked for the header.
        for (index = 0; index < objects.GetCount(); index++) {
            tracker = objects[index];
            if (tracker.IsModified() || rebuildNumbering) {
                source = tracker.GetSource();
                if (GetDocument() is PdfDocument2) {
                    source.IsHidden(true);
                }

                if (source != GetRootDictionary()) {
                    if (source is AnnotationObject && trailer != null && trailer.ContainsKey2(StringResolver.Decode(-75619217)) && GetDocument().GetOptions().IsIncrementalUpdate()) {
                        root = null;
                        if (trailer.GetValue(StringResolver.Decode(-75619217)) is PropertyBag3) {
                            root = trailer.GetValue(StringResolver.Decode(-75619217)) as PropertyBag3;
                        }
                        else if (trailer.GetValue(StringResolver.Decode(-75619217)) is ValueReference) {
                            root = ((ValueReference) trailer.GetValue(StringResolver.Decode(-75619217))).GetValue() as PropertyBag3;
                        }

                        if (!root.ContainsKey2(StringResolver.Decode(-75619205))) {
                            this.WriteObjectTo(source, writer);
                        }
                    }
                    else
                    {
                        skip = false;
                        if (source != null && source is PropertyBag3 && ((PropertyBag3) source).SkipWrite) {
                            skip = true;
                        }

                        if (!skip) {
                            this.WriteObjectTo(source, writer);
                        }
                    }
                }
            }
        }
    }

    /// <summary>
    /// Writes each packed block as an indirect object at the current position. Blocks without a
    /// reference are numbered, and every reference is marked written.
    /// </summary>
    private void WritePackedBlocks(BufferedWriter2 writer)
    {
        if (packedBlocks != null) {
            foreach (PageRecord record in packedBlocks)
            {
                IKey reference = record.Reference;
                if (reference == (IKey) null) {
                    reference = new IKey((long) NextObjectNumber(), 0);
                    record.Reference = reference;
                }

                document.MarkWritten(reference);
                this.AddEntry(writer.GetPosition(), reference);
                WriteIndirectObject(record.Block, reference, writer);
            }
        }
    }

    /// <summary>
    /// Returns the output reference for a source reference, creating it with NextObjectNumber the
    /// first time; null stays null. Example: after WriteObjects resets the count to 1, sources A
    /// then B map to 1 and 2, and A seen again still maps to 1.
    /// </summary>
    private IKey MapReference(IKey reference)
    {
        if (reference == (IKey) null) {
            return null;
        }

        if (referenceMap == null) {
            referenceMap = new Dictionary<IKey, IKey>(100);
        }

        IKey mapped = referenceMap.ContainsKey(reference) ? referenceMap[reference] : null;
        if (mapped == (IKey) null) {
            mapped = new IKey((long) NextObjectNumber(), 0);
            referenceMap[reference] = mapped;
        }

        return mapped;
    }

    /// <summary>
    /// Finds the record holding this block by reference identity. It numbers the record with
    /// NextObjectNumber when needed and stores the number back, so later calls reuse it.
    /// </summary>
    private IKey GetPackedBlockReference(RecordWriter block)
    {
        int index = 0;
        PageRecord record = null;
        IKey reference;
        for (int count = packedBlocks.Count; index < count; index++) {
            record = packedBlocks[index];
            if (record.Block == block) {
                break;
            }
        }

        reference = record.Reference;
        if (reference == (IKey) null) {
            reference = new IKey((long) NextObjectNumber(), 0);
        }

        record.Reference = reference;
        return reference;
    }

    /// <summary>
    /// Writes or packs one object. A StandardSecurityHandler that needs no password is skipped. An
    /// AnnotationObject gets its reference stored in the trailer, plus fresh identifiers when a
    /// conformance level is set. Objects go into a packed block when the output uses a
    /// cross-reference stream and the generation is 0. They must also not be a stream, hidden, an
    /// AnnotationObject or flagged by mustStayDirect. Otherwise they get a direct entry at the
    /// writer's position.
    /// </summary>
    internal void WriteObjectTo(PdfObject2 value, BufferedWriter2 writer)
    {
        if (writer == null) {
            throw new ArgumentNullException(StringResolver.Decode(-75618924));
        }

        if (value == null) {
            throw new ArgumentNullException(StringResolver.Decode(-75618909));
        }

        if (value is StandardSecurityHandler && !((StandardSecurityHandler) value).RequiresPassword()) {
            return;
        }

        IKey reference = GetReference(value);
        PropertyBag3 dictionary;
        bool visible, mustStayDirect;
        if (value is AnnotationObject) {
            GetRootDictionary()[StringResolver.Decode(-75618667)] = reference;
            if (PdfDocument2.conformance != PdfConformance.None) {
                EncryptionSettings settings = document.GetEncryptionSettings();
                GetRootDictionary()[StringResolver.Decode(-75526030)] = settings.GetDictionary().CreateIdentifiers();
            }
        }

        document.MarkWritten(reference);
        visible = false;
        visible = value is PropertyBag3 ? ((PropertyBag3) value).IsVisible() : true;
        // With a cross-reference stream and the catalog resources' current target being
        // FieldKind2.Signature, every dictionary counts as not visible, which keeps it out of
        // packed blocks.
        if (value is PropertyBag3 && (GetDocument().GetOptions().GetCrossReferenceKind() == CrossRefKind.CrossReferenceStream && GetDocument() is PdfDocument3 && GetDocument().GetCatalog().GetResources() != null && GetDocument().GetCatalog().GetResources().GetCurrentTarget() == FieldKind2.Signature)) {
            visible = false;
        }

        bool packable = !(value is PdfStream2) && visible != false && !(value is AnnotationObject) && !(value is PdfStream);
        mustStayDirect = false;
        // A dictionary whose type entry, or one other resolved entry, equals the name
        // IsExcludedFromEncryption also tests is kept out of packed blocks.
        if (value is PropertyBag3 && GetDocument().GetOptions().GetCrossReferenceKind() == CrossRefKind.CrossReferenceStream) {
            dictionary = value as PropertyBag3;
            if (dictionary.ContainsKey2(StringResolver.Decode(-75527449)) && dictionary.GetValue(StringResolver.Decode(-75527449)) as PdfName == new PdfName(StringResolver.Decode(-75619178))) {
                mustStayDirect = true;
            }

            if (dictionary.ContainsKey2(StringResolver.Decode(-75618882)) && dictionary.GetValue(StringResolver.Decode(-75618882)) as PdfName == new PdfName(StringResolver.Decode(-75619178))) {
                mustStayDirect = true;
            }
        }

        if (packable && UsesXrefStream(writer.GetPayload()) && reference.GenerationNumber == 0 && !mustStayDirect) {
            this.AddToPackedBlock(value, reference, writer);
            return;
        }

        this.AddEntry(writer.GetPosition(), reference);
        WriteIndirectObject(value, reference, writer);
        // Writing the open block directly closes it, so the next packable object starts a new one.
        if (value == currentBlock) {
            currentBlock = null;
        }
    }

    /// <summary>
    /// Adds a value to the open packed block, opening and registering a new block first when none
    /// is open. The entry is recorded before the value joins the block. A block that reaches 100
    /// entries is closed.
    /// </summary>
    private void AddToPackedBlock(PdfObject2 value, IKey reference, BufferedWriter2 writer)
    {
        if (currentBlock == null) {
            currentBlock = new RecordWriter(document);
            StartPackedBlock(writer);
        }

        currentBlock.EntryCount();
        this.AddPackedEntry(currentBlock, reference);
        currentBlock.AddEntry(value, reference);
        if (currentBlock.EntryCount() >= 100) {
            currentBlock = null;
        }
    }

    /// <summary>
    /// Registers currentBlock in packedBlocks with no reference. WritePackedBlocks or
    /// GetPackedBlockReference numbers it later.
    /// </summary>
    private void StartPackedBlock(BufferedWriter2 writer)
    {
        PageRecord record = new PageRecord(null, currentBlock);
        if (packedBlocks == null) {
            packedBlocks = new List<PageRecord>(10);
        }

        packedBlocks.Add(record);
    }

    /// <summary>
    /// Writes value as an indirect object at the end of the output. First come the object number,
    /// generation and a resolved string, separated by resolved strings. The body is written under
    /// the thread cache lock, and two resolved strings close the object. A flushing writer gets a
    /// different separator after the opening.
    /// </summary>
    private void WriteIndirectObject(PdfObject2 value, IKey reference, BufferedWriter2 writer)
    {
        BinaryReader lastByteReader;
        bool flushing = false;
        if (writer != null) {
            if (writer.isFlushing) {
                flushing = true;
            }
        }

        long size = writer.GetSize();
        if (writer.GetUnderlyingStream().CanSeek) {
            if (writer.GetPosition() != size) {
                writer.SetPosition(size);
            }
        }

        writer.SetLabel(reference.ObjectNumber.ToString(CultureInfo.InvariantCulture));
        writer.SetLabel(StringResolver.Decode(-75665965));
        writer.SetLabel(reference.GenerationNumber.ToString(CultureInfo.InvariantCulture));
        writer.SetLabel(StringResolver.Decode(-75665965));
        writer.SetLabel(StringResolver.Decode(-75618577));
        string separator = flushing ? StringResolver.Decode(-75665965) : StringResolver.Decode(-75751888);
        writer.SetLabel(separator);
        lock (PdfDocument2.GetThreadCache()) {
            value.WriteTo(writer);
        }

        // Names, numbers and ParameterSlot values get an extra trailing string.
        if (value is PdfName || value is NumericValue || value is ParameterSlot) {
            writer.SetLabel(StringResolver.Decode(-75751888));
        }

        Stream output;
        // When the stream is readable, its last byte is read back, and the trailing string is
        // written again if that byte is not a line feed.
        if (writer.GetUnderlyingStream().CanRead) {
            output = writer.GetUnderlyingStream();
            lastByteReader = new BinaryReader(output);
            if (lastByteReader.BaseStream.CanRead) {
                lastByteReader.BaseStream.Position = output.Length - 1L;
                if (lastByteReader.ReadChar() != '\n') {
                    writer.SetLabel(StringResolver.Decode(-75751888));
                }
            }
        }

        writer.SetLabel(StringResolver.Decode(-75618889));
        writer.SetLabel(StringResolver.Decode(-75751888));
    }

    /// <summary>
    /// Returns a dictionary from the trailer under a resolved key. A missing or non-dictionary
    /// value throws LayoutException.
    /// </summary>
    private PropertyBag3 GetRequiredEntry()
    {
        PdfObject2 value = GetTrailer().GetValue(StringResolver.Decode(-75619008));
        if (value == null) {
            throw new LayoutException(StringResolver.Decode(-75618656));
        }

        PropertyBag3 dictionary = value as PropertyBag3;
        if (dictionary == null) {
            throw new LayoutException(StringResolver.Decode(-75618656));
        }

        return dictionary;
    }

    /// <summary>
    /// Writes one section per contiguous run of entries until FindNextRange reports an empty run.
    /// </summary>
    private void WriteXrefTable(BufferedWriter2 writer)
    {
        if (writer == null) {
            throw new ArgumentNullException(StringResolver.Decode(-75618980));
        }

        long start = 0L;
        long count = 0L;
        do
        {
            count = this.FindNextRange(ref start);
            this.WriteXrefSection(writer, start, count);
            start += count;
        }
        while (count != 0);
    }

    /// <summary>
    /// Moves start to the next existing entry and returns the length of the run from there. The
    /// limit is the object count, or the list count plus one when the count is not positive, raised
    /// to the list's MaxKey if that is larger. Example: entries 0, 1, 2, 5 and 6 with limit 7 give
    /// start 0 with count 3, then start 5 with count 2, then count 0.
    /// </summary>
    private long FindNextRange(ref long start)
    {
        long count = 0L;
        long number;
        int limit = GetObjectCount();
        if (limit <= 0) {
            limit = GetDocument().GetObjectList().GetCount() + 1;
        }

        if (limit < GetDocument().GetObjectList().MaxKey) {
            limit = GetDocument().GetObjectList().MaxKey;
            extendedRange = true;
        }

        if (start >= limit) {
            return count;
        }

        number = start;
        for (; number < limit; number++) {
            if (xrefEntries.ContainsKey(number)) {
                break;
            }
        }

        start = number;
        for (; number < limit; number++) {
            if (!xrefEntries.ContainsKey(number)) {
                break;
            }

            count++;
        }

        return count;
    }

    /// <summary>
    /// Writes a heading from a resolved format with start and count, then one line per entry. Empty
    /// runs write nothing. Runs that start at or past the object count also write nothing, unless
    /// extendedRange was set.
    /// </summary>
    private void WriteXrefSection(BufferedWriter2 writer, long start, long count)
    {
        if (writer == null) {
            throw new ArgumentNullException(StringResolver.Decode(-75618965));
        }

        if (count <= 0 || start >= GetObjectCount() && !extendedRange) {
            return;
        }

        writer.SetLabel(string.Format(StringResolver.Decode(-75622044), start, count, StringResolver.Decode(-75751888)));
        long number = start;
        while (number < start + count)
        {
            XrefEntry entry = xrefEntries[number];
            string line = FormatXrefLine(entry.GetOffset(), entry.generation, entry.kind == EntryKind2.Free);
            writer.SetLabel(line);
            number++;
        }
    }

    /// <summary>
    /// Formats one table row: the offset and generation in resolved formats, a resolved marker that
    /// differs for free entries, and a closing string. The generation is cast to ushort, so -1
    /// becomes 65535.
    /// </summary>
    internal static string FormatXrefLine(long offset, long generation, bool isFree)
    {
        StringBuilder builder = new StringBuilder();
        builder.Append(offset.ToString(StringResolver.Decode(-75618970)));
        ushort shortGeneration = (ushort) generation;
        builder.Append(shortGeneration.ToString(StringResolver.Decode(-75618956)));
        string marker = isFree ? StringResolver.Decode(-75684961) : StringResolver.Decode(-75682949);
        builder.Append(marker);
        builder.Append(StringResolver.Decode(-75751888));
        return builder.ToString();
    }

    /// <summary>
    /// Writes a resolved string, then the trailer dictionary with the previous offset when nonzero,
    /// ASCII identifiers, and the count entry taken from the objectCount field. The dictionary is
    /// wrapped in a new PropertyBag3 with events off before it is written.
    /// </summary>
    private void WriteTrailer(BufferedWriter2 writer, long count, long previousOffset)
    {
        if (writer == null) {
            throw new ArgumentNullException(StringResolver.Decode(-75619071));
        }

        writer.SetLabel(StringResolver.Decode(-75619044));
        PropertyBag3 dictionary = GetRootDictionary();
        if (previousOffset != 0L) {
            dictionary[StringResolver.Decode(-75618658)] = new NumericValue(previousOffset);
        }

        PrepareIdentifiers(dictionary);
        dictionary[StringResolver.Decode(-75527534)] = new NumericValue(objectCount);
        dictionary = new PropertyBag3(dictionary);
        dictionary.SetRaiseEvents(false);
        dictionary.Apply(writer);
    }

    /// <summary>
    /// Switches every element of the identifier array, direct or indirect, to ASCII encoding and
    /// applies it. A missing or non-array entry is left alone.
    /// </summary>
    private void PrepareIdentifiers(PropertyBag3 dictionary)
    {
        ObjectArray2 identifiers = UnwrapIndirect(dictionary.GetValue(StringResolver.Decode(-75526030))) as ObjectArray2;
        if (identifiers != null) {
            foreach (TextValue identifier in identifiers)
            {
                identifier.SetEncoding(TextValue.TextEncoding.ASCII);
                identifier.ApplyEncoding();
            }
        }
    }

    /// <summary>
    /// Writes a resolved string, the position of the cross-reference data followed by the line
    /// string, and a final resolved string.
    /// </summary>
    private void WriteStartXref(BufferedWriter2 writer, long position)
    {
        if (writer == null) {
            throw new ArgumentNullException(StringResolver.Decode(-75619028));
        }

        writer.SetLabel(StringResolver.Decode(-75619013));
        writer.SetLabel(position.ToString() + StringResolver.Decode(-75751888));
        writer.SetLabel(StringResolver.Decode(-75619633));
    }

    /// <summary>
    /// Picks the header string. Pdf_X1A2001 conformance first forces version 1.3 on the options.
    /// Version 2.0 returns a resolved header, and for a PdfDocument3 under incremental update also
    /// stores it as a name in the catalog. Other versions return a resolved prefix followed by the
    /// enum's integer value.
    /// </summary>
    private string GetHeaderVersion(Document3 target)
    {
        if (target == null) {
            throw new ArgumentNullException(StringResolver.Decode(-75619623));
        }

        if (PdfDocument2.conformance == PdfConformance.Pdf_X1A2001) {
            target.GetOptions().SetVersion(PdfVersion2.Version1_3);
        }

        int version = (int) target.GetOptions().GetVersion();
        if (target.GetOptions().GetVersion() == PdfVersion2.Version2_0) {
            string header = StringResolver.Decode(-75619628);
            if (target is PdfDocument3) {
                if (target.GetOptions().IsIncrementalUpdate()) {
                    target.GetCatalog()[StringResolver.Decode(-75619614)] = new PdfName(header);
                }
            }

            return header;
        }

        return StringResolver.Decode(-75619588) + version.ToString();
    }

    /// <summary>
    /// With a reader, the reader's trailer decides: a PdfStream2 trailer means a cross-reference
    /// stream. Only without a reader do the options decide.
    /// </summary>
    private bool UsesXrefStream(Document3 target)
    {
        if (target == null) {
            throw new ArgumentNullException(StringResolver.Decode(-75619595));
        }

        bool result = false;
        if (reader != null) {
            result = reader.GetTrailer() is PdfStream2;
        }
        else
        {
            result = target.GetOptions().GetCrossReferenceKind() == CrossRefKind.CrossReferenceStream;
        }

        return result;
    }

    public void Dispose()
    {
        DisposeCore(true);
    }

    /// <summary>
    /// When releaseObjects is set, this drops packed blocks and resets the open block. It empties
    /// the object list from the end, clearing stream content, releasing AnnotationObject resources
    /// and clearing arrays, and treats the keyed entries the same way. Cached objects are dropped,
    /// and only under isSharedContext is their content cleared first. Dispose runs in every case.
    /// </summary>
    internal void Release(bool releaseObjects)
    {
        if (releaseObjects) {
            if (packedBlocks != null) {
                packedBlocks.Clear();
                packedBlocks = null;
            }

            if (currentBlock != null) {
                currentBlock.Reset();
                currentBlock = null;
            }

            ChangeTracker tracker;
            int index;
            PdfStream2 stream2;
            PropertyBag3 dictionary;
            if ((xrefTable != null && xrefTable.GetCount() > 0) & releaseObjects) {
                for (index = xrefTable.GetCount() - 1; index >= 0; index--) {
                    tracker = xrefTable[index];
                    xrefTable.RemoveAt(index);
                    if (tracker.GetSource() is PdfStream2) {
                        ((PdfStream2) tracker.GetSource()).ClearContent();
                    }
                    else if (tracker.GetSource() is AnnotationObject) {
                        ((AnnotationObject) tracker.GetSource()).ReleaseResources();
                    }
                    else if (tracker.GetSource() is ObjectArray2) {
                        ((ObjectArray2) tracker.GetSource()).Clear();
                    }

                    tracker = null;
                }

                if (xrefTable.entriesByKey != null) {
                    foreach (KeyValuePair<long, ChangeTracker> entry in xrefTable.entriesByKey)
                    {
                        if (entry.Value.GetSource() is PdfStream2) {
                            ((PdfStream2) entry.Value.GetSource()).ClearContent();
                        }
                        else if (entry.Value.GetSource() is AnnotationObject) {
                            ((AnnotationObject) entry.Value.GetSource()).ReleaseResources();
                        }

                        if (entry.Value.GetSource() is ObjectArray2) {
                            ((ObjectArray2) entry.Value.GetSource()).Clear();
                        }
                    }

                    xrefTable.entriesByKey.Clear();
                }
            }

            pendingRefs = null;
            if (objectCache != null) {
                if (isSharedContext) {
                    foreach (KeyValuePair<PdfObject2, object> cached in objectCache)
                    {
                        if (cached.Key is PdfStream2) {
                            ((PdfStream2) cached.Key).ReleaseStream();
                            continue;
                        }

                        if (cached.Key is PropertyBag3) {
                            ((PropertyBag3) cached.Key).Clear5();
                            continue;
                        }

                        if (cached.Key is ObjectArray2) {
                            ((ObjectArray2) cached.Key).Clear();
                            continue;
                        }

                        if (cached.Key is ValueReference) {
                            PdfObject2 target = ((ValueReference) cached.Key).GetValue();
                            stream2 = target as PdfStream2;
                            if (stream2 != null) {
                                stream2.ClearContent();
                            }

                            dictionary = target as PropertyBag3;
                            if (dictionary != null) {
                                dictionary.Clear5();
                            }
                        }
                    }
                }

                objectCache.Clear();
                objectCache = null;
            }
        }

        Dispose();
    }

    /// <summary>
    /// Runs once; later calls do nothing. The stream is disposed only when ownsStream is set and
    /// the reader only under isSharedContext. All references are then dropped.
    /// </summary>
    public void DisposeCore(bool disposing)
    {
        if (!disposed) {
            if (stream != null && ownsStream) {
                stream.Dispose();
                stream = null;
            }

            if (xrefEntries != null) {
                xrefEntries.Clear();
                xrefEntries = null;
            }

            if (isSharedContext && reader != null) {
                reader.Dispose();
            }

            reader = null;
            trailer = null;
            rootDictionary = null;
            document = null;
            disposed = true;
            xrefTable = null;
        }
    }
    /// <summary>
    /// Pairs a packed block with its reference, which stays null until the block is numbered.
    /// </summary>
    internal sealed class PageRecord
    {
        public IKey Reference;
        public RecordWriter Block;
        public PageRecord(IKey reference, RecordWriter block)
        {
            Reference = reference;
            Block = block;
        }
    }

    public sealed partial class XrefEntry
    {
        private long objectNumber;
        public int generation;
        private long offset;
        private RecordWriter block;
        /// <summary>
        /// Selects how WriteXrefStreamRange and WriteXrefSection read the entry's fields.
        /// </summary>
        public EntryKind2 kind;
        private DocumentWriter2 writer;
        /// <summary>
        /// Normal entry at a byte offset, copying the reference's generation and number.
        /// </summary>
        public XrefEntry(long position, IKey reference)
        {
            if (reference == (IKey) null) {
                throw new ArgumentNullException(StringResolver.Decode(-75618529));
            }

            offset = position;
            generation = reference.GenerationNumber;
            objectNumber = reference.ObjectNumber;
            kind = EntryKind2.Normal;
        }

        /// <summary>
        /// Same as the previous constructor, then switches the kind to Free when isFree.
        /// </summary>
        public XrefEntry(long position, IKey reference, bool isFree) : this (position, reference)
        {
            if (reference == (IKey) null) {
                throw new ArgumentNullException(StringResolver.Decode(-75618518));
            }

            kind = isFree ? EntryKind2.Free : EntryKind2.Normal;
        }

        /// <summary>
        /// Packed entry. It keeps the owner and block and stores the object number in offset, while
        /// generation stays 0.
        /// </summary>
        public XrefEntry(DocumentWriter2 owner, RecordWriter container, IKey reference)
        {
            writer = owner;
            block = container;
            offset = reference.ObjectNumber;
            kind = EntryKind2.Packed;
        }
    }
}
