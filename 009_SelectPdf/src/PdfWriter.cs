/*
 * Builds the cross-reference section that closes a PDF file and resolves objects from the document
 * being updated. Indirect references pass through WriteObjectInternal, which reads them once,
 * turns dictionaries that look like pages into PdfPage5, and caches both the object and its key.
 * Each object's key is kept so that an object number can be looked up or handed out later.
 * RegisterEntry and its variants record positions while objects are written. WriteDocument then
 * emits either a classic table with a trailer or a binary xref stream, and ends with the start
 * pointer. The caches, the entry map and the object count are shared state, so ResetWriter and
 * FreezeWriter change how later calls behave.
 */
using System;
using System.Collections;
using System.IO;

internal sealed partial class PdfWriter : IDisposable
{
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private CrossReferenceReader reader;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private NamedObjectTable trailerDictionary;

	/// <summary>
	/// Maps each object number to its XrefEntry. Numbers with no entry are the gaps that split the
	/// output into subsections.
	/// </summary>
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private Hashtable entries = new Hashtable();

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private Stream stream;

	/// <summary>
	/// Zero means not yet known. GetObjectCount then reloads it from the trailer, so it never stays
	/// zero after a read.
	/// </summary>
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private int objectCount;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private bool disposed;

	/// <summary>
	/// Maps each RevisionKey to the object read for it, so a reference is parsed from the reader
	/// only once.
	/// </summary>
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private Hashtable objectCache = new Hashtable();

	/// <summary>
	/// Holds the subset of cached objects that were wrapped as PdfPage5, looked up by
	/// GetLazyReference.
	/// </summary>
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private Hashtable pageCache = new Hashtable();

	/// <summary>
	/// Reverse map from a resolved object to its key. GetOrAssignObjectId and CopyObjectId rely on
	/// it.
	/// </summary>
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private Hashtable objectIds = new Hashtable();

	/// <summary>
	/// Trailer dictionary used for output. With no reader it is a new BufferedPayload, which
	/// BuildXrefStream also reuses as the xref stream itself.
	/// </summary>
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private PdfObject trailerCache;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private Document2 contentWriter;

	/// <summary>
	/// Set by ResetWriter. It drops the link to the previous xref and makes every id look new to
	/// callers.
	/// </summary>
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private bool isReset;

	/// <summary>
	/// Once set, IsStreamBased stops following the reader's trailer type and returns the explicit
	/// streamBased flag.
	/// </summary>
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private bool frozen;

	/// <summary>
	/// Keys of the indirect objects being resolved, innermost on top. ApplyWriteHook uses the top
	/// one as the owning object number.
	/// </summary>
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private Stack referenceStack = new Stack();

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private bool streamBased;

	/// <summary>
	/// Largest value that must fit in the third column of an xref stream row. BuildXrefStream uses
	/// it to choose that column's byte width.
	/// </summary>
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private long maxGeneration;

	/// <summary>
	/// Both the stream and the reader are required by most methods. The parameterless constructor
	/// leaves the reader null, and only the paths that check for that are usable.
	/// </summary>
	public PdfWriter(Stream a)
	{
		if (a == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}

		stream = a;
		reader = new CrossReferenceReader(a);
	}

	public PdfWriter()
	{
	}

	public NamedObjectTable GetTrailerDictionary()
	{
		// Resolves the reader's trailer object once and keeps it. If it does not resolve to a
		// NamedObjectTable, the result stays null and is retried on the next call.
		if (trailerDictionary == null)
		{
			trailerDictionary = WriteObject((PdfObject) reader.GetTrailerObject()) as NamedObjectTable;
		}

		return trailerDictionary;
	}

	internal Stream GetStream()
	{
		return reader.GetStream();
	}

	internal int AllocateObjectNumber()
	{
		int number;
		// When the count is zero, number 0 is consumed and skipped. The pair of updates then
		// returns 1 and leaves the count at 2. Otherwise the current count is returned and
		// incremented, so 13 yields 13 and the next call yields 14.
		if (GetObjectCount() == 0)
		{
			number = GetObjectCount();
			SetObjectCount(number + 1);
		}

		number = GetObjectCount();
		SetObjectCount(number + 1);
		return number;
	}

	internal CrossReferenceReader GetDocument()
	{
		return reader;
	}

	internal int GetObjectCount()
	{
		// Lazily derives the count from a trailer entry plus one. An entry of 12 gives 13, so
		// numbers 0 to 12 are taken. Without a reader or that entry, a default FixedValue is used.
		if (objectCount == 0)
		{
			PdfObject size = null;
			if (reader != null)
			{
				size = reader.GetTrailer().GetItem(StringResolver.Decode(-75527534));
			}

			FixedValue value;
			if (size != null)
			{
				value = WriteObject(size) as FixedValue;
			}
			else
			{
				value = new FixedValue();
			}

			objectCount = (int) value.Value() + 1;
		}

		return objectCount;
	}

	internal void SetObjectCount(int a)
	{
		// Zero is rejected because GetObjectCount treats zero as "not loaded yet".
		if (a == 0)
		{
			throw new Exception(StringResolver.Decode(-75892505));
		}

		objectCount = a;
	}

	internal Document2 GetContentWriter()
	{
		return contentWriter;
	}

	internal void SetContentWriter(Document2 a)
	{
		if (a == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}

		contentWriter = a;
	}

	internal bool IsStreamBased()
	{
		// Until FreezeWriter runs, the output format follows the input: a trailer that is a
		// BufferedPayload means xref-stream output.
		if (!frozen && reader != null)
		{
			return reader.GetTrailer() is BufferedPayload;
		}

		return streamBased;
	}

	internal void SetStreamBased(bool a)
	{
		streamBased = a;
	}

	internal NamedObjectTable GetOrCreateTrailerCache()
	{
		if (trailerCache == null)
		{
			NamedObjectTable trailer;
			if (reader != null)
			{
				trailer = reader.GetTrailer();
			}
			else
			{
				trailer = new BufferedPayload();
			}

			trailerCache = trailer;
		}

		return trailerCache as NamedObjectTable;
	}

	internal EncryptedSettings GetRootReference()
	{
		return reader.GetEncryption();
	}

	internal void SetRootReference(EncryptedSettings a)
	{
		reader.SetEncryption(a);
	}

	/// <summary>
	/// Full resolution: references are read, cached and page-wrapped, and containers are resolved
	/// recursively.
	/// </summary>
	public PdfObject WriteObject(PdfObject a)
	{
		return WriteObjectInternal(a, true);
	}

	public PdfObject WriteObjectInternal(PdfObject a, bool c)
	{
		RevisionKey key = null;
		PdfObject result = a;
		IObjectContainer container;
		// A WrappedSource is unwrapped without caching or key tracking. Only a RevisionKey goes
		// through the cache and the reference stack.
		if (a is WrappedSource)
		{
			result = ((WrappedSource) a).Inner();
		}
		else if (a is RevisionKey)
		{
			key = (RevisionKey) a;
			// Pushed before reading, so hooks applied while this object or its nested containers
			// resolve get this object's number.
			referenceStack.Push(key);
			PdfObject resolved = GetCachedObject(key);
			if (resolved == null)
			{
				resolved = reader.ReadObject(a);
				// Page detection happens before caching, so the cache and objectIds hold the
				// PdfPage5 wrapper rather than the raw dictionary.
				resolved = WrapPageObject(resolved);
				CacheObject(key, resolved);
				PdfPage5 page = resolved as PdfPage5;
				if (page != null)
				{
					CachePage(key, page);
				}
			}

			if (resolved != null)
			{
				// Recorded even on a cache hit, so the resolved object always maps back to the key
				// it was reached through.
				objectIds[resolved] = key;
			}

			result = resolved;
		}

		container = result as IObjectContainer;
		if (GetContentWriter() != null && GetContentWriter().GetHasSignatureField())
		{
			IPdfWriteHook hook = result as IPdfWriteHook;
			ApplyWriteHook(hook);
		}

		// The non-short-circuit & still requires c to be true. Passing false only unwraps and
		// caches without resolving the container's contents. WrapPageObject uses this to avoid
		// deep recursion.
		if (container != null && !container.IsResolved() & c)
		{
			container.Resolve(this);
		}

		// The pop matches the push above and keeps the stack balanced across nested resolutions.
		if (a is RevisionKey)
		{
			referenceStack.Pop();
		}

		return result;
	}

	/// <summary>
	/// Same flow as WriteObjectInternal but without WrapPageObject, so an object first read here is
	/// cached as read rather than as a page. WrapPageObject uses it to read parent dictionaries.
	/// </summary>
	public PdfObject WriteObjectSimple(PdfObject a, bool c)
	{
		RevisionKey key = null;
		PdfObject result = a;
		IObjectContainer container;
		if (a is WrappedSource)
		{
			result = ((WrappedSource) a).Inner();
		}
		else if (a is RevisionKey)
		{
			key = (RevisionKey) a;
			referenceStack.Push(key);
			PdfObject resolved = GetCachedObject(key);
			if (resolved == null)
			{
				resolved = reader.ReadObject(a);
				CacheObject(key, resolved);
				PdfPage5 page = resolved as PdfPage5;
				if (page != null)
				{
					CachePage(key, page);
				}
			}

			if (resolved != null)
			{
				objectIds[resolved] = key;
			}

			result = resolved;
		}

		container = result as IObjectContainer;
		if (GetContentWriter() != null && GetContentWriter().GetHasSignatureField())
		{
			IPdfWriteHook hook = result as IPdfWriteHook;
			ApplyWriteHook(hook);
		}

		if (container != null && !container.IsResolved() & c)
		{
			container.Resolve(this);
		}

		if (a is RevisionKey)
		{
			referenceStack.Pop();
		}

		return result;
	}

	/// <summary>
	/// Unwraps only one WrappedSource layer. A RevisionKey is returned unchanged, not read.
	/// </summary>
	public static PdfObject ResolveIndirect(PdfObject a)
	{
		WrappedSource wrapped = a as WrappedSource;
		if (wrapped != null)
		{
			a = wrapped.Inner();
		}

		return a;
	}

	/// <summary>
	/// Returns the value of a real or integer object, and 0 for anything else, including null.
	/// </summary>
	public static double GetNumericValue(PdfObject a)
	{
		DoubleOperand real = a as DoubleOperand;
		if (real != null)
		{
			return real.GetScale();
		}

		FixedValue integer = a as FixedValue;
		if (integer != null)
		{
			return integer.Value();
		}

		return 0d;
	}

	private void ApplyWriteHook(IPdfWriteHook a)
	{
		// Runs only once per object: a hook already processed, or one reached outside any
		// reference, is left alone. The AcroForm must be a ContentSource here, or the cast yields
		// null.
		if (GetContentWriter().GetHasSignatureField() && a != null && !a.IsProcessed() && referenceStack.Count > 0)
		{
			EncryptedSettings settings = (GetContentWriter().GetAcroForm() as ContentSource).GetEditor();
			long number = (referenceStack.Peek() as RevisionKey).Number();
			a.ApplyOperation(settings, number);
		}
	}

	public byte[] SerializeObject(PdfObject a)
	{
		if (a == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}

		return reader.ReadObjectBytes(a);
	}

	public void RegisterEntry(long a, RevisionKey c)
	{
		if (c == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}

		// A later registration for the same object number replaces the earlier one. maxGeneration
		// only grows.
		entries[c.Number()] = new XrefEntry(a, c);
		maxGeneration = Math.Max(maxGeneration, c.Revision());
	}

	public void RegisterPackedEntry(IndexedStreamWriter a, RevisionKey c)
	{
		entries[c.Number()] = new XrefEntry(this, a, c);
		// For packed entries the third column holds a value bounded by the object stream writer's
		// count. Folding that count into maxGeneration keeps the column wide enough.
		maxGeneration = Math.Max(maxGeneration, a.GetCount());
	}

	public void RegisterEntryWithKind(long a, RevisionKey c, bool e)
	{
		if (c == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}

		entries[c.Number()] = new XrefEntry(a, c, e);
		maxGeneration = Math.Max(maxGeneration, c.Revision());
	}

	public void WriteDocument(CompressingWriter a)
	{
		if (a == null)
		{
			throw new Exception(StringResolver.Decode(-75901133));
		}

		// Captured before anything is written, so it is the offset of the xref data that the
		// closing startxref line points to.
		long startPosition = a.GetBaseStream().Position;
		// Object 0 is always registered as free with generation -1. Cast to ushort in
		// FormatXrefLine, that becomes 65535, and Math.Max leaves maxGeneration unchanged.
		RegisterEntryWithKind(0L, new RevisionKey(0L, -1), true);
		long previous = reader == null ? 0L : reader.GetLastXrefOffset();
		// After ResetWriter no previous offset is written, so the output does not chain to the old
		// xref.
		previous = isReset ? 0L : previous;
		if (IsStreamBased())
		{
			BufferedPayload xrefStream = BuildXrefStream(previous, startPosition);
			xrefStream.MarkUnencrypted();
			GetContentWriter().GetObjectRegistry().Write(xrefStream, a);
		}
		else
		{
			// Classic form: two decoded header strings, then the subsections and the trailer
			// dictionary.
			a.WriteString(StringResolver.Decode(-75618608));
			a.WriteString(StringResolver.Decode(-75751888));
			WriteXrefTable(a);
			WriteTrailer(a, GetObjectCount(), previous);
		}

		WriteStartXref(a, startPosition);
	}

	internal void CopyObjectId(PdfObject a, PdfObject c)
	{
		if (a == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}

		if (c == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}

		// The replacement takes over the original's key and cache slot, so later reads of that
		// reference return c. Objects without a key are ignored.
		RevisionKey key = objectIds[a] as RevisionKey;
		if (key != null)
		{
			objectIds[c] = key;
			CacheObject(key, c);
		}
	}

	internal void ForgetObject(PdfObject a)
	{
		if (a == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}

		// Only objects that have a key are removed. The entry in pageCache is not touched here.
		RevisionKey key = objectIds[a] as RevisionKey;
		if (key != null)
		{
			objectIds.Remove(a);
			objectCache.Remove(key);
		}
	}

	internal void ApplyContentWriter(Document2 a)
	{
		if (a == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}

		// Copies one trailer entry into the content writer's trailer when it exists. Otherwise
		// nothing changes.
		PdfObject c = GetTrailerDictionary().GetItem(StringResolver.Decode(-75576731));
		if (c == null)
		{
			return;
		}

		a.GetTrailer().AddNamedItem(StringResolver.Decode(-75576731), c);
	}

	internal void AppendToContent(PdfObject a)
	{
		if (a == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}

		GetContentWriter().AddObject(a);
	}

	internal RevisionKey GetObjectId(PdfObject a)
	{
		bool isNew;
		return GetOrAssignObjectId(a, out isNew);
	}

	internal RevisionKey GetOrAssignObjectId(PdfObject a, out bool c)
	{
		bool isNew = false;
		// Unwrapping first means a wrapper and its inner object share one id. An
		// IResourceProvider2 is keyed by its AsControl result.
		if (a is WrappedSource)
		{
			a = ((WrappedSource) a).Inner();
		}

		if (a is IResourceProvider2)
		{
			a = ((IResourceProvider2) a).AsControl();
		}

		RevisionKey key = objectIds[a] as RevisionKey;
		if (key == null)
		{
			// New ids always use generation 0 and the next number from AllocateObjectNumber.
			key = new RevisionKey((long) AllocateObjectNumber(), 0);
			objectIds[a] = key;
			isNew = true;
		}

		// After ResetWriter every caller is told the id is new, so all objects are treated as
		// needing to be written again.
		c = isNew || isReset;
		return key;
	}

	internal void ResetWriter()
	{
		// Drops two trailer entries and the count. GetObjectCount then recomputes from the trimmed
		// trailer, and numbering starts over with cleared ids.
		reader.GetTrailer().RemoveNamed(StringResolver.Decode(-75527534));
		reader.GetTrailer().RemoveNamed(StringResolver.Decode(-75618658));
		objectIds.Clear();
		objectCount = 0;
		isReset = true;
	}

	internal void FreezeWriter()
	{
		frozen = true;
	}

	internal bool IsLinearized()
	{
		return reader.IsLinearized();
	}

	private PdfObject WrapPageObject(PdfObject a)
	{
		// Returns a unchanged unless it is a dictionary that passes one of the two tests below.
		// Page objects that are already wrapped are never wrapped twice.
		if (a is PdfPage5)
		{
			return a;
		}

		NamedObjectTable dictionary = a as NamedObjectTable;
		if (dictionary == null)
		{
			return a;
		}

		if (dictionary.ContainsName(StringResolver.Decode(-75527449)))
		{
			PdfObject typeObject = dictionary.GetItem(StringResolver.Decode(-75527449));
			// The type entry is resolved without resolving containers, so classification reads
			// only what it needs.
			ObjectUri type = WriteObjectInternal(typeObject, false) as ObjectUri;
			// Wraps only when the type matches one decoded name and a second decoded key is
			// absent. Every other typed dictionary is returned as read.
			if (type == null || type.GetPath() != StringResolver.Decode(-75619295) || dictionary.ContainsName(StringResolver.Decode(-75619268)))
			{
				return a;
			}

			PdfObject value = dictionary.GetItem(StringResolver.Decode(-75623370));
			if (value == null)
			{
				// The required entry may come from an ancestor; FindInheritedValue walks the
				// parent chain for it.
				value = FindInheritedValue(dictionary, StringResolver.Decode(-75623370));
			}

			// Only a reference needs reading. The `!(value is PdfArray)` test is implied by `value
			// is RevisionKey`.
			if (value != null && !(value is PdfArray) && value is RevisionKey)
			{
				value = WriteObjectInternal(value, false);
			}

			if (value != null)
			{
				a = new PdfPage5(GetContentWriter(), this, dictionary);
			}
		}
		else if (dictionary.ContainsName(StringResolver.Decode(-75609455)))
		{
			// Untyped dictionaries are judged by their parent: it must carry two decoded keys that
			// this dictionary lacks one of.
			PdfObject parent = dictionary.GetItem(StringResolver.Decode(-75609455));
			if (parent != null)
			{
				parent = WriteObjectSimple(parent, false);
				if (parent != null)
				{
					NamedObjectTable parentDictionary = parent as NamedObjectTable;
					if (parentDictionary != null && parentDictionary.ContainsName(StringResolver.Decode(-75619268)) && parentDictionary.ContainsName(StringResolver.Decode(-75619106)) && !dictionary.ContainsName(StringResolver.Decode(-75619268)))
					{
						PdfObject value = dictionary.GetItem(StringResolver.Decode(-75623370));
						if (value == null)
						{
							value = FindInheritedValue(dictionary, StringResolver.Decode(-75623370));
						}

						if (value != null && !(value is PdfArray) && value is RevisionKey)
						{
							value = WriteObjectInternal(value, false);
						}

						if (value != null)
						{
							a = new PdfPage5(GetContentWriter(), this, dictionary);
						}
					}
				}
			}
		}

		return a;
	}

	/// <summary>
	/// Starts from a's parent, not from a itself. It climbs parent links until an ancestor holds
	/// key c and returns that entry fully resolved. It returns null when a parent does not resolve
	/// to a dictionary, or when the chain ends without a match, because the last lookup returned
	/// null.
	/// </summary>
	private PdfObject FindInheritedValue(NamedObjectTable a, string c)
	{
		PdfObject value = null;
		bool found = false;
		NamedObjectTable current = a;
		while (!found)
		{
			value = current.GetItem(StringResolver.Decode(-75609455));
			if (value == null)
			{
				break;
			}

			current = WriteObjectInternal(value, false) as NamedObjectTable;
			if (current == null)
			{
				return null;
			}

			if (current.ContainsName(c))
			{
				found = true;
				value = WriteObject(current.GetItem(c));
			}
		}

		return value;
	}

	private BufferedPayload BuildXrefStream(long a, long c)
	{
		BufferedPayload xrefStream;
		if (reader == null)
		{
			// With no reader, the trailer cache is reused as the xref stream, so
			// GetOrCreateTrailerCache must have run before this.
			xrefStream = trailerCache as BufferedPayload;
		}
		else
		{
			xrefStream = new BufferedPayload();
		}

		PdfArray index = new PdfArray();
		// The stream gets its id and its own entry at offset c before widths and ranges are
		// computed. Allocating the id may raise the count, and the new entry must fall inside the
		// ranges written below.
		RevisionKey key = GetObjectId(xrefStream);
		RegisterEntry(c, key);
		long start = 0L;
		long count = 0L;
		int[] widths = new int[3]
		          {1, 8, 1};
		widths[1] = Math.Max(GetByteWidth((ulong) c), GetByteWidth((ulong) GetObjectCount()));
		widths[2] = GetByteWidth((ulong) maxGeneration);
		using (MemoryStream buffer = new MemoryStream(100))
		{
			using (BinaryWriter writer = new BinaryWriter(buffer))
			{
				// Each contiguous run becomes a pair in the index array plus its rows. Entries at
				// 0–2 and 5–6 give index [0 3 5 2].
				while ((count = FindNextRange(ref start)) > 0L)
				{
					index.AddItem(new FixedValue(start));
					index.AddItem(new FixedValue(count));
					WriteXrefStreamEntries(writer, start, count, widths);
					start += count;
				}

				writer.Flush();
				xrefStream.LoadBytes(buffer.ToArray());
			}
		}

		xrefStream.SetItem(StringResolver.Decode(-75618360), index);
		xrefStream.SetItem(StringResolver.Decode(-75527534), new FixedValue((long) GetObjectCount()));
		// The link to the previous xref is set only when there is one. Zero means a first or reset
		// write.
		if (a != 0L)
		{
			xrefStream.SetItem(StringResolver.Decode(-75618658), new FixedValue(a));
		}

		xrefStream.SetItem(StringResolver.Decode(-75527449), new ObjectUri(StringResolver.Decode(-75618869)));
		xrefStream.SetItem(StringResolver.Decode(-75685414), new PdfArray(widths));
		if (reader != null)
		{
			// Every other entry from the reader's trailer is carried over unless already set here
			// or matching one excluded decoded name.
			foreach (FormEntry entry in reader.GetTrailer())
			{
				ObjectUri name = entry.GetKey();
				if (!xrefStream.ContainsKey(name) && name.GetPath() != StringResolver.Decode(-75600998))
				{
					((NamedObjectTable) xrefStream)[name] = entry.GetValue();
				}
			}
		}

		PrepareIds(xrefStream);
		return xrefStream;
	}

	/// <summary>
	/// Picks the smallest width from {1, 2, 3, 4, 8} with strict comparisons. For example, 254
	/// gives 1, 255 gives 2, 70000 gives 3, and anything from 4294967295 up gives 8.
	/// </summary>
	private int GetByteWidth(ulong a)
	{
		int width = 0;
		if (a < 4294967295ul)
		{
			if (a < 65535ul)
			{
				if (a < 255ul)
				{
					width = 1;
				}
				else
				{
					width = 2;
				}
			}
			else if (a < 16777215ul)
			{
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

	private void WriteXrefStreamEntries(BinaryWriter a, long c, long e, int[] i)
	{
		// Each row is the state byte followed by two big-endian fields. Which values fill them
		// depends on the state, and any other state throws.
		for (long number = c; number < c + e; number++)
		{
			XrefEntry entry = entries[number] as XrefEntry;
			a.Write((byte) entry.State);
			switch (entry.State)
			{
				case CrossReferenceReader.EntryState.Free:
					WriteBigEndian(a, entry.GetObjectNumber(), i[1]);
					WriteBigEndian(a, entry.Generation, i[2]);
					break;
				case CrossReferenceReader.EntryState.Normal:
					WriteBigEndian(a, entry.GetOffset(), i[1]);
					WriteBigEndian(a, entry.Generation, i[2]);
					break;
				case CrossReferenceReader.EntryState.Packed:
					WriteBigEndian(a, entry.GetObjectNumber(), i[1]);
					WriteBigEndian(a, entry.GetOffset(), i[2]);
					break;
				default:
					throw new Exception(StringResolver.Decode(-75598509));
			}
		}
	}

	/// <summary>
	/// Writes the low e bytes of c, most significant first. For c = 0x1234 and e = 3, that gives
	/// 0x00, 0x12, 0x34.
	/// </summary>
	private void WriteBigEndian(BinaryWriter a, long c, int e)
	{
		for (int i = e - 1; i >= 0; i--)
		{
			byte p = (byte) (c >> (i << 3));
			a.Write(p);
		}
	}

	private PdfObject GetCachedObject(RevisionKey a)
	{
		return objectCache[a] as PdfObject;
	}

	internal PdfPage5 GetLazyReference(RevisionKey a)
	{
		return pageCache[a] as PdfPage5;
	}

	private void CacheObject(RevisionKey a, PdfObject c)
	{
		objectCache[a] = c;
	}

	private void CachePage(RevisionKey a, PdfPage5 c)
	{
		pageCache[a] = c;
	}

	private NamedObjectTable GetRootDictionary()
	{
		// Fails unless the trailer holds the decoded root entry directly as a dictionary. A
		// reference there is not resolved.
		PdfObject root = GetTrailerDictionary().GetItem(StringResolver.Decode(-75619008));
		if (root == null)
		{
			throw new Exception(StringResolver.Decode(-75892597));
		}

		NamedObjectTable dictionary = root as NamedObjectTable;
		if (dictionary == null)
		{
			throw new Exception(StringResolver.Decode(-75892597));
		}

		return dictionary;
	}

	private void WriteXrefTable(CompressingWriter a)
	{
		if (a == null)
		{
			throw new Exception(StringResolver.Decode(-75901133));
		}

		long start = 0L;
		long count = 0L;
		// Repeats until FindNextRange returns 0. The final empty call writes nothing because
		// WriteXrefSection returns early.
		do
		{
			count = FindNextRange(ref start);
			WriteXrefSection(a, start, count);
			start += count;
		} while (count != 0L);
	}

	/// <summary>
	/// Moves a forward past missing numbers to the next registered one, then counts the unbroken
	/// run from there, stopping at the object count. With entries at 0–2 and 5–6 and a count of 7,
	/// it returns 3 with a = 0, then 2 with a = 5.
	/// </summary>
	private long FindNextRange(ref long a)
	{
		long count = 0L;
		long number;
		int total = GetObjectCount();
		if (a >= total)
		{
			return count;
		}

		for (number = a; number < total; number++)
		{
			if (entries[number] != null)
			{
				break;
			}
		}

		a = number;
		for (; number < total; number++)
		{
			if (entries[number] == null)
			{
				break;
			}

			count++;
		}

		return count;
	}

	private void WriteXrefSection(CompressingWriter a, long c, long e)
	{
		if (a == null)
		{
			throw new Exception(StringResolver.Decode(-75901133));
		}

		if (e <= 0L || c >= GetObjectCount())
		{
			return;
		}

		// Subsection header with the first number and the length, followed by one line for each
		// entry in the run.
		a.WriteString(string.Format(StringResolver.Decode(-75622044), c, e, StringResolver.Decode(-75751888)));
		long number = c;
		while (number < c + e)
		{
			XrefEntry entry = entries[number] as XrefEntry;
			string line = FormatXrefLine(entry.GetOffset(), entry.Generation, entry.State == CrossReferenceReader.EntryState.Free);
			a.WriteString(line);
			number++;
		}
	}

	/// <summary>
	/// Offset and generation are each formatted with a fixed decoded pattern. The generation is
	/// cast to ushort, so -1 becomes 65535, then the free or in-use marker and the line ending
	/// follow.
	/// </summary>
	internal static string FormatXrefLine(long a, long c, bool e)
	{
		System.Text.StringBuilder line = new System.Text.StringBuilder();
		line.Append(a.ToString(StringResolver.Decode(-75618970)));
		ushort generation = (ushort) c;
		line.Append(generation.ToString(StringResolver.Decode(-75618956)));
		line.Append(e ? StringResolver.Decode(-75684961) : StringResolver.Decode(-75682949));
		line.Append(StringResolver.Decode(-75751888));
		return line.ToString();
	}

	private void WriteTrailer(CompressingWriter a, long c, long e)
	{
		if (a == null)
		{
			throw new Exception(StringResolver.Decode(-75901133));
		}

		a.WriteString(StringResolver.Decode(-75619044));
		NamedObjectTable trailer = GetOrCreateTrailerCache();
		// The previous-xref entry is written only when a previous offset exists.
		if (e != 0L)
		{
			trailer.SetNamed(StringResolver.Decode(-75618658), new FixedValue(e));
		}

		PrepareIds(trailer);
		// Uses the field rather than parameter c. By now GetObjectCount has loaded it, so both
		// agree.
		trailer.SetNamed(StringResolver.Decode(-75527534), new FixedValue((long) objectCount));
		// The cached trailer is wrapped in a new NamedObjectTable, and only that wrapper is
		// written.
		trailer = new NamedObjectTable(trailer);
		trailer.WriteTo(a);
	}

	private void PrepareIds(NamedObjectTable a)
	{
		// If the id entry resolves to an array, each element is forced to ASCII and excluded from
		// encryption. The element loop assumes every item is a TextString.
		PdfArray ids = WriteObject(a.GetItem(StringResolver.Decode(-75526030))) as PdfArray;
		if (ids == null)
		{
			return;
		}

		foreach (TextString id in ids)
		{
			id.SetEncoding(TextString.TextEncoding.ASCII);
			id.ResetValue();
			id.SetEncryptable(false);
		}
	}

	private void WriteStartXref(CompressingWriter a, long c)
	{
		if (a == null)
		{
			throw new Exception(StringResolver.Decode(-75901133));
		}

		// The start position recorded in WriteDocument is written between two decoded marker
		// strings, each on its own line.
		a.WriteString(StringResolver.Decode(-75619013));
		a.WriteString(c.ToString() + StringResolver.Decode(-75751888));
		a.WriteString(StringResolver.Decode(-75619633));
	}

	public void Dispose()
	{
		// Disposing twice is harmless. Afterwards most methods would hit the nulled fields, so the
		// writer must not be reused.
		if (!disposed)
		{
			stream = null;
			if (entries != null)
			{
				entries.Clear();
				entries = null;
			}

			if (objectCache != null)
			{
				objectCache.Clear();
				objectCache = null;
			}

			if (objectIds != null)
			{
				objectIds.Clear();
				objectIds = null;
			}

			reader = null;
			trailerDictionary = null;
			trailerCache = null;
			contentWriter = null;
			disposed = true;
		}
	}

	public sealed partial class XrefEntry
	{
		/// <summary>
		/// One row of the cross-reference data: an in-use offset, a free slot, or an object packed
		/// in an object stream.
		/// </summary>
		private long objectNumber;
		public int Generation;
		private long offset;
		private IndexedStreamWriter objectStream;
		public CrossReferenceReader.EntryState State;
		private PdfWriter writer;

		public XrefEntry(long a, RevisionKey c)
		{
			if (c == null)
			{
				throw new Exception(StringResolver.Decode(-75901179));
			}

			offset = a;
			Generation = c.Revision();
			objectNumber = c.Number();
			State = CrossReferenceReader.EntryState.Normal;
		}

		/// <summary>
		/// Same as the two-argument form but marks the entry free when e is true. WriteDocument
		/// uses it for object 0.
		/// </summary>
		public XrefEntry(long a, RevisionKey c, bool e) : this(a, c)
		{
			if (c == null)
			{
				throw new Exception(StringResolver.Decode(-75901179));
			}

			State = e ? CrossReferenceReader.EntryState.Free : CrossReferenceReader.EntryState.Normal;
		}

		public XrefEntry(PdfWriter a, IndexedStreamWriter c, RevisionKey e)
		{
			writer = a;
			objectStream = c;
			// Packed entries keep the key's number in offset, and Generation stays 0. The object
			// stream writer is kept for later reads of the entry.
			offset = e.Number();
			State = CrossReferenceReader.EntryState.Packed;
		}
	}
}
