/*
 * Loads a document's numbered objects from a stream into an ItemRegistry, then rewires the
 * references among them. Load finds the offset after a marker text and walks the lexer over
 * numbered entries, storing each under a key made of two numbers. It also stores the object that
 * follows the decoded marker under that marker's text. ResolveReferences moves the objects listed
 * in the catalog's array out of the registry into _collected, maps their text keys, and replaces
 * indirect references with shared ValueReference wrappers. It then appends each listed object to
 * the page its numeric entry names. Calls must run Load, then ResolveReferences, then Close,
 * because each relies on state the one before it sets.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

#region sealed class DocumentReader
/// <summary>
/// This class reads the object table of the passed document stream and resolves its references.
/// </summary>
internal sealed class DocumentReader
{
    #region Member variable declaration
    private SeekableStreamReader _reader;
    /// <summary>
    /// Null until Load finds a writer context, so GetLexer returns null before Load or when that
    /// context is missing.
    /// </summary>
    private PdfObjectParser _lexer;
    private Stream _stream;
    /// <summary>
    /// Holds every object Load read, keyed by lower bound, decoded separator and upper bound, plus
    /// the object stored under the decoded marker key. CollectListedObjects removes entries from it
    /// as it moves them to _collected.
    /// </summary>
    private ItemRegistry _root;
    /// <summary>
    /// Assigned only by ResolveReferences. It uses the same key format as _root and is consulted
    /// before _root when references are resolved.
    /// </summary>
    private Dictionary<string, ValueReference> _collected;
    /// <summary>
    /// Created on first use by GetKeyAliases, so it is always read through that method rather than
    /// directly.
    /// </summary>
    private Dictionary<string, string> _keyAliases;
    #endregion

    #region Constructors and Destructors
    /// <summary>
    /// Initializes a new instance of the document reader.
    /// </summary>
    /// <param name="stream">Document stream.</param>
    internal DocumentReader(Stream stream)
    {
        _stream = stream;
        _reader = new SeekableStreamReader(stream);
        _root = new ItemRegistry();
    }
    #endregion

    #region Internal methods

    /// <summary>
    /// Returns the reader of the underlying stream.
    /// </summary>
    internal SeekableStreamReader GetReader()
    {
        return _reader;
    }

    /// <summary>
    /// Returns the lexer used while loading.
    /// </summary>
    internal PdfObjectParser GetLexer()
    {
        return _lexer;
    }

    /// <summary>
    /// Returns the registry of the loaded objects.
    /// </summary>
    internal ItemRegistry GetRoot()
    {
        return _root;
    }

    /// <summary>
    /// Returns the map of key texts to object identifiers.
    /// </summary>
    internal Dictionary<string, string> GetKeyAliases()
    {
        if (_keyAliases == null)
        {
            _keyAliases = new Dictionary<string, string>();
        }
        return _keyAliases;
    }

    /// <summary>
    /// Resolves the references of the collected objects and attaches them to their pages.
    /// </summary>
    /// <param name="document">Target document.</param>
    internal void ResolveReferences(PdfDocument3 document)
    {
        // Must run before BuildKeyAliases, which only reads _collected. It also removes the
        // trailer entry, and sometimes the catalog entry, from _root so the later passes never
        // resolve them.
        _collected = CollectListedObjects();
        // BuildKeyAliases returns false only when nothing was collected; in that case no reference
        // is resolved and no page changes.
        if (BuildKeyAliases())
        {
            foreach (ValueReference reference in _collected.Values)
            {
                PropertyBag3 dictionary = reference.GetValue() as PropertyBag3;
                // ResolveDictionary ignores null, so non-dictionary values are skipped only after
                // this call. References inside the dictionary are replaced before its own keys are
                // examined below.
                ResolveDictionary(dictionary);
                if (dictionary == null)
                {
                    continue;
                }
                if (dictionary.GetEntries().Count > 0)
                {
                    // A text value under this key is swapped for the collected object whose
                    // aliased text matches; text that has no alias stays as it was.
                    if (dictionary.ContainsKey2(StringResolver.Decode(-75578735)))
                    {
                        TextValue text = dictionary.GetValue(StringResolver.Decode(-75578735)) as TextValue;
                        if (text != null && GetKeyAliases().ContainsKey(text.acky()))
                        {
                            string alias = GetKeyAliases()[text.acky()];
                            dictionary[StringResolver.Decode(-75578735)] = _collected[alias];
                        }
                    }
                    if (dictionary.ContainsKey2(StringResolver.Decode(-75619295)))
                    {
                        NumericValue number = dictionary.GetValue(StringResolver.Decode(-75619295)) as NumericValue;
                        if (number != null)
                        {
                            // The number is a zero-based index into document.GetPages(): for
                            // example, 2 selects the third page when GetPdfaValidationCount() is
                            // at least 3. An index at or beyond that count attaches nothing.
                            int pageIndex = number.IntValue();
                            if (pageIndex < document.GetPdfaValidationCount())
                            {
                                PropertyBag3 page = document.GetPages()[pageIndex].hyn();
                                if (page != null)
                                {
                                    if (!page.ContainsKey2(StringResolver.Decode(-75575491)))
                                    {
                                        page[StringResolver.Decode(-75575491)] = new ObjectArray2();
                                    }
                                    PdfObject2 value = page.GetValue(StringResolver.Decode(-75575491));
                                    // The page value may be the array itself or a ValueReference
                                    // to it; anything else gives null, and the object is not
                                    // attached.
                                    ObjectArray2 array = (value is ValueReference ? (value as ValueReference).GetValue() : value) as ObjectArray2;
                                    if (array != null)
                                    {
                                        array.GetChildren().Add(reference);
                                        page.MarkDirty();
                                    }
                                }
                            }
                            // Removed whether or not a page received the object, so the number
                            // never remains in the dictionary once it has been read as a page
                            // index.
                            dictionary.Remove(StringResolver.Decode(-75619295));
                        }
                    }
                }
            }
        }
    }

    /// <summary>
    /// Reads the cross reference entries and the trailer of the document.
    /// </summary>
    internal void Load()
    {
        // Only the writer's context is used: without one, no lexer is created and _root stays
        // empty.
        DocumentWriter2 writer = new DocumentWriter2(true, _stream);
        if (writer.GetContext() != null)
        {
            _lexer = writer.GetContext().ncd();
            long xrefOffset = FindXrefOffset();
            if (xrefOffset != -1L)
            {
                long end = _reader.Seek(0L, SeekOrigin.End);
                _reader.FindPrevious(StringResolver.Decode(-75566648));
                _lexer.qjt(xrefOffset);
                _lexer.qkc();
                // Reads consecutive entries while the current token is a number; each ReadEntry
                // call advances the lexer with qkc().
                while (_lexer.qkd() == PdfToken.Number)
                {
                    ReadEntry(_root);
                }
                // Only when the current token's lex() equals the decoded marker is the object
                // returned by qjx() stored in _root under that same text, where
                // CollectListedObjects later looks for it.
                if (_lexer.qjt() != null && _lexer.qjt().lex() == StringResolver.Decode(-75566648))
                {
                    PdfObject2 trailer = _lexer.qjx();
                    if (trailer != null)
                    {
                        _root.Set(StringResolver.Decode(-75566648), trailer);
                    }
                }
                _lexer.qkc();
                // Picks up numbered entries after that point, stopping at the first non-number
                // token, at a null token, or when lfa() equals the end position taken above.
                while (_lexer.qjt() != null && _lexer.qjt().lfa() != end && _lexer.qkd() == PdfToken.Number)
                {
                    ReadEntry(_root);
                }
            }
        }
    }

    /// <summary>
    /// Releases the reader and the loaded objects.
    /// </summary>
    internal void Close()
    {
        // Requires ResolveReferences to have run first, since _collected is assigned only there
        // and is cleared here.
        _root.Reset();
        _reader.Close();
        _reader.Dispose();
        _lexer = null;
        _collected.Clear();
        _collected = null;
    }

    #endregion

    #region Private methods

    /// <summary>
    /// Maps the non-empty text under the decoded key of each collected dictionary to its _collected
    /// key. When two objects share a text, the later one in enumeration order wins, because the
    /// mapping is overwritten. Null references, non-dictionaries and missing or empty text are
    /// skipped. Returns true whenever _collected is non-empty, even if no alias was added.
    /// </summary>
    private bool BuildKeyAliases()
    {
        if (_collected.Count > 0)
        {
            foreach (KeyValuePair<string, ValueReference> pair in _collected)
            {
                if (pair.Value == null)
                {
                    continue;
                }
                PropertyBag3 dictionary = pair.Value.GetValue() as PropertyBag3;
                if (dictionary == null || !dictionary.ContainsKey2(StringResolver.Decode(-75578705)))
                {
                    continue;
                }
                TextValue text = dictionary.GetValue(StringResolver.Decode(-75578705)) as TextValue;
                if (text == null || string.IsNullOrEmpty(text.acky()))
                {
                    continue;
                }
                if (GetKeyAliases().ContainsKey(text.acky()))
                {
                    GetKeyAliases()[text.acky()] = pair.Key;
                }
                else
                {
                    GetKeyAliases().Add(text.acky(), pair.Key);
                }
            }
            return true;
        }
        return false;
    }

    /// <summary>
    /// Scans from the start in 1024-byte chunks, decoded with Encoding.ASCII (one character per
    /// byte, so an index in the text is a byte offset in the chunk), and returns the
    /// offset 8 characters after the marker's first occurrence. After the first chunk, each read
    /// begins markerLength bytes before the previous read ended, so a marker across two chunks is
    /// whole in the second, and chunkStart records where the current chunk began. Example: the
    /// first read covers bytes 0 to 1023 without a hit, so chunkStart becomes 1016. A hit at index
    /// 10 in the next read gives 1026, which is returned as 1034.
    /// Throws when no chunk contains the marker, and rewinds the stream to 0 otherwise.
    /// </summary>
    private long FindXrefOffset()
    {
        long position = 0L;
        long index = -1L;
        byte[] buffer;
        long chunkStart = 0L;
        int markerLength = 8;
        while (index < 0L && position < _stream.Length - 1L)
        {
            buffer = new byte[1024];
            if (position - markerLength > 0L)
            {
                position -= markerLength;
            }
            _stream.Position = position;
            _stream.Read(buffer, 0, buffer.Length);
            index = Encoding.ASCII.GetString(buffer).IndexOf(StringResolver.Decode(-75566630));
            position = _stream.Position;
            if (index < 0L)
            {
                chunkStart = position - markerLength;
            }
            else
            {
                index += chunkStart;
            }
        }
        if (index < 0L)
        {
            throw new Exception(StringResolver.Decode(-75566634));
        }
        _stream.Position = 0L;
        return index + markerLength;
    }

    /// <summary>
    /// Stores the span's payload under lower bound, decoded separator and upper bound; for example,
    /// 12 and 0 give "12", the separator, then "0". Spans with a lower bound of 0 or less, or a
    /// negative upper bound, are not stored. The lexer always advances, so the caller's loop moves
    /// on even for a skipped span. This key layout must match the one built from IKey ith and iti
    /// elsewhere, or lookups miss.
    /// </summary>
    private void ReadEntry(ItemRegistry registry)
    {
        ValueSpan span = _lexer.qkb();
        if (span.GetLowerBound() > 0 && span.GetUpperBound() >= 0)
        {
            string key = span.GetLowerBound().ToString() + StringResolver.Decode(-75665965) + span.GetUpperBound().ToString();
            registry.Set(key, span.GetPayload());
        }
        _lexer.qkc();
    }

    /// <summary>
    /// Resolves one entry in place. Dictionaries and streams are resolved recursively, arrays go
    /// through ResolveArray, and a ValueReference is looked up first in _collected and then in
    /// _root. A reference found in neither is removed from the dictionary; values of other kinds
    /// are left unchanged.
    /// </summary>
    private void ResolveEntry(PropertyBag3 dictionary, PdfName name)
    {
        PdfObject2 value = dictionary[name];
        if (value is PropertyBag3 || value is PdfStream2)
        {
            ResolveDictionary(value as PropertyBag3);
            return;
        }
        if (value is ObjectArray2)
        {
            ResolveArray(value as ObjectArray2);
            return;
        }
        if (value is ValueReference)
        {
            ValueReference reference = value as ValueReference;
            if (reference == null)
            {
                return;
            }
            IKey id = reference.GetKey();
            if (id == null)
            {
                return;
            }
            string key = string.Concat(id.ith.ToString(), StringResolver.Decode(-75665965), id.iti.ToString());
            if (_collected.ContainsKey(key))
            {
                dictionary[name] = _collected[key];
                dictionary.MarkDirty();
                return;
            }
            if (_root.Entries().ContainsKey(key))
            {
                Dictionary<string, PdfObject2> entries = _root.Entries();
                PdfObject2 entry = entries[key];
                // An entry already wrapped by an earlier resolution is reused, so all references
                // to one key share one ValueReference.
                if (entry is ValueReference)
                {
                    dictionary[name] = entry;
                    dictionary.MarkDirty();
                    return;
                }
                // Names, arrays, streams and dictionaries are wrapped, and the wrapper is stored in
                // _root before their own contents are resolved, so a reference back to this key
                // from inside them takes the reuse path above; any other entry type leaves both
                // the dictionary and the registry unchanged.
                ValueReference wrapped = null;
                if (entry is PdfName)
                {
                    wrapped = new ValueReference(entry);
                }
                else if (entry is ObjectArray2)
                {
                    entries[key] = wrapped = new ValueReference(entry);
                    ResolveArray(entry as ObjectArray2);
                }
                else if (entry is PdfStream2)
                {
                    entries[key] = wrapped = new ValueReference(entry);
                    ResolveDictionary((PropertyBag3)entry);
                }
                else if (entry is PropertyBag3)
                {
                    entries[key] = wrapped = new ValueReference(entry);
                    ResolveDictionary(entry as PropertyBag3);
                }
                if (wrapped != null)
                {
                    dictionary[name] = wrapped;
                    // Storing the wrapper back into _root sends later references to this key
                    // through the reuse path above.
                    entries[key] = wrapped;
                    dictionary.MarkDirty();
                }
            }
            else
            {
                dictionary.Remove(name);
            }
        }
    }

    /// <summary>
    /// Keys are copied first because ResolveEntry replaces or removes entries of this same
    /// dictionary during the loop.
    /// </summary>
    private void ResolveDictionary(PropertyBag3 dictionary)
    {
        if (dictionary != null && dictionary.GetEntries().Count > 0)
        {
            PdfName[] names = CopyKeys(dictionary);
            for (int i = 0; i < names.Length; i++)
            {
                ResolveEntry(dictionary, names[i]);
            }
        }
    }

    /// <summary>
    /// Replaces each ValueReference element in place, using _collected first and then _root. Unlike
    /// ResolveEntry, it leaves a reference with no target in the array, wraps only dictionary and
    /// stream entries, and does not resolve what it wraps. Reading the count once is enough because
    /// elements are only replaced, never added or removed.
    /// </summary>
    private void ResolveArray(ObjectArray2 array)
    {
        if (array == null)
        {
            return;
        }
        int count = array.GetChildren().Count;
        for (int index = 0; index < count; index++)
        {
            ValueReference reference = array[index] as ValueReference;
            if (reference == null)
            {
                continue;
            }
            IKey id = reference.GetKey();
            if (id == null)
            {
                continue;
            }
            string key = id.ith.ToString() + StringResolver.Decode(-75665965) + id.iti.ToString();
            if (_collected.ContainsKey(key))
            {
                array.GetChildren()[index] = _collected[key];
                array.MarkDirty();
                continue;
            }
            if (_root.Entries().ContainsKey(key))
            {
                Dictionary<string, PdfObject2> entries = _root.Entries();
                if (entries[key] is ValueReference)
                {
                    array.GetChildren()[index] = entries[key];
                    array.MarkDirty();
                }
                else if (entries[key] is PropertyBag3 || entries[key] is PdfStream2)
                {
                    ValueReference wrapped = new ValueReference(entries[key]);
                    array.GetChildren()[index] = wrapped;
                    entries[key] = wrapped;
                    array.MarkDirty();
                }
            }
        }
    }

    /// <summary>
    /// Follows the trailer's reference to the catalog, then to a nested dictionary and its array,
    /// and moves each listed object from _root into a new map inside a fresh ValueReference. A
    /// reference listed twice is taken once, since the first pass removes it from _root. The
    /// catalog is removed only when it has the nested key, and the trailer whenever it exists.
    /// Returns an empty map when any link in the chain is missing.
    /// </summary>
    private Dictionary<string, ValueReference> CollectListedObjects()
    {
        Dictionary<string, ValueReference> result = new Dictionary<string, ValueReference>();
        Dictionary<string, PdfObject2> entries = _root.Entries();
        if (entries.Count > 0 && entries.ContainsKey(StringResolver.Decode(-75566648)))
        {
            PropertyBag3 trailer = entries[StringResolver.Decode(-75566648)] as PropertyBag3;
            if (trailer != null && trailer.ContainsKey2(StringResolver.Decode(-75618667)))
            {
                ValueReference rootReference = trailer.GetValue(StringResolver.Decode(-75618667)) as ValueReference;
                IKey rootId = rootReference != null ? rootReference.GetKey() : null;
                if (rootId != null)
                {
                    string rootKey = rootId.ith.ToString() + StringResolver.Decode(-75665965) + rootId.iti.ToString();
                    if (entries.ContainsKey(rootKey))
                    {
                        PropertyBag3 catalog = entries[rootKey] as PropertyBag3;
                        if (catalog != null && catalog.ContainsKey2(StringResolver.Decode(-75566701)))
                        {
                            PropertyBag3 container = catalog.GetValue(StringResolver.Decode(-75566701)) as PropertyBag3;
                            if (container != null && container.ContainsKey2(StringResolver.Decode(-75575491)))
                            {
                                ObjectArray2 items = container.GetValue(StringResolver.Decode(-75575491)) as ObjectArray2;
                                if (items != null && items.GetCount() != 0)
                                {
                                    foreach (PdfObject2 item in items.GetChildren())
                                    {
                                        ValueReference reference = item as ValueReference;
                                        if (reference == null)
                                        {
                                            continue;
                                        }
                                        IKey id = reference.GetKey();
                                        if (id == null)
                                        {
                                            continue;
                                        }
                                        string key = id.ith.ToString() + StringResolver.Decode(-75665965) + id.iti.ToString();
                                        if (entries.ContainsKey(key))
                                        {
                                            result.Add(key, new ValueReference(entries[key]));
                                            entries.Remove(key);
                                        }
                                    }
                                }
                            }
                            entries.Remove(rootKey);
                        }
                    }
                }
            }
            entries.Remove(StringResolver.Decode(-75566648));
        }
        return result;
    }

    /// <summary>
    /// Returns a snapshot of the keys, so callers can change the dictionary while walking the copy.
    /// </summary>
    private PdfName[] CopyKeys(PropertyBag3 dictionary)
    {
        List<PdfName> names = new List<PdfName>(dictionary.GetKeys().Count);
        foreach (PdfName name in dictionary.GetKeys())
        {
            names.Add(name);
        }
        return names.ToArray();
    }

    #endregion
}
#endregion
