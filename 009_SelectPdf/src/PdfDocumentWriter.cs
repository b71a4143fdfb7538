/*
 * Collects PDF objects in a list and writes each one through WriteObject. A hash set is kept in
 * step with the list, so each object is added only once. WriteObject gets each object's id from
 * GetReference, which may add newly referenced objects to the collection. In stream-based mode,
 * eligible revision-zero objects are packed into an IndexedStreamWriter, and that stream is queued
 * as an object of its own once it holds 100 entries. Other objects are written in place, with
 * their output offset registered first. After the loop, a partly filled object stream is written
 * and the form editor and info references are put in the trailer, and then the writer emits the
 * document.
 */
using System;
using System.Collections;
using System.Diagnostics;
using System.Globalization;

internal sealed class PdfDocumentWriter : ImageFrameCollection, IDisposable
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private NamedObjectTable _trailer;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private IDocumentInfo _currentPage;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private PdfWriter _writer;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private Document2 _pdfDoc;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private Hashtable _replacements;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private Hashtable _inserted;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private IndexedStreamWriter _objectStream;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int _indObjCounter = 1;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private Hashtable _objectsToSkip = new Hashtable();


    public PdfDocumentWriter(Document2 pdfDoc)
    {
        if (pdfDoc == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        this._pdfDoc = pdfDoc;
        // This constructor creates its own writer and binds it to the document; the other
        // constructor reuses a caller's writer and does not call SetContentWriter.
        this._writer = new PdfWriter();
        this._trailer = this._writer.GetOrCreateTrailerCache();
        this._writer.SetContentWriter(pdfDoc);
    }

    public PdfDocumentWriter(Document2 pdfDoc, PdfWriter writer)
    {
        if (pdfDoc == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        this._pdfDoc = pdfDoc;
        this._writer = writer;
        this._trailer = writer.GetOrCreateTrailerCache();
    }

    internal IDocumentInfo GetCurrentPage()
    {
        return _currentPage;
    }

    internal void SetCurrentPage(IDocumentInfo a)
    {
        if (a == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        _currentPage = a;
    }

    internal bool CanAppend()
    {
        return _writer.IsStreamBased();
    }

    internal void SetAppendMode(bool a)
    {
        _writer.SetStreamBased(a);
    }

    /// <summary>
    /// Skips owned objects that report themselves as shared and disposes the rest, then empties the
    /// collection.
    /// </summary>
    public void Dispose()
    {
        for (int i = 0; i < Count; i++)
        {
            PdfOwnedObject ownedObject = this[i] as PdfOwnedObject;
            if (ownedObject != null && !ownedObject.IsShared())
            {
                ownedObject.Dispose();
            }
        }
        RemoveAllItems();
    }

    /// <summary>
    /// Order matters: the collected objects come first, then the leftover object stream, then the
    /// trailer entries, and WriteDocument runs last so that every registered entry and trailer key
    /// is already in place.
    /// </summary>
    public void WriteObjects(CompressingWriter dw)
    {
        if (dw == null)
        {
            throw new Exception(StringResolver.Decode(-75901133));
        }
        CollectionEnumerator enumerator = GetTypedEnumerator();
        try
        {
            while (enumerator.MoveNext())
            {
                PdfObject pdfObj = enumerator.GetCurrentItem();
                if (pdfObj is DrawingElement)
                {
                    int num = ((DrawingElement)pdfObj).GetChildren().Count;
                    // The child count is only logged and does not affect what is written.
                    DiagnosticLog.Write(num.ToString() + StringResolver.Decode(-75903791));
                }
                WriteObject(pdfObj, dw);
            }
        }
        finally
        {
            IDisposable disposable = enumerator as IDisposable;
            if (disposable != null)
            {
                disposable.Dispose();
            }
        }
        // A stream holding fewer than 100 entries was never queued by ObjStmDoInsert, so it would
        // be lost unless it is written here.
        if (_objectStream != null)
        {
            WriteObject((PdfObject)_objectStream, dw);
        }
        int written = Count;
        InsertAcroformWidgetAnnotations();
        InsertInfo();
        for (int i = written; i < Count; i++)
        {
            WriteObject((PdfObject)this[i], dw);
        }
        if (_objectStream != null)
        {
            WriteObject((PdfObject)_objectStream, dw);
        }
        _writer.WriteDocument(dw);
    }

    /// <summary>
    /// Makes target share source's object id through the writer.
    /// </summary>
    public void LinkObjects(PdfObject source, PdfObject target)
    {
        _writer.CopyObjectId(source, target);
    }

    public override bool ContainsItem(PdfObject a)
    {
        if (a == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        return _objectsToSkip.ContainsKey(a);
    }

    protected override void OnInsertComplete(int index, object value)
    {
        // The value is null because only the key's presence is used.
        _objectsToSkip[value] = null;
        base.OnInsertComplete(index, value);
    }

    protected override void OnRemoveComplete(int index, object value)
    {
        _objectsToSkip.Remove(value);
        base.OnRemoveComplete(index, value);
    }

    protected override void OnSetComplete(int index, object oldValue, object newValue)
    {
        _objectsToSkip.Remove(oldValue);
        _objectsToSkip[newValue] = null;
        base.OnSetComplete(index, oldValue, newValue);
    }

    protected override void OnClearComplete()
    {
        _objectsToSkip.Clear();
        base.OnClearComplete();
    }

    /// <summary>
    /// A resource provider is replaced by its control before the duplicate check, so a provider and
    /// its control count as one entry; duplicates are silently ignored.
    /// </summary>
    public override void AddItem(PdfObject value)
    {
        if (value == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (value is IResourceProvider2)
        {
            value = ((IResourceProvider2)value).AsControl();
        }
        if (!ContainsItem(value))
        {
            base.AddItem(value);
        }
    }

    /// <summary>
    /// Shared owned objects and encryption settings without passwords return before any id is
    /// assigned. Duplicates are found by id rather than by object, so objects that share an id (for
    /// example through LinkObjects) are written once.
    /// </summary>
    internal void WriteObject(PdfObject obj, CompressingWriter dw)
    {
        if (dw == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (obj == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (obj is PdfOwnedObject)
        {
            if (((PdfOwnedObject)obj).IsShared())
            {
                return;
            }
        }
        else if (obj is EncryptedSettings && !((EncryptedSettings)obj).HasPasswords())
        {
            return;
        }
        if (_inserted == null)
        {
            _inserted = new Hashtable();
        }
        RevisionKey key = GetReference(obj);
        if (!_inserted.ContainsKey(key))
        {
            _inserted[key] = null;
            if (obj is CatalogBuilder)
            {
                // For the catalog, its reference goes into the trailer; for PDF/A-1b, 2b, 3a, 3b,
                // 3u and PDF/X-1a, a new random id pair is also set.
                _trailer.SetNamed(StringResolver.Decode(-75618667), (PdfObject)key);
                if (_pdfDoc.GetConformanceLevel() == PdfConformance2.Pdf_A_1b ||
                    _pdfDoc.GetConformanceLevel() == PdfConformance2.Pdf_A_2b ||
                    _pdfDoc.GetConformanceLevel() == PdfConformance2.Pdf_X_1a ||
                    _pdfDoc.GetConformanceLevel() == PdfConformance2.Pdf_A_3b ||
                    _pdfDoc.GetConformanceLevel() == PdfConformance2.Pdf_A_3u ||
                    _pdfDoc.GetConformanceLevel() == PdfConformance2.Pdf_A_3a)
                {
                    _trailer[StringResolver.Decode(-75526030)] = GenerateId();
                }
            }
            _pdfDoc.SetTaggedStructure(key);
            // Payloads, encryption objects, the catalog and encrypted containers are always
            // written directly, as is anything with a nonzero revision or in non-stream mode;
            // everything else is packed.
            if (!(obj is BufferedPayload) && !(obj is EncryptedSettings) && !(obj is CatalogBuilder) &&
                !(obj is EncryptedContainer) && _writer.IsStreamBased() && key.Revision() == 0)
            {
                ObjStmDoInsert(obj, key);
            }
            else
            {
                // The offset is registered before writing, so it points at the start of this
                // object's header.
                _writer.RegisterEntry(dw.GetPosition(), key);
                InsertObject(obj, key, dw);
                // Once the object stream itself has been written, the field is cleared so that a
                // later packed object opens a fresh stream.
                if (ReferenceEquals(obj, _objectStream))
                {
                    _objectStream = null;
                }
            }
            _indObjCounter++;
            if (obj is DocumentPage)
            {
                ((DocumentPage)obj).ApplyEnvironment(dw);
            }
        }
    }

    /// <summary>
    /// Opens a stream if none is open, records the key as packed in that stream, and writes the
    /// entry. For example, with 250 eligible objects, full streams are queued at 100 and at 200,
    /// and the remaining 50 are written by WriteObjects after its loop.
    /// </summary>
    private void ObjStmDoInsert(PdfObject obj, RevisionKey key)
    {
        if (_objectStream == null)
        {
            _objectStream = new IndexedStreamWriter(_pdfDoc);
        }
        _objectStream.EntryCount();
        _writer.RegisterPackedEntry(_objectStream, key);
        _objectStream.WriteEntry(obj, key);
        if (_objectStream.EntryCount() >= 100)
        {
            AddItem((PdfObject)_objectStream);
            _objectStream = null;
        }
    }

    /// <summary>
    /// Writes the id number and revision with invariant culture between separator strings. Before
    /// WriteTo, it gives the object the document's conformance level, renderer and merged flag, so
    /// the object's output follows those settings.
    /// </summary>
    private void InsertObject(PdfObject obj, RevisionKey key, CompressingWriter dw)
    {
        dw.WriteString(key.Number().ToString(CultureInfo.InvariantCulture));
        dw.WriteString(StringResolver.Decode(-75665965));
        dw.WriteString(key.Revision().ToString(CultureInfo.InvariantCulture));
        dw.WriteString(StringResolver.Decode(-75665965));
        dw.WriteString(StringResolver.Decode(-75618577));
        dw.WriteString(StringResolver.Decode(-75751888));
        obj.SetConformance(_pdfDoc.GetConformanceLevel());
        obj.SetRenderer(_pdfDoc.GetRenderer());
        obj.SetMerged(_pdfDoc.GetIsMerged());
        obj.WriteTo(dw);
        dw.WriteString(StringResolver.Decode(-75751888));
        dw.WriteString(StringResolver.Decode(-75618889));
        dw.WriteString(StringResolver.Decode(-75751888));
    }

    /// <summary>
    /// Unwraps a WrappedSource and applies any replacement, but only for wrapped objects; providers
    /// become their control. A newly assigned id queues the object unless the wrapper is detached,
    /// so a detached object gets an id without being added here.
    /// </summary>
    internal RevisionKey GetReference(PdfObject obj)
    {
        bool detached = false;
        WrappedSource wrapped = obj as WrappedSource;
        if (wrapped != null)
        {
            obj = wrapped.Inner();
            obj = GetReplacement(obj);
            detached = wrapped.IsDetached();
        }
        if (obj is IResourceProvider2)
        {
            obj = ((IResourceProvider2)obj).AsControl();
        }
        bool isNew;
        RevisionKey key = _writer.GetOrAssignObjectId(obj, out isNew);
        if (isNew && !detached)
        {
            AddItem(obj);
        }
        return key;
    }

    /// <summary>
    /// Every ancestor page reached through GetParentPage is mapped to the same replacement, so a
    /// lookup on any parent resolves to it.
    /// </summary>
    internal void SetReplacement(PdfObject original, PdfObject replacement)
    {
        if (_replacements == null)
        {
            _replacements = new Hashtable();
        }
        _replacements[original] = replacement;
        DocumentPage page = original as DocumentPage;
        if (page != null)
        {
            while (page.GetParentPage() != null)
            {
                page = page.GetParentPage();
                _replacements[page] = replacement;
            }
        }
    }

    /// <summary>
    /// Returns obj itself when there is no mapping, or when the mapped value is null or not a
    /// PdfObject.
    /// </summary>
    internal PdfObject GetReplacement(PdfObject obj)
    {
        if (_replacements == null)
        {
            _replacements = new Hashtable();
        }
        PdfObject replacement = _replacements[obj] as PdfObject;
        if (replacement == null)
        {
            replacement = obj;
        }
        return replacement;
    }

    /// <summary>
    /// When the form has an editor, references it (queuing it if its id is new) and sets two
    /// trailer entries from it.
    /// </summary>
    private void InsertAcroformWidgetAnnotations()
    {
        ContentSource acroForm = _pdfDoc.GetAcroForm() as ContentSource;
        if (acroForm.HasEditor())
        {
            RevisionKey key = GetReference((PdfObject)acroForm.GetEditor());
            _trailer.SetNamed(StringResolver.Decode(-75619084), (PdfObject)key);
            _trailer.SetNamed(StringResolver.Decode(-75526030), (PdfObject)acroForm.GetEditor().CreateItemList());
        }
    }

    /// <summary>
    /// Builds an array of two independently drawn 16-byte strings, written in literal rather than
    /// hex form.
    /// </summary>
    private PdfArray GenerateId()
    {
        Random random = new Random();
        TextString pdfString = new TextString(GenerateIdBuffer(random));
        TextString pdfString2 = new TextString(GenerateIdBuffer(random));
        pdfString.SetHex(false);
        pdfString2.SetHex(false);
        PdfArray pdfArray = new PdfArray();
        pdfArray.AddItem(pdfString);
        pdfArray.AddItem(pdfString2);
        return pdfArray;
    }

    private byte[] GenerateIdBuffer(Random r)
    {
        byte[] result = new byte[16];
        for (byte b = 0; b < 16; b++)
        {
            byte b2 = (byte)r.Next(0, 255);
            result[b] = b2;
        }
        return result;
    }

    /// <summary>
    /// The current-page field holds the document info; when it is set, its reference goes into the
    /// trailer.
    /// </summary>
    private void InsertInfo()
    {
        if (GetCurrentPage() != null)
        {
            RevisionKey key = GetReference((PdfObject)(_currentPage as PdfDocumentInfo));
            _trailer.SetNamed(StringResolver.Decode(-75619286), (PdfObject)key);
        }
    }
}
