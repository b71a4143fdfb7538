/*
 * Combines PDF documents and writes them out. The static Combine overloads open each source from a
 * path, stream or byte array, or take an existing PdfDocument3, and pass it to Append. Append
 * copies every page through AppendPages, then merges the structure tree, the name dictionary and
 * the page labels into this catalog. AppendPages relies on the abstract ImportPage and
 * ImportFields, and records each source page's new page in the source writer's object cache, which
 * later steps read to repoint widgets, outline entries, named destinations and reference arrays.
 * The writer and catalog must be set before any import, and Dispose2 releases them again.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Web;

/// <summary>
/// Base class for documents that can append pages of other documents and be saved.
/// </summary>
public abstract class Document3
{
	#region Private Members
	private ObjectList3 objectList;
	private EncryptionSettings encryption;
	private IKey key;
	private AnnotationObject catalog;
	private DocumentWriter2 writer;
	private DocumentSettings2 documentSettings;
	private DocumentWriterOptions writerOptions;
	private List<IDisposable> disposables;
	/// <summary>
	/// When true, imported objects are duplicated into this document's writer through CreateCopy or
	/// __n4a4bbe736eb102be06612eda, and when false the source objects are shared. Append switches
	/// it on, and Combine and Dispose2 read it to decide how the source and writer are released.
	/// </summary>
	private bool copyObjects;
	private FolderViewState viewState;
	internal int tokenCount;
	internal int tokenIndex;
	internal int depthLimit;
	internal int pageCount;
	internal int lastIndex;
	internal bool isDirty;
	internal bool importStarted;
	/// <summary>
	/// AppendPages sets this from the new page's GetNestingDepth when copying. CollectPageFields
	/// stops scanning once it has collected this many fields, and zero means no cap. Nothing resets
	/// it between pages, so one page's value can apply to the next.
	/// </summary>
	private int expectedFieldCount;
	/// <summary>
	/// CollectPageFields sets this when it repoints a TextFieldWidget's child widget to the new
	/// page. AppendPages then registers the page in the contents store even though no field was
	/// collected, and clears the flag.
	/// </summary>
	private bool fieldsRelinked;
	internal bool isLoading;
	/// <summary>
	/// Append sets this before calling AppendPages so that AppendPages skips building its own
	/// structure tree and leaves that to MergeStructureTree. Append clears it again once
	/// AppendPages returns, so later direct AppendPages calls still run that step.
	/// </summary>
	private bool isAppending;
	private LayerCollection layers;
	internal ItemChangedHandler itemChangedHandler;
	/// <summary>
	/// Page total used in progress events. It is fetched lazily from GetPdfaValidationCount
	/// whenever it is still zero.
	/// </summary>
	private int totalPages;
	internal int maxLevel;
	private Dictionary<string, PdfObject2> objectMap;
	private StateChangedHandler stateChangedHandler;
	internal ObjectArray2 inputs = new ObjectArray2();
	/// <summary>
	/// Starts at -1 so that the first RaisePageProgress call on a PdfDocument2 reports page 1.
	/// </summary>
	private int pageIndex = -1;
	/// <summary>
	/// Named destinations built by CopyOutlines or CollectNamedItems during one AppendPages call.
	/// The list is cleared before each fill and then added to the target's named item collection.
	/// </summary>
	private List<NamedElement3> newNamedItems = new List<NamedElement3>();
	private Dictionary<string, int> nameCounts = new Dictionary<string, int>();
	private CompressionLevel2 compressionLevel = CompressionLevel2.Normal;
	internal ObjectArray2 styleRefs = new ObjectArray2();
	internal ObjectArray2 rowRefs = new ObjectArray2();
	internal ObjectArray2 columnRefs = new ObjectArray2();
	internal ObjectArray2 sheetRefs = new ObjectArray2();
	internal ObjectArray2 nameRefs = new ObjectArray2();
	internal ObjectArray2 formulaRefs = new ObjectArray2();
	/// <summary>
	/// Starts at -1 so that the first PdfDocument3 progress event carries 0 as its running counter.
	/// </summary>
	private int progressIndex = -1;
	/// <summary>
	/// Fields repointed by CollectPageFields, keyed by name, so a field whose widgets sit on
	/// several pages is collected only once. Dispose2 clears it.
	/// </summary>
	private Dictionary<string, PropertyNode> relinkedFields = new Dictionary<string, PropertyNode>();
	/// <summary>
	/// Names of fields already collected for import into this document. CollectPageFields checks it
	/// before adding a relinked field again.
	/// </summary>
	private List<string> importedFieldNames = new List<string>();
	#endregion

	#region Abstract Members
	public abstract TreeItemCollection GetPageLabels();
	internal abstract bool HasChanges();
	internal abstract bool GetIsOpen();
	internal abstract void SetIsOpen(bool value);
	public abstract int GetPdfaValidationCount();
	public abstract void Save(Stream stream);
	internal abstract ScriptSession GetContentsStore();
	/// <summary>
	/// AppendPages calls this with the fields CollectPageFields matched to one source page, after
	/// every page in the range has been imported.
	/// </summary>
	internal abstract void ImportFields(PdfDocument3 source, DocumentCanvas page, List<PropertyNode> fields);
	/// <summary>
	/// Must return the new page in this document. It may add arrays to the list, and
	/// RelinkReferences later repoints their first element to the mapped page.
	/// </summary>
	internal abstract DocumentCanvas ImportPage(PdfDocument3 source, DocumentCanvas page, List<ObjectArray2> arrays);
	#endregion

	#region Constructor
	/// <summary>
	/// Creates a new instance of the Document3 class.
	/// </summary>
	protected Document3()
	{
	}

	internal static object syncRoot = new object();
	#endregion

	#region Events
	/// <summary>
	/// Adds a handler without a lock. The loop reads the current chain, combines it with value, and
	/// stores the result only if no other thread replaced the field in between; otherwise it
	/// retries with the fresh chain.
	/// </summary>
	internal void AddStateChangedHandler(StateChangedHandler value)
	{
		StateChangedHandler prevHandler;
		do
		{
			prevHandler = stateChangedHandler;
			StateChangedHandler newHandler = (StateChangedHandler)Delegate.Combine(prevHandler, value);
			if (prevHandler == System.Threading.Interlocked.CompareExchange<StateChangedHandler>(ref stateChangedHandler, newHandler, prevHandler))
				break;
		}
		while (true);
	}

	/// <summary>
	/// Same compare-and-swap retry as AddStateChangedHandler. Removing a handler that is not in the
	/// chain leaves the chain unchanged.
	/// </summary>
	internal void RemoveStateChangedHandler(StateChangedHandler value)
	{
		StateChangedHandler prevHandler;
		do
		{
			prevHandler = stateChangedHandler;
			StateChangedHandler newHandler = (StateChangedHandler)Delegate.Remove(prevHandler, value);
			if (prevHandler == System.Threading.Interlocked.CompareExchange<StateChangedHandler>(ref stateChangedHandler, newHandler, prevHandler))
				break;
		}
		while (true);
	}

	/// <summary>
	/// Adds a handler that is called for every page that is processed.
	/// </summary>
	public void AddItemChangedHandler(ItemChangedHandler value)
	{
		itemChangedHandler = Delegate.Combine(itemChangedHandler, value) as ItemChangedHandler;
		if (itemChangedHandler != null)
		{
			// Turning tracking on affects only a PdfDocument2; EnableTracking returns at once for
			// other types.
			EnableTracking();
		}
	}

	/// <summary>
	/// Removes a handler that is called for every page that is processed.
	/// </summary>
	public void RemoveItemChangedHandler(ItemChangedHandler value)
	{
		itemChangedHandler = Delegate.Remove(itemChangedHandler, value) as ItemChangedHandler;
		if (itemChangedHandler == null)
		{
			// Tracking is turned off again only when the last handler is removed.
			DisableTracking();
		}
	}
	#endregion

	#region Properties
	public EncryptionSettings GetEncryption()
	{
		// Created on first use, so callers never get null.
		if (encryption == null)
		{
			encryption = new EncryptionSettings();
		}
		return encryption;
	}

	internal Dictionary<string, int> GetNameCounts()
	{
		if (nameCounts == null)
		{
			nameCounts = new Dictionary<string, int>();
		}
		return nameCounts;
	}

	/// <summary>
	/// Demands unrestricted SecurityPermission. A SecurityException means partial trust and gives
	/// false. The HttpResponse Save overload uses this to decide whether to flush before ending the
	/// response.
	/// </summary>
	internal static bool HasFullTrust()
	{
		bool result = false;
		System.Security.Permissions.SecurityPermission sp = new System.Security.Permissions.SecurityPermission(System.Security.Permissions.PermissionState.Unrestricted);
		try
		{
			sp.Demand();
			result = true;
		}
		catch (System.Security.SecurityException)
		{
		}
		return result;
	}

	public virtual DocumentSettings2 GetDocumentSettings()
	{
		// On first use the settings are built from the catalog and also stored as a reference in
		// the writer's root dictionary under a decoded key, so they are written out with the
		// document. Catalog and writer must already be set.
		if (documentSettings == null)
		{
			documentSettings = new DocumentSettings2(GetCatalog());
			GetWriter().GetRootDictionary()[StringResolver.Decode(-75619286)] = (PdfObject2)new ValueReference((ISource)documentSettings);
		}
		return documentSettings;
	}

	public SettingsPanel GetSettingsPanel()
	{
		Document3 which = this;
		{
			// Attaches a new SettingsPanel as the catalog's action only when none exists. Without
			// a catalog this throws NullReferenceException.
			if ((which.catalog.GetAction() == null))
			{
				which = this;
				which.catalog.SetAction(new SettingsPanel(which.catalog));
			}
		}
		return catalog.GetAction();
	}

	public void SetSettingsPanel(SettingsPanel value)
	{
		// A null panel is rejected, so the catalog's action can be replaced but not cleared here.
		if (value == null)
			throw new ArgumentNullException(StringResolver.Decode(-75592296));
		var which = this;
		which.catalog.SetAction(value);
	}

	public CompressionLevel2 GetCompressionLevel()
	{
		return compressionLevel;
	}

	public void SetCompressionLevel(CompressionLevel2 value)
	{
		compressionLevel = value;
	}

	public DocumentWriterOptions GetWriterOptions()
	{
		// Created lazily and wired to OnWriterOptionsChanged. An instance given to
		// SetWriterOptions gets no handler from this class.
		if (writerOptions == null)
		{
			writerOptions = new DocumentWriterOptions();
			writerOptions.AddChangedHandler(new System.EventHandler(this.OnWriterOptionsChanged));
		}
		return writerOptions;
	}

	public void SetWriterOptions(DocumentWriterOptions value)
	{
		writerOptions = value;
	}

	public FolderViewState GetViewState()
	{
		return viewState;
	}

	public void SetViewState(FolderViewState value)
	{
		viewState = value;
		// The state is pushed to the catalog through SetBorder at once, so the catalog must be
		// set.
		catalog.SetBorder(viewState);
	}

	private void OnWriterOptionsChanged(System.Object sender, System.EventArgs e)
	{
		// When the options report a change, the catalog makes sure its shared cache exists.
		// Dispose2 later clears AnnotationObject.sharedCache.
		if (writerOptions.IsModified())
			GetCatalog().EnsureSharedCache();
	}

	internal ObjectList3 GetObjectList()
	{
		return objectList;
	}

	internal IKey GetKey()
	{
		return key;
	}

	internal void SetKey(IKey value)
	{
		key = value;
	}

	public DocumentWriter2 GetWriter()
	{
		return writer;
	}

	public AnnotationObject GetCatalog()
	{
		return catalog;
	}

	internal List<IDisposable> GetDisposables()
	{
		// Created on first use. AddDisposable fills the list and Dispose2 disposes its items.
		if (disposables == null)
		{
			disposables = new List<IDisposable>();
		}
		return disposables;
	}

	/// <summary>
	/// Indicates whether objects of appended documents are copied.
	/// </summary>
	public bool GetCopyObjects()
	{
		return copyObjects;
	}

	public void SetCopyObjects(bool value)
	{
		copyObjects = value;
	}

	public LayerCollection GetLayers()
	{
		if (layers == null)
		{
			// Created on first use with this document as owner.
			layers = new LayerCollection(this);
		}
		return layers;
	}

	internal Dictionary<string, PdfObject2> GetObjectMap()
	{
		if (objectMap == null)
		{
			objectMap = new Dictionary<string, PdfObject2>();
		}
		return objectMap;
	}
	#endregion

	#region Static members
	/// <summary>
	/// Appends the given files, streams, byte arrays or documents to the target document.
	/// </summary>
	public static Document3 Combine(Document3 target, FlagBox options, object[] sources)
	{
		// A null target produces a new PdfDocument2, so callers must use the returned document.
		if (target == null)
		{
			target = new PdfDocument2(true);
		}
		// When the target's resource registry reports nhp() above zero, the pending signature flag
		// is set before the first append. It is set again after the loop for every PdfDocument2
		// target.
		if (target is PdfDocument2 && (target as PdfDocument2).GetResourceRegistry().nhp() > 0)
		{
			(target as PdfDocument2).SetPendingSignature(true);
		}
		int count = sources.Length;
		for (int i = 0; i < count; i++)
		{
			object item = sources[i];
			// Each item is tried as a path, a stream, a byte array, then an existing PdfDocument3.
			// Only documents opened from the first three kinds count as owned.
			string path = item as string;
			Stream stream = item as Stream;
			byte[] bytes = item as byte[];
			PdfDocument3 document = item as PdfDocument3;
			bool owned = true;
			if (path != null)
			{
				document = new PdfDocument3(path);
			}
			else if (stream != null)
			{
				document = new PdfDocument3(stream);
			}
			else if (bytes != null)
			{
				document = new PdfDocument3(bytes);
			}
			else if (document != null)
			{
				owned = false;
			}
			else
			{
				// Items of any other type end here. A null item also lands here and fails with
				// NullReferenceException on item.GetType().
				throw new ArgumentException(StringResolver.Decode(-75593153) + item.GetType()?.ToString());
			}
			// The options' enabled flag goes to advv and the target to advu before the pages are
			// appended.
			document.advv(options.GetEnabled());
			document.advu(target);
			try
			{
				target.Append(document);
			}
			catch
			{
				if (owned)
				{
					document.Dispose2(true);
				}
				throw;
			}
			// When the source's AcroForm uses settings, or the source reports advu(), the target's
			// page contents are marked for refresh and flagged with errors.
			if (target is PdfDocument2 && (target as PdfDocument2).GetPageContents() != null && document.GetAcroForm() != null)
			{
				if (document.GetAcroForm().GetUseSettings())
				{
					(target as PdfDocument2).GetPageContents().SetShouldRefresh(true);
					(target as PdfDocument2).GetPageContents().SetHasErrors(true);
				}
				else if (document.advu())
				{
					(target as PdfDocument2).GetPageContents().SetShouldRefresh(true);
					(target as PdfDocument2).GetPageContents().SetHasErrors(true);
				}
			}
			// Append switches CopyObjects on, so after Append this test passes for every document
			// opened here, and each one is disposed right after its pages are taken. Documents
			// passed in by the caller are left open.
			if (owned && target.GetCopyObjects())
			{
				document.Dispose2(true);
			}
		}
		if (target is PdfDocument2)
		{
			(target as PdfDocument2).SetPendingSignature(true);
		}
		return target;
	}

	public static Document3 Combine(Document3 target, object[] sources)
	{
		// A default FlagBox supplies the options.
		FlagBox options = new FlagBox();
		return Combine(target, options, sources);
	}

	/// <summary>
	/// Creates a new document from the given files.
	/// </summary>
	public static PdfDocument2 Combine(string[] files, FlagBox options)
	{
		if (files == null)
		{
			// A null array is rejected before anything is created. A null entry is only found when
			// the loop reaches it, so earlier files are already appended by then.
			throw new ArgumentNullException(StringResolver.Decode(-75592739));
		}
		PdfDocument2 result = new PdfDocument2(true);
		// Copying is switched on before the first append, so each source can be disposed as soon
		// as its pages are appended.
		result.SetCopyObjects(true);
		if (result != null)
		{
			if (result.GetResourceRegistry().nhp() > 0)
			{
				result.SetPendingSignature(true);
			}
		}
		PdfDocument3 document;
		bool hasForms = false;
		foreach (string file in files)
		{
			if (file == null)
			{
				throw new ArgumentNullException(StringResolver.Decode(-75592728));
			}
			document = new PdfDocument3(file);
			// hasForms records whether any file reports advu() or has an AcroForm that uses
			// settings. The error flag is set at once, and the refresh flag once after all files.
			if (document.advu())
			{
				hasForms = true;
				result.GetPageContents().SetHasErrors(true);
			}
			else if (document.GetAcroForm() != null && document.GetAcroForm().GetUseSettings())
			{
				hasForms = true;
				result.GetPageContents().SetHasErrors(true);
			}
			document.advv(options.GetEnabled());
			document.advu((Document3)result);
			try
			{
				result.Append(document);
			}
			catch
			{
				document.Dispose2(true);
				throw;
			}
			// The source is disposed right after its pages are appended.
			document.Dispose2(true);
		}
		if (result != null && result.GetPageContents() != null)
		{
			if (hasForms)
			{
				result.GetPageContents().SetShouldRefresh(true);
			}
		}
		if (result != null)
		{
			result.SetPendingSignature(true);
		}
		return result;
	}

	public static PdfDocument2 Combine(string[] files)
	{
		FlagBox options = new FlagBox();
		return Combine(files, options);
	}

	public static Document3 Combine(Document3 target, PdfDocument3 source)
	{
		// Unlike the other overloads, this one calls neither advv nor advu(target) on the source
		// before appending it.
		if (source == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75592729));
		}
		if (target == null)
		{
			target = new PdfDocument2(true);
		}
		target.Append(source);
		// Here the pending signature check comes after Append instead of before it.
		if (target is PdfDocument2 && (target as PdfDocument2).GetResourceRegistry().nhp() > 0)
		{
			(target as PdfDocument2).SetPendingSignature(true);
		}
		if (target is PdfDocument2 && (target as PdfDocument2).GetPageContents() != null)
		{
			if (source.advu())
			{
				(target as PdfDocument2).GetPageContents().SetShouldRefresh(true);
				(target as PdfDocument2).GetPageContents().SetHasErrors(true);
			}
			else if (source.GetAcroForm() != null && source.GetAcroForm().GetUseSettings())
			{
				(target as PdfDocument2).GetPageContents().SetShouldRefresh(true);
				(target as PdfDocument2).GetPageContents().SetHasErrors(true);
			}
		}
		if (target is PdfDocument2)
		{
			(target as PdfDocument2).SetPendingSignature(true);
		}
		return target;
	}
	#endregion

	#region Public Methods
	public void AddDisposable(IDisposable value)
	{
		// Null values are ignored, so Dispose2 never sees a null entry from this method.
		if (value != null)
		{
			GetDisposables().Add(value);
		}
	}

	/// <summary>
	/// Saves the document to the specified file.
	/// </summary>
	public void Save(string fileName)
	{
		if (fileName == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75759035));
		}
		if (fileName.Length == 0)
		{
			throw new ArgumentException(StringResolver.Decode(-75577700));
		}
		// A relative name resolves against the process's current directory, and any missing parent
		// directories are created.
		string fullPath = Path.GetFullPath(fileName);
		string directory = Path.GetDirectoryName(fullPath);
		if (!Directory.Exists(directory))
		{
			Directory.CreateDirectory(directory);
		}
		// An existing read-only file is rejected with ArgumentException before anything is
		// written.
		if (File.Exists(fullPath) && (File.GetAttributes(fullPath) & FileAttributes.ReadOnly) != 0)
		{
			throw new ArgumentException(StringResolver.Decode(-75592718) + fullPath);
		}
		// When this is a PdfDocument3 whose adun value resolves to the same full path, WriteOutput
		// does the save and no FileStream is opened. The comparison uses string.Equals, which is
		// ordinal and case-sensitive.
		if (this is PdfDocument3 && (this as PdfDocument3).adun != null)
		{
			if (Path.GetFullPath((this as PdfDocument3).adun).Equals(fullPath))
			{
				(this as PdfDocument3).WriteOutput();
				return;
			}
			// FileMode.Create truncates an existing file, and FileShare.Read lets other readers
			// open it while the abstract Save(Stream) writes.
			using (FileStream stream = new FileStream(fileName, FileMode.Create, FileAccess.ReadWrite, FileShare.Read))
			{
				Save(stream);
			}
		}
		else
		{
			using (FileStream stream = new FileStream(fileName, FileMode.Create, FileAccess.ReadWrite, FileShare.Read))
			{
				Save(stream);
			}
		}
	}

	/// <summary>
	/// Writes the document to the web response and ends the response.
	/// </summary>
	public void Save(string fileName, HttpResponse response, RenderOptions2 mode)
	{
		if (fileName == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75592776));
		}
		if (response == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75592777));
		}
		// Clears any buffered content, sets Expires to 0, and buffers the output so that headers
		// can still be added below.
		response.ClearContent();
		response.Expires = 0;
		response.Buffer = true;
		string header = StringResolver.Decode(-75592894);
		// Open and Save each build the header value from a decoded prefix and the file name, and
		// Save also appends a decoded suffix. Any other mode adds no such header.
		if (mode == RenderOptions2.Open)
		{
			response.AddHeader(header, StringResolver.Decode(-75592856) + fileName);
		}
		else if (mode == RenderOptions2.Save)
		{
			response.AddHeader(header, StringResolver.Decode(-75592848) + fileName + StringResolver.Decode(-75673161));
		}
		// This second header uses the same decoded value that the stream overload assigns as
		// ContentType.
		response.AddHeader(StringResolver.Decode(-75592931), StringResolver.Decode(-75592928));
		// Clear removes only buffered content, so the headers just added stay.
		response.Clear();
		// While a state handler is attached, the document is first saved to a MemoryStream and
		// copied byte by byte. Otherwise it is written directly to the response stream.
		if (stateChangedHandler != null)
		{
			MemoryStream buffer = new MemoryStream();
			Save(buffer);
			buffer.Position = 0L;
			for (int i = 0; i < buffer.Length; i++)
			{
				int value = buffer.ReadByte();
				if (value > -1)
				{
					response.OutputStream.WriteByte((byte)value);
				}
			}
			buffer.Close();
		}
		else
		{
			Save(response.OutputStream);
		}
		// The document is closed and disposed after writing, so this instance cannot be used
		// again.
		if (this is PdfDocument2)
		{
			(this as PdfDocument2).Close();
			(this as PdfDocument2).Dispose();
		}
		else if (this is PdfDocument3)
		{
			(this as PdfDocument3).Close();
			(this as PdfDocument3).Dispose();
		}
		// Under full trust the response is flushed before End. Response.End raises
		// ThreadAbortException in ASP.NET, so code after this call in the caller does not run.
		if (HasFullTrust())
		{
			response.Flush();
			response.End();
			return;
		}
		response.End();
	}

	/// <summary>
	/// Writes the document to the stream and sends the stream to the web response.
	/// </summary>
	public void Save(Stream stream, HttpContext context)
	{
		// The stream must be readable and seekable, because its Position is reset and its Length
		// read after saving. Both the response and the stream are closed at the end.
		if (stream == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75759035));
		}
		if (context == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75593526));
		}
		Save(stream);
		stream.Position = 0L;
		context.Response.Clear();
		context.Response.ClearContent();
		context.Response.ClearHeaders();
		context.Response.ContentType = StringResolver.Decode(-75592928);
		for (int i = 0; i < stream.Length; i++)
		{
			int value = stream.ReadByte();
			if (value > -1)
			{
				context.Response.OutputStream.WriteByte((byte)value);
			}
		}
		context.Response.Flush();
		context.Response.Close();
		stream.Close();
	}

	public void Close()
	{
		// Close clears state but does not release the catalog's resources or dispose the writer,
		// because those steps need disposing to be true.
		Dispose2(false);
	}

	public virtual void Dispose2(bool disposing)
	{
		// State is cleared in both modes. The catalog's resources are released and the catalog
		// dropped only when disposing with CopyObjects on; otherwise the catalog reference stays.
		encryption = null;
		objectList = null;
		key = null;
		if (catalog != null & disposing)
		{
			if (GetCopyObjects())
			{
				catalog.ReleaseResources();
				catalog = null;
			}
		}
		if (writer != null)
		{
			// ownsStream is set from disposing before the writer is released or disposed.
			writer.ownsStream = disposing;
		}
		// With copied objects the writer is released through Release(true). With shared objects it
		// is disposed only when disposing. Either way the reference is dropped.
		if (GetCopyObjects())
		{
			if (writer != null)
			{
				writer.Release(true);
			}
		}
		else if (disposing && writer != null)
		{
			writer.Dispose();
		}
		writer = null;
		relinkedFields.Clear();
		importedFieldNames.Clear();
		documentSettings = null;
		compressionLevel = CompressionLevel2.Normal;
		// AnnotationObject.sharedCache is static, so clearing it here affects every document in
		// the process.
		if (AnnotationObject.sharedCache != null)
		{
			AnnotationObject.sharedCache = null;
		}
		// Registered objects are disposed in the order they were added, and null entries are
		// skipped. The list is then dropped, so a second call finds nothing to dispose.
		if (disposables != null)
		{
			for (int i = 0, count = disposables.Count; i < count; i++)
			{
				IDisposable item = disposables[i];
				if (item != null)
				{
					item.Dispose();
				}
			}
			disposables.Clear();
			disposables = null;
		}
		if (objectMap != null)
		{
			objectMap.Clear();
		}
		// When PdfDocument2 auto-compress is on, its thread cache is cleared and unset.
		if (PdfDocument2.GetAutoCompress())
		{
			PdfDocument2.GetThreadCache().Clear7();
			PdfDocument2.SetThreadCache(null);
		}
	}

	public DocumentCanvas AppendPage(PdfDocument3 source, DocumentCanvas page)
	{
		if (source == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75570348));
		}
		if (page == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75593535));
		}
		// A page that is not in the source gives IndexOf -1, which the index overload rejects with
		// ArgumentOutOfRangeException.
		int index = source.GetPages().IndexOf(page);
		return AppendPage(source, index);
	}

	public DocumentCanvas AppendPage(PdfDocument3 source, int index)
	{
		if (source == null)
			throw new ArgumentNullException(StringResolver.Decode(-75570348));
		// Valid indices run from 0 to GetRootDepth()-1. One page is appended as the range
		// index..index, so index 3 becomes AppendPages(source, 3, 3).
		if (index < 0 || index >= source.GetPages().GetRootDepth())
			throw new ArgumentOutOfRangeException(StringResolver.Decode(-75593508));
		return AppendPages(source, index, index);
	}

	public DocumentCanvas AppendPages(PdfDocument3 source, int start, int end)
	{
		if (source == null)
			throw new ArgumentNullException(StringResolver.Decode(-75570348));
		if (start > end)
			throw new ArgumentException(StringResolver.Decode(-75593493));
		// Bookmarks are included by default. Equal start and end append a single page.
		return AppendPages(source, start, end, true);
	}

	/// <summary>
	/// Appends a range of pages of the source document together with their fields, bookmarks and structure.
	/// </summary>
	public DocumentCanvas AppendPages(PdfDocument3 source, int start, int end, bool includeBookmarks)
	{
		if (source == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75570348));
		}
		if (start > end)
		{
			throw new ArgumentException(StringResolver.Decode(-75593493));
		}
		// Set on every call and never cleared here.
		importStarted = true;
		DocumentCanvas result = null;
		ItemCollection pages = source.GetPages();
		// If this is a PdfDocument3 that already contains any of the source's pages, nothing is
		// imported and null is returned. This covers appending a document to itself.
		if (this is PdfDocument3)
		{
			PdfDocument3 document = this as PdfDocument3;
			foreach (DocumentCanvas existing in pages)
			{
				if (document.GetPages().IndexOf(existing) < 0)
					continue;
				return null;
			}
		}
		if (source.GetWriter().GetTrailer().ContainsKey2(StringResolver.Decode(-75619008)))
		{
			PropertyBag3 pagesRoot = (source.GetWriter().GetTrailer().GetValue(StringResolver.Decode(-75619008)) as ValueReference).GetValue() as PropertyBag3;
			ValueReference kidsReference = pagesRoot.GetValue(StringResolver.Decode(-75619268)) as ValueReference;
			if (kidsReference != (ValueReference)null)
				kidsReference.GetValue();
			else
				pagesRoot.GetValue(StringResolver.Decode(-75619268));
		}
		// The range is checked only after the self-append test. With 10 source pages, 0..9 is
		// accepted and 5..10 throws ArgumentException.
		if (end >= pages.GetRootDepth() || start >= pages.GetRootDepth())
		{
			throw new ArgumentException(StringResolver.Decode(-75593572), StringResolver.Decode(-75593650));
		}
		List<PropertyNode> fields = new List<PropertyNode>();
		List<TreeItemCollection> outlineItems = new List<TreeItemCollection>();
		List<ObjectArray2> arrays = new List<ObjectArray2>();
		// The source writer's object cache serves as the map from each source page object to its
		// new page. The field pass, RelinkReferences, CopyOutlines and CollectNamedItems read this
		// map later.
		Dictionary<PdfObject2, object> objectCache = source.GetWriter().GetObjectCache();
		Dictionary<int, DocumentCanvas> pagesByIndex = new Dictionary<int, DocumentCanvas>();
		Dictionary<DocumentCanvas, object> objectIndex = null;
		bool hasBookmarks = false;
		if (includeBookmarks)
		{
			// BuildObjectIndex maps source pages to their outline items. Outlines are only handled
			// when that map is non-empty.
			objectIndex = source.BuildObjectIndex();
			hasBookmarks = objectIndex != null && objectIndex.Count > 0;
		}
		bool hasPageLabels = false;
		// aduz is cleared while GetPageLabels2 is read and set back to true afterwards.
		// hasPageLabels records whether the source has any such items.
		source.aduz = false;
		if (source.GetPageLabels2() != null && source.GetPageLabels2().GetCount() > 0)
		{
			hasPageLabels = true;
		}
		source.aduz = true;
		int importedCount = 0;
		// First pass: every page in the range is imported and mapped before any field or outline
		// work, so later passes can find the new page for any source page in the range.
		for (int i = start; i <= end; i++)
		{
			DocumentCanvas sourcePage = pages[i];
			pagesByIndex.Add(i, sourcePage);
			DocumentCanvas newPage = ImportPage(source, sourcePage, arrays);
			newPage.SetRendering(true);
			objectCache[((ISource)sourcePage).Provide()] = newPage;
			importedCount++;
			// Outline items attached to this source page are gathered for CopyOutlines.
			// AddOutlineItems throws if any of them is not a TreeItemCollection.
			if (hasBookmarks & includeBookmarks)
			{
				List<object> items = objectIndex.ContainsKey(sourcePage) ? objectIndex[sourcePage] as List<object> : null;
				if (items != null)
				{
					AddOutlineItems(items, outlineItems);
				}
			}
			// result becomes the last imported page whose own node has the decoded key, and stays
			// null if no page has it.
			if (sourcePage.GetDocumentNode().ContainsKey2(StringResolver.Decode(-75517609)))
			{
				result = newPage;
			}
			else if (sourcePage.GetDocumentNode().ContainsKey2(StringResolver.Decode(-75609455)))
			{
				PropertyBag3 parentNode = (sourcePage.GetDocumentNode().GetValue(StringResolver.Decode(-75609455)) as ValueReference).GetValue() as PropertyBag3;
				if (parentNode.ContainsKey2(StringResolver.Decode(-75517609)))
				{
					// inherited is built from the parent's value, following a reference when there
					// is one. It stays null only when a referenced value is not a dictionary.
					ImageResourceCache inherited = null;
					if (parentNode.GetValue(StringResolver.Decode(-75517609)) is ValueReference)
					{
						if ((parentNode.GetValue(StringResolver.Decode(-75517609)) as ValueReference).GetValue() is PropertyBag3)
						{
							inherited = new ImageResourceCache((parentNode.GetValue(StringResolver.Decode(-75517609)) as ValueReference).GetValue() as PropertyBag3);
						}
					}
					else
					{
						inherited = new ImageResourceCache(parentNode.GetValue(StringResolver.Decode(-75517609)) as PropertyBag3);
					}
					if (inherited != null && (newPage as PdfPage4).GetDocumentNode().ContainsKey2(StringResolver.Decode(-75517609)))
					{
						(newPage as PdfPage4).GetDocumentNode().Remove(StringResolver.Decode(-75517609));
						PropertyBag3 resources = null;
						if (parentNode.GetValue(StringResolver.Decode(-75517609)) is ValueReference)
						{
							resources = (parentNode.GetValue(StringResolver.Decode(-75517609)) as ValueReference).GetValue() as PropertyBag3;
						}
						else
						{
							resources = parentNode.GetValue(StringResolver.Decode(-75517609)) as PropertyBag3;
						}
						if (resources != null)
						{
							// With CopyObjects the parent's dictionary is copied into this writer;
							// otherwise the same object is shared.
							PropertyBag3 copy = GetCopyObjects() ? resources.CreateCopy(GetWriter()) as PropertyBag3 : resources;
							(newPage as PdfPage4).GetDocumentNode()[StringResolver.Decode(-75517609)] = new ValueReference((PdfObject2)copy);
						}
						// The container is emptied and refilled from the source page's container.
						// Each item is copied through __n4a4bbe736eb102be06612eda when CopyObjects
						// is on and shared otherwise.
						newPage.GetOrCreateContainer().Clear();
						foreach (PdfObject2 item in sourcePage.GetOrCreateContainer())
						{
							if (GetCopyObjects())
							{
								newPage.GetOrCreateContainer().Add(item.__n4a4bbe736eb102be06612eda(writer));
							}
							else
							{
								newPage.GetOrCreateContainer().Add(item);
							}
						}
						(newPage as PdfPage4).GetDocumentNode().MarkDirty();
					}
				}
			}
		}
		// Second pass: runs only after every page in the range exists in the cache. fields is
		// renewed for each page.
		for (int i = start; i <= end; i++)
		{
			fields = new List<PropertyNode>();
			DocumentCanvas sourcePage = pagesByIndex[i];
			DocumentCanvas newPage = objectCache[((ISource)sourcePage).Provide()] as DocumentCanvas;
			// With copying on and the decoded key present, ApplyChildren processes the page's
			// children, and the new page's nesting depth becomes the cap for CollectPageFields.
			if (GetCopyObjects() && sourcePage.GetDocumentNode().ContainsKey2(StringResolver.Decode(-75575491)))
			{
				(newPage as PdfPage4).ApplyChildren(source, sourcePage, arrays);
				expectedFieldCount = (newPage as PdfPage4).GetNestingDepth();
			}
			if (sourcePage.GetDocumentNode().ContainsKey2(StringResolver.Decode(-75575491)))
			{
				CollectPageFields(source, sourcePage, fields, newPage);
			}
			// When fields were found they are imported, and the source page node is mapped to the
			// new page in the contents store's akws table, at most once per node. A page whose
			// fields were only relinked is mapped the same way, and the flag is reset.
			if (fields.Count > 0)
			{
				ImportFields(source, newPage, fields);
				fields.Clear();
				ScriptSession store = GetContentsStore();
				if (store != null && !store.akws.ContainsKey(sourcePage.GetDocumentNode()))
				{
					store.akws.Add(sourcePage.GetDocumentNode(), newPage);
				}
			}
			else if (fieldsRelinked)
			{
				ScriptSession store = GetContentsStore();
				if (store != null && !store.akws.ContainsKey(sourcePage.GetDocumentNode()))
				{
					store.akws.Add(sourcePage.GetDocumentNode(), newPage);
				}
				fieldsRelinked = false;
			}
		}
		// Runs once all pages are mapped, so arrays from any page in the range can point at any
		// new page.
		RelinkReferences(objectCache, arrays);
		// The new named destinations gathered while copying outlines go to the document found
		// through the page labels context: to GetPageLabels2 for a PdfDocument3, and to
		// GetStructureTree of a PdfDocument2 otherwise.
		if (hasBookmarks & includeBookmarks)
		{
			newNamedItems.Clear();
			CopyOutlines(source, outlineItems, importedCount, objectIndex);
			// The context is pointed at this document before it is read back below.
			GetPageLabels().GetContext().SetDocument(this);
			if (newNamedItems.Count > 0)
			{
				if (GetPageLabels().GetContext().GetDocument() is PdfDocument3)
				{
					ItemCollection9 items = (GetPageLabels().GetContext().GetDocument() as PdfDocument3).GetPageLabels2();
					foreach (NamedElement3 item in newNamedItems)
					{
						items.Add(item);
					}
				}
				else
				{
					ItemCollection9 items = (GetPageLabels().GetContext().GetDocument() as PdfDocument2).GetStructureTree();
					foreach (NamedElement3 item in newNamedItems)
					{
						items.Add(item);
					}
				}
			}
		}
		// The source's GetPageLabels tree is scanned for a Border(). A node with children is
		// judged by its direct children and a childless node by itself; nodes whose GetChildren()
		// is null are skipped. Only when no Border is found are the source's named items cloned
		// through CollectNamedItems.
		if (hasPageLabels)
		{
			bool hasLinks = false;
			if (source.GetPageLabels() != null)
			{
				foreach (ControlNode node in (IEnumerable)source.GetPageLabels())
				{
					if (node.GetChildren() != null)
					{
						if (node.GetChildren().Count > 0)
						{
							for (int i = 0; i < node.GetChildren().Count; i++)
							{
								DestinationNode child = node.GetChildren()[i] as DestinationNode;
								if (child.Border() != null && child.Border() != null)
								{
									hasLinks = true;
									break;
								}
							}
						}
						else if (node.Border() != null && node.Border() != null)
						{
							hasLinks = true;
							break;
						}
					}
				}
			}
			if (!hasLinks)
			{
				newNamedItems.Clear();
				CollectNamedItems(source);
				// The destination collection is chosen by the type of the writer's document, not
				// through the page labels context used above.
				if (GetWriter().GetDocument() is PdfDocument3)
				{
					ItemCollection9 items = (GetWriter().GetDocument() as PdfDocument3).GetPageLabels2();
					foreach (NamedElement3 item in newNamedItems)
					{
						items.Add(item);
					}
				}
				else
				{
					ItemCollection9 items = (GetWriter().GetDocument() as PdfDocument2).GetStructureTree();
					foreach (NamedElement3 item in newNamedItems)
					{
						items.Add(item);
					}
				}
			}
		}
		// Only for direct calls, where isAppending is false, and only when the source trailer has
		// the decoded key that MergeStructureTree reads. A tree is built from page resource
		// entries of one decoded type, then stored in this catalog or merged with MergeStructure.
		if (!isAppending && source.GetWriter().GetTrailer().ContainsKey2(StringResolver.Decode(-75567524)))
		{
			int position = 0;
			ObjectArray2 kids = new ObjectArray2();
			PropertyBag3 treeInfo = new PropertyBag3();
			ObjectArray2 firstArray = new ObjectArray2();
			ObjectArray2 secondArray = new ObjectArray2();
			PropertyBag3 rootEntry = new PropertyBag3();
			rootEntry.SetEntry(StringResolver.Decode(-75593643), new PdfName(StringResolver.Decode(-75683468)));
			treeInfo[StringResolver.Decode(-75528125)] = new TextValue(StringResolver.Decode(-75593631));
			ObjectArray2 typeArray = new ObjectArray2();
			typeArray.Add(new PdfName(StringResolver.Decode(-75683468)));
			rootEntry.SetEntry(StringResolver.Decode(-75593614), typeArray);
			for (int i = start; i <= end; i++)
			{
				DocumentCanvas sourcePage = pagesByIndex[i];
				if (sourcePage.GetDocumentNode().ContainsKey2(StringResolver.Decode(-75517609)))
				{
					// Only a direct dictionary under the resources key is read. If that value is a
					// reference, the cast gives null and the page is skipped.
					PropertyBag3 resources = sourcePage.GetDocumentNode().GetEntries()[new PdfName(StringResolver.Decode(-75517609))] as PropertyBag3;
					if (resources != null && resources.ContainsKey2(StringResolver.Decode(-75593715)))
					{
						PropertyBag3 entries = resources.GetEntries()[new PdfName(StringResolver.Decode(-75593715))] as PropertyBag3;
						if (entries != null)
						{
							PropertyBag3 replacements = new PropertyBag3();
							foreach (KeyValuePair<PdfName, PdfObject2> entry in entries.GetEntries())
							{
								if (entry.Value is ValueReference)
								{
									PropertyBag3 entryDict = (entry.Value as ValueReference).GetValue() as PropertyBag3;
									if (entryDict != null && entryDict.ContainsKey2(StringResolver.Decode(-75527449)))
									{
										string typeName = (entryDict.GetEntries()[new PdfName(StringResolver.Decode(-75527449))] as PdfName).GetName();
										// Each match goes into kids and into both treeInfo arrays
										// at the same position, and becomes the replacement for
										// its entry. With CopyObjects the value is first copied
										// into this writer.
										if (typeName != null && typeName.Equals(StringResolver.Decode(-75593710)))
										{
											PdfObject2 value = entry.Value;
											if (GetCopyObjects())
											{
												value = entry.Value.__n4a4bbe736eb102be06612eda(GetWriter());
											}
											replacements.GetEntries().Add(entry.Key, value);
											kids.Insert(position, value);
											ObjectArray2 holder = new ObjectArray2();
											firstArray.Insert(position, value);
											secondArray.Insert(position, value);
											// The treeInfo entries are reassigned on every match,
											// but the same arrays keep growing. holder wraps a
											// reference to rootEntry, whose entry points to the
											// shared kids array. Two matches fill positions 0 and
											// 1.
											treeInfo[StringResolver.Decode(-75593688)] = firstArray;
											treeInfo[StringResolver.Decode(-75593692)] = secondArray;
											ObjectArray2 emptyArray = new ObjectArray2();
											treeInfo[StringResolver.Decode(-75593667)] = emptyArray;
											rootEntry.SetEntry(StringResolver.Decode(-75593269), kids);
											holder.Add(new ValueReference((PdfObject2)rootEntry));
											treeInfo[StringResolver.Decode(-75564402)] = holder;
											position++;
										}
									}
								}
							}
							// Replacements are written back only after the enumeration of the
							// entries has finished, never during it.
							foreach (KeyValuePair<PdfName, PdfObject2> entry in replacements.GetEntries())
							{
								if (entries.GetEntries().ContainsKey(entry.Key))
								{
									entries.GetEntries()[entry.Key] = entry.Value;
								}
							}
						}
					}
				}
			}
			// The new tree holds the collected kids and treeInfo under two decoded keys.
			PropertyBag3 tree = new PropertyBag3();
			tree.GetEntries().Add(new PdfName(StringResolver.Decode(-75593269)), kids);
			tree.GetEntries().Add(new PdfName(StringResolver.Decode(-75684883)), treeInfo);
			if (GetWriter().GetDocument() is PdfDocument2)
			{
				if (!(GetWriter().GetDocument() as PdfDocument2).GetCatalog().ContainsKey2(StringResolver.Decode(-75567524)))
				{
					(GetWriter().GetDocument() as PdfDocument2).GetCatalog().SetEntry(StringResolver.Decode(-75567524), tree);
				}
				else
				{
					PropertyBag3 existing = DocumentWriter2.UnwrapIndirect((GetWriter().GetDocument() as PdfDocument2).GetCatalog().GetEntries()[new PdfName(StringResolver.Decode(-75567524))]) as PropertyBag3;
					MergeStructure(existing, kids, treeInfo);
				}
			}
			else if (!(GetWriter().GetDocument() as PdfDocument3).GetCatalog().ContainsKey2(StringResolver.Decode(-75567524)))
			{
				(GetWriter().GetDocument() as PdfDocument3).GetCatalog().SetEntry(StringResolver.Decode(-75567524), tree);
			}
			else
			{
				PropertyBag3 existing = DocumentWriter2.UnwrapIndirect((GetWriter().GetDocument() as PdfDocument3).GetCatalog().GetEntries()[new PdfName(StringResolver.Decode(-75567524))]) as PropertyBag3;
				MergeStructure(existing, kids, treeInfo);
			}
		}
		// Per-call lists are cleared and the writer's pending references are reset, so the next
		// call starts from an empty state.
		outlineItems.Clear();
		arrays.Clear();
		objectCache = null;
		pagesByIndex.Clear();
		GetWriter().SetPendingRefs(null);
		return result;
	}

	/// <summary>
	/// Appends all pages of the source document.
	/// </summary>
	public void Append(PdfDocument3 source)
	{
		if (source == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75570348));
		}
		// A PdfDocument2 target is flagged with errors when the source reports advu().
		if (source.advu() && this is PdfDocument2)
		{
			((PdfDocument2)this).GetPageContents().SetHasErrors(true);
		}
		if (!source.advu() && source.GetAcroForm() != null)
		{
			source.GetAcroForm().GetUseSettings();
		}
		int start = 0;
		// The whole source is appended. An empty source gives end -1, and AppendPages rejects
		// start 0 greater than end with ArgumentException.
		int end = source.GetPages().GetRootDepth() - 1;
		// Copying is forced on and stays on for later appends.
		if (!GetCopyObjects())
		{
			SetCopyObjects(true);
		}
		isAppending = true;
		// The counts before and after give the page offset and page count for MergePageLabels.
		// With 4 pages before and 7 after, the source labels are shifted by 4 and cover 3 pages.
		int countBefore = GetPdfaValidationCount();
		try
		{
			AppendPages(source, start, end);
		}
		finally
		{
			isAppending = false;
		}
		// The structure tree is merged here, after the pages, because isAppending made AppendPages
		// skip its own structure step. The names are merged next.
		MergeStructureTree(source);
		MergeNames(source);
		// Any exception from page label merging is swallowed, so the append still completes.
		try
		{
			MergePageLabels(source, countBefore, GetPdfaValidationCount() - countBefore);
		}
		catch
		{
		}
	}
	#endregion

	#region Internal Methods
	internal void RaisePageProgress(DocumentCanvas page)
	{
		// No work is done and no counter moves without a handler.
		if (itemChangedHandler == null)
			return;
		PdfDocument2 document = this as PdfDocument2;
		if (document != null)
		{
			// For a PdfDocument2 the event carries a running 1-based counter and the total, so the
			// third call with 10 pages reports (3, 10).
			int current = pageIndex + 1;
			pageIndex = current;
			if (totalPages == 0)
			{
				totalPages = document.GetPdfaValidationCount();
			}
			RaiseItemChanged(new SampleLayout(current, totalPages));
			return;
		}
		PdfDocument3 source = this as PdfDocument3;
		if (source != null)
		{
			// For a PdfDocument3 the event carries the page's own index, the total and a 0-based
			// running counter. maxLevel is added when object streams are enabled and maxLevel is
			// above zero. A page that is not found raises no event and does not advance the
			// counter.
			int index = source.GetPages().IndexOfNode(page);
			if (totalPages == 0)
			{
				totalPages = source.GetPdfaValidationCount();
			}
			if (index > -1)
			{
				SampleLayout args;
				if (source.GetWriterOptions().IsObjectStreamsEnabled() && maxLevel > 0)
				{
					progressIndex = progressIndex + 1;
					args = new SampleLayout(index, totalPages, progressIndex, maxLevel);
				}
				else
				{
					progressIndex = progressIndex + 1;
					args = new SampleLayout(index, totalPages, progressIndex);
				}
				RaiseItemChanged(args);
			}
		}
	}

	internal void RaiseItemChanged(SampleLayout value)
	{
		// Called directly, it raises the event whenever handlers exist, without touching the
		// counters.
		if (itemChangedHandler != null)
			itemChangedHandler(this, value);
	}

	/// <summary>
	/// Merges two sub-dictionaries under decoded keys from source into target. When the target
	/// lacks one, the source's dictionary is shared as is. Otherwise each entry is added, and an
	/// entry whose name already exists is added again under a new GUID name so both values survive.
	/// If the target's value is not a dictionary, nothing is merged.
	/// </summary>
	internal void MergeResources(ImageResourceCache source, ImageResourceCache target)
	{
		PdfName firstKey = new PdfName(StringResolver.Decode(-75622588));
		PdfName secondKey = new PdfName(StringResolver.Decode(-75596960));
		if (source.ContainsKey3(firstKey))
		{
			PropertyBag3 sourceEntries = source.GetEntries()[firstKey] as PropertyBag3;
			if (target.GetEntries().ContainsKey(firstKey))
			{
				PropertyBag3 targetEntries = target.GetEntries()[firstKey] as PropertyBag3;
				if (targetEntries != null)
				{
					foreach (KeyValuePair<PdfName, PdfObject2> keyVal in sourceEntries.GetEntries())
					{
						if (!targetEntries.GetEntries().ContainsKey(keyVal.Key))
						{
							targetEntries.GetEntries().Add(keyVal.Key, keyVal.Value);
						}
						else
						{
							targetEntries.GetEntries().Add(new PdfName(Guid.NewGuid().ToString()), keyVal.Value);
						}
					}
				}
			}
			else
			{
				target.GetEntries().Add(firstKey, sourceEntries);
			}
		}
		if (source.ContainsKey3(secondKey))
		{
			PropertyBag3 sourceEntries = source.GetEntries()[new PdfName(StringResolver.Decode(-75596960))] as PropertyBag3;
			if (target.GetEntries().ContainsKey(secondKey))
			{
				PropertyBag3 targetEntries = target.GetEntries()[secondKey] as PropertyBag3;
				if (targetEntries != null)
				{
					foreach (KeyValuePair<PdfName, PdfObject2> keyVal in sourceEntries.GetEntries())
					{
						if (!targetEntries.GetEntries().ContainsKey(keyVal.Key))
						{
							targetEntries.GetEntries().Add(keyVal.Key, keyVal.Value);
						}
						else
						{
							targetEntries.GetEntries().Add(new PdfName(Guid.NewGuid().ToString()), keyVal.Value);
						}
					}
				}
			}
			else
			{
				target.GetEntries().Add(secondKey, sourceEntries);
			}
		}
	}

	internal void SetObjectList(ObjectList3 value)
	{
		// Null is rejected, so once set the object list is never cleared by this setter.
		if (value == null)
			throw new ArgumentNullException(StringResolver.Decode(-75593249));
		objectList = value;
	}

	internal void SetEncryption(EncryptionSettings value)
	{
		if (value == null)
			throw new ArgumentNullException(StringResolver.Decode(-75593238));
		encryption = value;
	}

	internal void SetWriter(DocumentWriter2 value)
	{
		if (value == null)
			throw new ArgumentNullException(StringResolver.Decode(-75593247));
		writer = value;
	}

	internal void SetCatalog(AnnotationObject value)
	{
		// Catalog setter; a null value is rejected.
		if (value == null)
			throw new ArgumentNullException(StringResolver.Decode(-75593220));
		catalog = value;
		// After the catalog is stored, a nested dictionary under a decoded key is examined,
		// whether direct or referenced. Its entry under a second decoded key is removed when that
		// entry is a reference whose target is not a dictionary.
		if (catalog.ContainsKey2(StringResolver.Decode(-75568410)))
		{
			ValueReference reference = catalog.GetValue(StringResolver.Decode(-75568410)) as ValueReference;
			PropertyBag3 entries = null;
			if (reference == (ValueReference)null)
				entries = catalog.GetValue(StringResolver.Decode(-75568410)) as PropertyBag3;
			else
				entries = reference.GetValue() as PropertyBag3;
			if (entries != null && entries.ContainsKey2(StringResolver.Decode(-75618437)))
			{
				ValueReference item = entries.GetValue(StringResolver.Decode(-75618437)) as ValueReference;
				if (item != (ValueReference)null && !(item.GetValue() is PropertyBag3))
					entries.Remove(StringResolver.Decode(-75618437));
			}
		}
	}

	internal void RaiseStateChanged(ContentEventArgs value)
	{
		// The arguments are checked even when no handler is attached.
		if (value == null)
			throw new ArgumentNullException(StringResolver.Decode(-75593333));
		if (stateChangedHandler != null)
			stateChangedHandler(this, value);
	}
	#endregion

	#region Field Import
	/// <summary>
	/// Scans every field of the source AcroForm and adds those that belong to page. What counts as
	/// belonging depends on CopyObjects. Nothing happens when the page has no child list or the
	/// source has no AcroForm.
	/// </summary>
	protected virtual void CollectPageFields(PdfDocument3 source, DocumentCanvas page, List<PropertyNode> fields, DocumentCanvas targetPage)
	{
		ObjectArray2 kids = page.GetChildList();
		FormDataManager lstItems = source.GetAcroForm();
		if (kids != null && lstItems != null)
		{
			PdfName nlabl = new PdfName(StringResolver.Decode(-75619268));
			int count = lstItems.GetFields().GetCount();
			bool iscsyn;
			for (int item = 0; item < count; item++)
			{
				PropertyNode field = lstItems.GetFields()[item];
				iscsyn = false;
				// Signature fields never get a child collection here, so only their page reference
				// can match.
				if (field is SignatureFieldValidator)
					iscsyn = true;
				ObjectCollection2 al = null;
				// For a field with a non-empty array under the decoded key, al becomes the first
				// non-empty child collection its concrete type offers, tested in the order shown.
				if (field.GetProperties().ContainsKey3(nlabl) && !iscsyn)
				{
					if ((field.GetProperties()[nlabl] as ObjectArray2).GetCount() > 0)
					{
						if (field is GroupElement && (field as GroupElement).GetChildren().GetCount() > 0)
						{ al = (field as GroupElement).GetChildren(); }
						else if (field is ListBinding && (field as ListBinding).Cells().GetCount() > 0)
						{ al = (field as ListBinding).Cells(); }
						else if (field is ContainerElement && (field as ContainerElement).Children().GetCount() > 0)
						{ al = (field as ContainerElement).Children(); }
						else if (field is ContainerItem && (field as ContainerItem).Children().GetCount() > 0)
						{ al = (field as ContainerItem).Children(); }
						else if (field is ChoiceField && (field as ChoiceField).GetOptions().GetCount() > 0)
						{ al = (field as ChoiceField).GetOptions(); }
						else if (field is TextFieldWidget && (field as TextFieldWidget).GetChildWidgets().GetCount() > 0)
						{ al = (field as TextFieldWidget).GetChildWidgets(); }
					}
				}
				// With CopyObjects, a field is taken when any child's cached entry is this very
				// page, compared by reference. A field without such children is taken when
				// __nbd3c38190abe05eacd06bcb7() returns the page. Field names are not recorded in
				// this branch.
				if (GetCopyObjects())
				{
					if (al != null)
					{
						foreach (ElementProxy data in al)
						{
							if (data.ResolveCachedEntry() != null && (object)data.ResolveCachedEntry() == (object)page)
							{
								fields.Add(field);
								break;
							}
						}
						// The cap is checked after each child scan, even when nothing was added.
						// With expectedFieldCount 2, scanning stops as soon as the second matching
						// field is collected.
						if (expectedFieldCount != 0 && fields.Count == expectedFieldCount)
							return;
					}
					else if ((object)field.__nbd3c38190abe05eacd06bcb7() == (object)page)
					{
						fields.Add(field);
						if (expectedFieldCount != 0 && fields.Count == expectedFieldCount)
							return;
					}
				}
				else if ((object)field.__nbd3c38190abe05eacd06bcb7() == (object)page)
				{
					if (al != null)
					{
						foreach (ElementProxy item1 in al)
						{
							if (item1.ResolveCachedEntry() != null && (object)item1.ResolveCachedEntry() == (object)page)
							{
								item1.SetCachedEntry(targetPage);
							}
						}
					}
					fields.Add(field);
					importedFieldNames.Add(field.GetName());
					if (expectedFieldCount != 0 && fields.Count == expectedFieldCount)
						return;
				}
				else if (field is TextFieldWidget)
				{
					if ((field as TextFieldWidget).aace() != null)
					{
						foreach (CopyableElement itemsL in (field as TextFieldWidget).GetChildWidgets())
						{
							if (itemsL.ResolveCachedEntry() != null && (object)itemsL.ResolveCachedEntry() == (object)page)
							{
								itemsL.SetCachedEntry(targetPage);
								field.SetOwner(targetPage);
								if (!relinkedFields.ContainsKey(field.GetName()) &&
									!importedFieldNames.Contains(field.GetName()))
								{
									relinkedFields.Add(field.GetName(), field);
									fields.Add(field);
									importedFieldNames.Add(field.GetName());
								}
								fieldsRelinked = true;
							}
						}
					}
				}
			}
		}
	}
	#endregion

	#region Private Methods
	/// <summary>
	/// Appends items to target's kids, then points both decoded arrays of the tree dictionary at
	/// that same kids array, and appends info's holder entries to the tree's existing ones. Nothing
	/// changes when the tree entry is missing or is not a dictionary.
	/// </summary>
	private void MergeStructure(PropertyBag3 target, ObjectArray2 items, PropertyBag3 info)
	{
		ObjectArray2 kids = target.GetEntries()[new PdfName(StringResolver.Decode(-75593269))] as ObjectArray2;
		PropertyBag3 tree = target.GetEntries()[new PdfName(StringResolver.Decode(-75684883))] as PropertyBag3;
		if (tree == null)
			return;
		if (kids != null && items != null)
		{
			// Insertion starts at the current count, so new items keep their order after the
			// existing ones: with 3 existing kids and 2 new, the new ones land at 3 and 4.
			int position = kids.GetCount();
			for (int i = 0; i < items.GetCount(); i++)
			{
				kids.Insert(position, items[i]);
				position++;
			}
		}
		ObjectArray2 extra = info.GetValue(StringResolver.Decode(-75564402)) as ObjectArray2;
		tree[StringResolver.Decode(-75593688)] = kids;
		tree[StringResolver.Decode(-75593692)] = kids;
		if (tree.ContainsKey2(StringResolver.Decode(-75564402)))
		{
			ObjectArray2 existing = tree.GetValue(StringResolver.Decode(-75564402)) as ObjectArray2;
			if (extra != null && existing != null)
			{
				for (int i = 0; i < extra.GetCount(); i++)
				{
					existing.Insert(existing.GetCount(), extra[i]);
				}
			}
		}
	}

	/// <summary>
	/// Returns a copy, made into this writer, of the trailer's entry under the decoded key, whether
	/// direct or referenced. When the entry is absent, an empty PropertyBag3 comes back instead of
	/// null.
	/// </summary>
	private PropertyBag3 CopyStructureRoot(PropertyBag3 trailer)
	{
		PropertyBag3 result = new PropertyBag3();
		PropertyBag3 root = null;
		if (trailer.GetValue(StringResolver.Decode(-75567524)) is ValueReference)
			root = (trailer.GetValue(StringResolver.Decode(-75567524)) as ValueReference).GetValue() as PropertyBag3;
		else
			root = trailer.GetValue(StringResolver.Decode(-75567524)) as PropertyBag3;
		if (root != null)
			result = root.CreateCopy(GetWriter()) as PropertyBag3;
		return result;
	}

	/// <summary>
	/// Rebuilds this catalog's page label tree after count pages were appended at page offset.
	/// Existing labels before offset are kept, source labels are shifted by offset, and one label
	/// after the block continues the earlier numbering. Nothing changes when count is not positive,
	/// when the catalog or source writer is missing, or when the source has no labels.
	/// </summary>
	private void MergePageLabels(PdfDocument3 source, int offset, int count)
	{
		if (count <= 0 || GetCatalog() == null || source.GetWriter() == null)
			return;
		// The source labels come from the source writer's trailer and the current ones from this
		// catalog. Both are flattened into maps sorted by page index.
		SortedList<int, PropertyBag3> sourceLabels = ReadPageLabels(source.GetWriter().GetTrailer());
		if (sourceLabels.Count == 0)
			return;
		SortedList<int, PropertyBag3> currentLabels = ReadPageLabels((PropertyBag3)GetCatalog());
		SortedList<int, PropertyBag3> merged = new SortedList<int, PropertyBag3>();
		foreach (KeyValuePair<int, PropertyBag3> entry in currentLabels)
		{
			// Labels at or after offset are dropped, since those positions now belong to the
			// appended pages.
			if (entry.Key >= offset)
				continue;
			merged[entry.Key] = entry.Value;
		}
		// When earlier pages have no label at index 0, a default label with a decoded style and
		// start 1 is added there. This also guarantees a key below offset for the lookup further
		// down.
		if (offset > 0 && !merged.ContainsKey(0))
			merged[0] = CreatePageLabel(StringResolver.Decode(-75684883), null, 1);
		// A source without a label on its first page gets the same default at offset, so the
		// appended block restarts at 1.
		if (!sourceLabels.ContainsKey(0))
			merged[offset] = CreatePageLabel(StringResolver.Decode(-75684883), null, 1);
		foreach (KeyValuePair<int, PropertyBag3> entry in sourceLabels)
		{
			// Source labels beyond the number of pages added are ignored.
			if (entry.Key >= count)
				continue;
			merged[offset + entry.Key] = entry.Value;
		}
		if (offset > 0)
		{
			// last is the largest key below offset, and it always exists because key 0 was
			// ensured. With a start of 1 at key 0 and offset 4, next is 1 + (4 - 0) = 5, stored at
			// key offset + count with the same style and prefix.
			int last = -1;
			foreach (int key in merged.Keys)
			{
				if (key <= offset - 1 && key > last)
					last = key;
			}
			PropertyBag3 previous = merged[last];
			PdfName style = previous.GetValue(StringResolver.Decode(-75685778)) as PdfName;
			TextValue prefix = previous.GetValue(StringResolver.Decode(-75685735)) as TextValue;
			NumericValue first = previous.GetValue(StringResolver.Decode(-75593274)) as NumericValue;
			int next = (first != null ? first.IntValue() : 1) + (offset - last);
			merged[offset + count] = CreatePageLabel(style != (PdfName)null ? style.GetName() : null, prefix != null ? prefix.acky() : null, next);
		}
		// The sorted map is written as alternating index and label entries under a decoded key.
		// The result replaces this catalog's label entry as one flat dictionary without kids.
		ObjectArray2 nums = new ObjectArray2();
		foreach (KeyValuePair<int, PropertyBag3> entry in merged)
		{
			nums.Add(new NumericValue(entry.Key));
			nums.Add(entry.Value);
		}
		PropertyBag3 labels = new PropertyBag3();
		labels[StringResolver.Decode(-75572397)] = nums;
		GetCatalog()[StringResolver.Decode(-75569143)] = labels;
	}

	private static PropertyBag3 CreatePageLabel(string style, string prefix, int start)
	{
		PropertyBag3 label = new PropertyBag3();
		// Only a non-empty style and prefix are stored, and start only when it is not 1, so
		// default values give an empty dictionary.
		if (!string.IsNullOrEmpty(style))
			label[StringResolver.Decode(-75685778)] = new PdfName(style);
		if (!string.IsNullOrEmpty(prefix))
			label[StringResolver.Decode(-75685735)] = new TextValue(prefix);
		if (start != 1)
			label[StringResolver.Decode(-75593274)] = new NumericValue(start);
		return label;
	}

	private static SortedList<int, PropertyBag3> ReadPageLabels(PropertyBag3 root)
	{
		SortedList<int, PropertyBag3> labels = new SortedList<int, PropertyBag3>();
		// Returns an empty list when root is null or has no label entry.
		if (root != null)
		{
			if (root.ContainsKey2(StringResolver.Decode(-75569143)))
			{
				PropertyBag3 tree = DocumentWriter2.UnwrapIndirect(root.GetValue(StringResolver.Decode(-75569143))) as PropertyBag3;
				CollectPageLabels(tree, labels, 0);
			}
		}
		return labels;
	}

	private static void CollectPageLabels(PropertyBag3 node, SortedList<int, PropertyBag3> labels, int depth)
	{
		// Depth above 32 stops the walk, which bounds recursion on very deep or cyclic trees.
		if (node == null || depth > 32)
			return;
		ObjectArray2 nums = node.ContainsKey2(StringResolver.Decode(-75572397)) ? DocumentWriter2.UnwrapIndirect(node.GetValue(StringResolver.Decode(-75572397))) as ObjectArray2 : null;
		if (nums != null)
		{
			// Elements are read in pairs of index and label, and a trailing odd element is
			// ignored. [0, A, 3, B] gives keys 0 and 3. Negative indices and non-dictionary labels
			// are skipped, a start below 1 becomes 1, and for a repeated index the later pair
			// wins.
			for (int i = 0; i + 1 < nums.GetCount(); i += 2)
			{
				NumericValue index = DocumentWriter2.UnwrapIndirect(nums[i]) as NumericValue;
				PropertyBag3 label = DocumentWriter2.UnwrapIndirect(nums[i + 1]) as PropertyBag3;
				if (index == null)
					continue;
				if (label != null && index.IntValue() >= 0)
				{
					PdfName style = label.ContainsKey2(StringResolver.Decode(-75685778)) ? DocumentWriter2.UnwrapIndirect(label.GetValue(StringResolver.Decode(-75685778))) as PdfName : null;
					TextValue prefix = label.ContainsKey2(StringResolver.Decode(-75685735)) ? DocumentWriter2.UnwrapIndirect(label.GetValue(StringResolver.Decode(-75685735))) as TextValue : null;
					NumericValue start = label.ContainsKey2(StringResolver.Decode(-75593274)) ? DocumentWriter2.UnwrapIndirect(label.GetValue(StringResolver.Decode(-75593274))) as NumericValue : null;
					labels[index.IntValue()] = CreatePageLabel(style != (PdfName)null ? style.GetName() : null, prefix != null ? prefix.acky() : null, start != null && start.IntValue() >= 1 ? start.IntValue() : 1);
				}
			}
		}
		// Child nodes are visited after this node's own pairs, so their labels override this
		// node's labels at equal indices.
		ObjectArray2 kids = node.ContainsKey2(StringResolver.Decode(-75619268)) ? DocumentWriter2.UnwrapIndirect(node.GetValue(StringResolver.Decode(-75619268))) as ObjectArray2 : null;
		if (kids != null)
		{
			for (int i = 0; i < kids.GetCount(); i++)
			{
				CollectPageLabels(DocumentWriter2.UnwrapIndirect(kids[i]) as PropertyBag3, labels, depth + 1);
			}
		}
	}

	private void MergeStructureTree(PdfDocument3 source)
	{
		// Merges the source's decoded structure entry into this catalog. A copy is made first. If
		// this catalog lacks the entry, the copy is stored and the method ends; otherwise the
		// copy's contents are merged into the existing entry.
		if (!source.GetWriter().GetTrailer().ContainsKey2(StringResolver.Decode(-75567524)))
			return;
		PropertyBag3 target = null;
		PropertyBag3 sourceRoot = CopyStructureRoot(source.GetWriter().GetTrailer());
		if (this is PdfDocument2)
		{
			PdfDocument2 document = this as PdfDocument2;
			if (document.GetCatalog().ContainsKey2(StringResolver.Decode(-75567524)))
				target = DocumentWriter2.UnwrapIndirect(document.GetCatalog().GetValue(StringResolver.Decode(-75567524))) as PropertyBag3;
			else
				document.GetCatalog().SetEntry(StringResolver.Decode(-75567524), sourceRoot);
		}
		else
		{
			PdfDocument3 document = this as PdfDocument3;
			if (document.GetCatalog().ContainsKey2(StringResolver.Decode(-75567524)))
				target = DocumentWriter2.UnwrapIndirect(document.GetCatalog().GetValue(StringResolver.Decode(-75567524))) as PropertyBag3;
			else
				document.GetCatalog().SetEntry(StringResolver.Decode(-75567524), sourceRoot);
			// Only a PdfDocument3 target is marked dirty here.
			if (target != null)
				target.MarkDirty();
		}
		if (target == null || sourceRoot == null)
			return;
		// When both sides have kids arrays, the source's kids are appended to the target's. If
		// only the source has the key, its kids entry is stored on the target.
		if (target.ContainsKey2(StringResolver.Decode(-75593269)) && sourceRoot.ContainsKey2(StringResolver.Decode(-75593269)))
		{
			ObjectArray2 targetKids = DocumentWriter2.UnwrapIndirect(target.GetValue(StringResolver.Decode(-75593269))) as ObjectArray2;
			ObjectArray2 sourceKids = DocumentWriter2.UnwrapIndirect(sourceRoot.GetValue(StringResolver.Decode(-75593269))) as ObjectArray2;
			if (targetKids != null && sourceKids != null)
				targetKids.GetChildren().AddRange(sourceKids.GetChildren());
			else if (sourceKids != null)
				target.SetEntry(StringResolver.Decode(-75593269), sourceKids);
		}
		else if (sourceRoot.ContainsKey2(StringResolver.Decode(-75593269)))
		{
			target.SetEntry(StringResolver.Decode(-75593269), sourceRoot.GetValue(StringResolver.Decode(-75593269)));
		}
		if (target.ContainsKey2(StringResolver.Decode(-75684883)) && sourceRoot.ContainsKey2(StringResolver.Decode(-75684883)))
		{
			PropertyBag3 targetMap = DocumentWriter2.UnwrapIndirect(target.GetValue(StringResolver.Decode(-75684883))) as PropertyBag3;
			PropertyBag3 sourceMap = DocumentWriter2.UnwrapIndirect(sourceRoot.GetValue(StringResolver.Decode(-75684883))) as PropertyBag3;
			// If either map is not a dictionary, the source map takes the target's place when
			// there is one, and the per-key merges below are skipped.
			if (targetMap == null || sourceMap == null)
			{
				if (sourceMap != null)
					target.SetEntry(StringResolver.Decode(-75684883), sourceMap);
				return;
			}
			// Each of four decoded keys is merged the same way: when both sides have arrays, the
			// source's elements are appended to the target's; when only the source has the key,
			// its value is stored on the target.
			if (targetMap.ContainsKey2(StringResolver.Decode(-75593688)) && sourceMap.ContainsKey2(StringResolver.Decode(-75593688)))
			{
				ObjectArray2 targetItems = DocumentWriter2.UnwrapIndirect(targetMap.GetValue(StringResolver.Decode(-75593688))) as ObjectArray2;
				ObjectArray2 sourceItems = DocumentWriter2.UnwrapIndirect(sourceMap.GetValue(StringResolver.Decode(-75593688))) as ObjectArray2;
				if (targetItems != null && sourceItems != null)
					targetItems.GetChildren().AddRange(sourceItems.GetChildren());
			}
			else if (sourceMap.ContainsKey2(StringResolver.Decode(-75593688)))
			{
				targetMap.SetEntry(StringResolver.Decode(-75593688), sourceMap.GetValue(StringResolver.Decode(-75593688)));
			}
			if (targetMap.ContainsKey2(StringResolver.Decode(-75593692)) && sourceMap.ContainsKey2(StringResolver.Decode(-75593692)))
			{
				ObjectArray2 targetItems = DocumentWriter2.UnwrapIndirect(targetMap.GetValue(StringResolver.Decode(-75593692))) as ObjectArray2;
				ObjectArray2 sourceItems = DocumentWriter2.UnwrapIndirect(sourceMap.GetValue(StringResolver.Decode(-75593692))) as ObjectArray2;
				if (targetItems != null && sourceItems != null)
					targetItems.GetChildren().AddRange(sourceItems.GetChildren());
			}
			else if (sourceMap.ContainsKey2(StringResolver.Decode(-75593692)))
			{
				targetMap.SetEntry(StringResolver.Decode(-75593692), sourceMap.GetValue(StringResolver.Decode(-75593692)));
			}
			if (targetMap.ContainsKey2(StringResolver.Decode(-75593667)) && sourceMap.ContainsKey2(StringResolver.Decode(-75593667)))
			{
				ObjectArray2 targetItems = DocumentWriter2.UnwrapIndirect(targetMap.GetValue(StringResolver.Decode(-75593667))) as ObjectArray2;
				ObjectArray2 sourceItems = DocumentWriter2.UnwrapIndirect(sourceMap.GetValue(StringResolver.Decode(-75593667))) as ObjectArray2;
				if (targetItems != null && sourceItems != null)
					targetItems.GetChildren().AddRange(sourceItems.GetChildren());
			}
			else if (sourceMap.ContainsKey2(StringResolver.Decode(-75593667)))
			{
				targetMap.SetEntry(StringResolver.Decode(-75593667), sourceMap.GetValue(StringResolver.Decode(-75593667)));
			}
			if (targetMap.ContainsKey2(StringResolver.Decode(-75564402)) && sourceMap.ContainsKey2(StringResolver.Decode(-75564402)))
			{
				ObjectArray2 targetItems = DocumentWriter2.UnwrapIndirect(targetMap.GetValue(StringResolver.Decode(-75564402))) as ObjectArray2;
				ObjectArray2 sourceItems = DocumentWriter2.UnwrapIndirect(sourceMap.GetValue(StringResolver.Decode(-75564402))) as ObjectArray2;
				if (targetItems != null && sourceItems != null)
					targetItems.GetChildren().AddRange(sourceItems.GetChildren());
				// When both maps have the last key, the method returns right after appending.
				return;
			}
			if (sourceMap.ContainsKey2(StringResolver.Decode(-75564402)))
				targetMap.SetEntry(StringResolver.Decode(-75564402), sourceMap.GetValue(StringResolver.Decode(-75564402)));
		}
	}

	private void MergeNames(PdfDocument3 source)
	{
		// With CopyObjects the name dictionary is rebuilt against this writer, otherwise without
		// one. A locked source has GetBookmarks called first.
		NameTree names = source.GetCatalog().GetDictionary();
		if (names != null)
		{
			if (source.GetEncryption().IsLocked())
			{
				source.GetBookmarks();
			}
			GetCatalog().EnsureDictionary();
			if (GetCopyObjects())
			{
				GetCatalog().GetDictionary().Rebuild(names, writer);
			}
			else
			{
				GetCatalog().GetDictionary().Rebuild(names, null);
			}
		}
		// The pending references are reset in every case, so the writer must be set even when the
		// source has no names.
		writer.SetPendingRefs(null);
	}

	private NamedElement3 CloneBookmark(NamedElement3 source, DocumentCanvas page)
	{
		// The copy keeps the name and gets a destination on the new page.
		NamedElement3 copy = new NamedElement3(source.Name());
		copy.SetItem(CloneDestination(page, source.Item()));
		return copy;
	}

	private PdfDestination2 CloneDestination(DocumentCanvas page, PdfDestination2 source)
	{
		// Location, kind and scale are carried over. Area is not, unlike the destinations built in
		// CopyOutlines.
		PdfDestination2 copy = new PdfDestination2(page, source.Location());
		copy.DestinationKind(source.DestinationKind());
		copy.Scale(source.Scale());
		return copy;
	}

	/// <summary>
	/// Copies the source outline tree under this document's outline, using an explicit stack of
	/// cursors instead of recursion. With every source page imported, the whole tree is walked and
	/// each node copied with its destination moved to the new page. Otherwise only the gathered
	/// items are walked.
	/// </summary>
	private void CopyOutlines(PdfDocument3 source, List<TreeItemCollection> selected, int importedCount, Dictionary<DocumentCanvas, object> objectIndex)
	{
		TreeItemCollection parent = GetPageLabels();
		TreeItemCollection item = source.GetPageLabels();
		List<string> added = null;
		if (item == null)
			return;
		// A missing target outline is created through CreateOutline, which needs this to be a
		// PdfDocument3.
		if (parent == null)
		{
			parent = (this as PdfDocument3).CreateOutline();
		}
		Dictionary<PdfObject2, object> cache = source.GetWriter().GetObjectCache();
		Stack<NodeCursor> stack = new Stack<NodeCursor>();
		NodeCursor cursor = new NodeCursor(parent, item.GetChildren());
		// Partial import: 3 of 10 pages imported makes the walk start from the gathered items, and
		// added starts tracking copied titles.
		if (source.GetPages().GetRootDepth() != importedCount)
		{
			cursor = new NodeCursor(parent, selected);
			added = new List<string>();
		}
		while (true)
		{
			if (cursor.Position < cursor.Items.Count)
			{
				item = cursor.Items[cursor.Position];
				// A selected item is copied once per title, compared through
				// __n5edec168a6aea671547d0935(). With a full import added is null, so this branch
				// is never taken.
				if (selected.Contains(item) && added != null && !added.Contains((item as ControlNode).__n5edec168a6aea671547d0935()))
				{
					ControlNode node = item as ControlNode;
					ControlNode copy = parent.AddItem(node.__n5edec168a6aea671547d0935());
					copy.Alignment(node.Alignment());
					copy.Fill(node.Fill());
					PdfDestination2 destination = node.Content();
					NamedElement3 link = node.Border();
					// A named link takes priority: it is cloned onto the new page, added to
					// newNamedItems, and the copy's entry under a decoded key is removed.
					// Otherwise the destination is moved with its location, kind, area and scale.
					if (link != null)
					{
						if (link.Item() != null)
						{
							DocumentCanvas page = link.Item().Destination();
							if (cache.ContainsKey(page.GetDocumentNode()) && cache[page.GetDocumentNode()] != null)
							{
								DocumentCanvas newPage = cache[page.GetDocumentNode()] as DocumentCanvas;
								if (newPage != null)
								{
									NamedElement3 newLink = CloneBookmark(link, newPage);
									copy.Border(newLink);
									copy.GetProperties().Remove(StringResolver.Decode(-75684922));
									newNamedItems.Add(newLink);
								}
							}
						}
					}
					else if (destination != null && GetCopyObjects())
					{
						DocumentCanvas page = destination.Destination();
						if (cache.ContainsKey(page.GetDocumentNode()) && cache[page.GetDocumentNode()] != null)
						{
							DocumentCanvas newPage = cache[page.GetDocumentNode()] as DocumentCanvas;
							if (newPage != null)
							{
								PdfDestination2 newDestination = new PdfDestination2(newPage, destination.Location());
								newDestination.DestinationKind(destination.DestinationKind());
								newDestination.Area(destination.Area());
								newDestination.Scale(destination.Scale());
								copy.Content(newDestination);
							}
						}
						else
						{
							copy.GetProperties().Remove(StringResolver.Decode(-75685348));
						}
					}
					else if (destination != null)
					{
						// With copying off, the new page is looked up by Provide() without a
						// presence check.
						DocumentCanvas page = destination.Destination();
						DocumentCanvas newPage = cache[((ISource)page).Provide()] as DocumentCanvas;
						PdfDestination2 newDestination = new PdfDestination2(newPage, destination.Location());
						newDestination.DestinationKind(destination.DestinationKind());
						newDestination.Area(destination.Area());
						newDestination.Scale(destination.Scale());
						copy.Content(newDestination);
					}
					// The copy becomes the parent, so children visited next nest under it.
					parent = copy;
					added.Add(copy.__n5edec168a6aea671547d0935());
				}
				else
				{
					ControlNode node = item as ControlNode;
					PdfDestination2 destination = node.Content();
					NamedElement3 link = node.Border();
					if (source.GetPages().GetRootDepth() == importedCount)
					{
						ControlNode copy = parent.AddItem(node.__n5edec168a6aea671547d0935());
						// With copying off, the decoded entry is carried over unchanged.
						if (!GetCopyObjects() && node.GetProperties().ContainsKey2(StringResolver.Decode(-75685348)))
						{
							copy.GetProperties().SetEntry(StringResolver.Decode(-75685348), node.GetProperties().GetValue(StringResolver.Decode(-75685348)));
						}
						copy.Alignment(node.Alignment());
						copy.Fill(node.Fill());
						if (link != null)
						{
							if (link.Item() != null)
							{
								DocumentCanvas page = link.Item().Destination();
								if (cache.ContainsKey(page.GetDocumentNode()) && cache[page.GetDocumentNode()] != null)
								{
									DocumentCanvas newPage = cache[page.GetDocumentNode()] as DocumentCanvas;
									if (newPage != null)
									{
										NamedElement3 newLink = CloneBookmark(link, newPage);
										newNamedItems.Add(newLink);
										copy.Border(newLink);
										copy.GetProperties().Remove(StringResolver.Decode(-75684922));
									}
								}
							}
						}
						else if (destination != null)
						{
							DocumentCanvas page = destination.Destination();
							if (cache.ContainsKey(page.GetDocumentNode()) && cache[page.GetDocumentNode()] != null)
							{
								DocumentCanvas newPage = cache[page.GetDocumentNode()] as DocumentCanvas;
								if (newPage != null)
								{
									PdfDestination2 newDestination = new PdfDestination2(newPage, destination.Location());
									newDestination.DestinationKind(destination.DestinationKind());
									newDestination.Area(destination.Area());
									newDestination.Scale(destination.Scale());
									copy.Content(newDestination);
								}
							}
							else
							{
								// A destination to a page that is not mapped loses the copied
								// entry under the decoded key.
								copy.GetProperties().Remove(StringResolver.Decode(-75685348));
							}
						}
						parent = copy;
					}
					else if (destination != null && destination.Destination() != null && source.GetPages().IndexOf(destination.Destination()) < importedCount && cache.ContainsKey(destination.Destination().GetDocumentNode()) && cache[destination.Destination().GetDocumentNode()] != null)
					{
						DocumentCanvas newPage = cache[destination.Destination().GetDocumentNode()] as DocumentCanvas;
						ControlNode copy = parent.AddItem(node.__n5edec168a6aea671547d0935());
						if (node.GetProperties().ContainsKey2(StringResolver.Decode(-75685348)))
						{
							if (GetCopyObjects())
							{
								PdfObject2 value = node.GetProperties().GetValue(StringResolver.Decode(-75685348)).__n4a4bbe736eb102be06612eda(writer);
								copy.GetProperties().SetEntry(StringResolver.Decode(-75685348), value);
							}
							else
							{
								copy.GetProperties().SetEntry(StringResolver.Decode(-75685348), node.GetProperties().GetValue(StringResolver.Decode(-75685348)));
							}
						}
						// Only when the new page resolves does the copy become the parent for this
						// item's children.
						if (newPage != null)
						{
							copy.Alignment(node.Alignment());
							copy.Fill(node.Fill());
							PdfDestination2 newDestination = new PdfDestination2(newPage, destination.Location());
							newDestination.DestinationKind(destination.DestinationKind());
							newDestination.Area(destination.Area());
							newDestination.Scale(destination.Scale());
							copy.Content(newDestination);
							parent = copy;
						}
					}
				}
				// After an item the position advances. An item with children saves the current
				// cursor and descends, with parent set to the copy just made or left as it was. A
				// childless item returns parent to the cursor's parent.
				cursor.Position++;
				if (item.CountChildren() > 0)
				{
					stack.Push(cursor);
					cursor = new NodeCursor(parent, item.GetChildren());
				}
				else
				{
					parent = cursor.Parent;
				}
				continue;
			}
			// When a list is exhausted, cursors are popped until one still has items or the stack
			// is empty. The walk ends when the current cursor has nothing left.
			if (stack.Count > 0)
			{
				cursor = stack.Pop();
				while (cursor.Position == cursor.Items.Count && stack.Count > 0)
				{
					cursor = stack.Pop();
				}
				parent = cursor.Parent;
			}
			if (cursor.Position >= cursor.Items.Count)
				break;
		}
		if (added != null)
		{
			added.Clear();
		}
	}

	private void CollectNamedItems(PdfDocument3 source)
	{
		// Clones each source named item whose destination page is mapped in the source writer's
		// cache onto the new page. Items whose page is not mapped are dropped.
		if (source.GetPageLabels2() != null)
		{
			foreach (object entry in (IEnumerable)source.GetPageLabels2())
			{
				NamedElement3 item = entry as NamedElement3;
				if (item != null && item.Item() != null)
				{
					DocumentCanvas page = item.Item().Destination();
					if (source.GetWriter().GetObjectCache().ContainsKey(page.GetDocumentNode()) && source.GetWriter().GetObjectCache()[page.GetDocumentNode()] != null)
					{
						DocumentCanvas newPage = source.GetWriter().GetObjectCache()[page.GetDocumentNode()] as DocumentCanvas;
						if (newPage != null)
						{
							NamedElement3 copy = CloneBookmark(item, newPage);
							newNamedItems.Add(copy);
						}
					}
				}
			}
		}
	}

	private void AddOutlineItems(List<object> items, List<TreeItemCollection> target)
	{
		if (items != null)
		{
			foreach (object item in items)
			{
				// Any item that is not a TreeItemCollection aborts the gathering with a plain
				// Exception.
				if (!(item is TreeItemCollection))
					throw new Exception(StringResolver.Decode(-75593338));
				target.Add(item as TreeItemCollection);
			}
		}
	}

	/// <summary>
	/// For each array gathered by ImportPage whose first element references an object in cache,
	/// that element is replaced: by a reference to the new page when the mapping is a
	/// DocumentCanvas, and otherwise by one shared ParameterSlot, including when the cache holds
	/// null. Arrays whose first element is not a reference, or points at an unmapped object, stay
	/// as they are.
	/// </summary>
	private void RelinkReferences(Dictionary<PdfObject2, object> cache, List<ObjectArray2> arrays)
	{
		ParameterSlot placeholder = new ParameterSlot();
		for (int i = 0, count = arrays.Count; i < count; i++)
		{
			ObjectArray2 array = arrays[i];
			if (array != null)
			{
				ValueReference reference = array[0] as ValueReference;
				if (reference != (ValueReference)null)
				{
					PropertyBag3 target = reference.GetValue() as PropertyBag3;
					if (target != null && cache.ContainsKey(target) && cache[target] != null)
					{
						DocumentCanvas page = cache[target] as DocumentCanvas;
						array.RemoveAt(0);
						if (page != null)
						{
							reference = new ValueReference((ISource)page);
							array.Insert(0, reference);
						}
						else
						{
							array.Insert(0, placeholder);
						}
					}
					else if (target != null && cache.ContainsKey(target) && cache[target] == null)
					{
						array.RemoveAt(0);
						array.Insert(0, placeholder);
					}
				}
			}
		}
	}

	private void DisableTracking()
	{
		// Only a PdfDocument2 has a resource registry to switch; other types return at once.
		if (!(this is PdfDocument2))
			return;
		(this as PdfDocument2).GetResourceRegistry().nht();
	}

	private void EnableTracking()
	{
		if (!(this is PdfDocument2))
			return;
		(this as PdfDocument2).GetResourceRegistry().nhu();
	}

	/// <summary>
	/// Computes the MD5 hash of the data and returns it as a hex string.
	/// </summary>
	/// <param name="s">data to hash</param>
	/// <returns>hex string</returns>
	internal string HashToHex(byte[] s)
	{
		// The algorithm is chosen by CreateHashAlgorithm. Each byte of the 16-byte MD5 digest is
		// formatted with a decoded format string and appended in order. A null array makes
		// ComputeHash throw ArgumentNullException.
		System.Security.Cryptography.HashAlgorithm hash = CreateHashAlgorithm(() => new System.Security.Cryptography.MD5CryptoServiceProvider(), () => System.Security.Cryptography.MD5.Create());
		byte[] encryptedBytes = hash.ComputeHash(s);
		hash.Clear();
		System.Text.StringBuilder sb = new System.Text.StringBuilder();

		for (int i = 0; i < encryptedBytes.Length; i++)
		{
			sb.Append(encryptedBytes[i].ToString(StringResolver.Decode(-75757944)));
		}

		encryptedBytes = null;
		// Return the hexadecimal string.
		return sb.ToString();
	}

	/// <summary>
	/// Helper method for creating a HashAlgorithm instance in FIPS-compliance mode.
	/// </summary>
	/// <param name="legacy">Invoked when CryptoConfig.AllowOnlyFipsAlgorithms = false</param>
	/// <param name="fips">Invoked when CryptoConfig.AllowOnlyFipsAlgorithms = true</param>
	/// <returns>An instance of HashAlgorithm created by using either the <paramref name="legacy"/> or <paramref name="fips"/> factory.</returns>
	internal System.Security.Cryptography.HashAlgorithm CreateHashAlgorithm(Func<System.Security.Cryptography.HashAlgorithm> legacy, Func<System.Security.Cryptography.HashAlgorithm> fips)
	{
		// The factory is picked by CryptoConfig.AllowOnlyFipsAlgorithms. A
		// PlatformNotSupportedException from the FIPS factory is rethrown as
		// InvalidOperationException with the same message; exceptions from the legacy factory pass
		// through unchanged.
		if (System.Security.Cryptography.CryptoConfig.AllowOnlyFipsAlgorithms)
		{
			try
			{
				return fips();
			}
			catch (PlatformNotSupportedException ex)
			{
				throw new InvalidOperationException(ex.Message, ex);
			}
		}
		return legacy();
	}
	#endregion

	#region Nested Classes
	/// <summary>
	/// Position within a list of outline items while they are copied.
	/// </summary>
	public sealed class NodeCursor
	{
		/// <summary>
		/// Index of the next item.
		/// </summary>
		public int Position;
		/// <summary>
		/// Item under which copies are added.
		/// </summary>
		public TreeItemCollection Parent;
		/// <summary>
		/// Items to visit.
		/// </summary>
		public List<TreeItemCollection> Items;

		public NodeCursor(TreeItemCollection parent, List<TreeItemCollection> items)
		{
			// Both arguments are required, and Position starts at 0 so the walk begins with the
			// first item.
			if (parent == null)
				throw new System.ArgumentNullException(StringResolver.Decode(-75593195));
			if (items == null)
				throw new System.ArgumentNullException(StringResolver.Decode(-75593184));
			Parent = parent;
			Items = items;
		}
	}

	/// <summary>
	/// Handlers kept in stateChangedHandler and called by RaiseStateChanged. While any is attached,
	/// the HttpResponse Save overload buffers the output in memory first.
	/// </summary>
	internal delegate void StateChangedHandler(object sender, ContentEventArgs e);

	/// <summary>
	/// Handler that is called for every page that is processed.
	/// </summary>
	public delegate void ItemChangedHandler(object sender, SampleLayout e);
	#endregion
}
