/*
 * Holds one PDF document in memory, either built from scratch or parsed through the reader, and
 * writes it back to a stream. Objects made by the Add and Create methods are registered with
 * AddObject in the object registry, which writes them all in WriteDocument. Lazily created parts
 * such as outlines, view settings, metadata and layers hang off the catalog returned by
 * GetTrailer. When a loaded document is changed, the changed catalog dictionaries are passed to
 * reader.AppendToContent. The static helpers open, merge, split and copy documents by moving pages
 * between instances, and keep each source in the sub-document list until Dispose3. Saving runs the
 * header, the before- and after-write handlers, the conformance fix-ups and the object output in a
 * fixed order.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Globalization;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;

/// <summary>
///  Internal document.
/// </summary>
internal sealed partial class Document2
{
	/// <summary>
	/// Bytes that WriteHeader writes on their own line after the version line; the field is
	/// readonly, so its value is fixed when the instance is built.
	/// </summary>
	private readonly byte[] binaryMarker;
	/// <summary>
	/// Default margins for pages added without explicit margins; InitializeNew builds them from 10
	/// mm converted to points.
	/// </summary>
	private Margins2 pageSize;
	private CanvasProxy resourceCache;
	private bool hasChanges;
	private ViewSettings2 viewSettings;
	/// <summary>
	/// Filter kind handed to the writer on every save; only SetCompressionLevel changes it, keeping
	/// it in step with compressionLevel.
	/// </summary>
	private CompressionFormat compressionFormat;
	/// <summary>
	/// Created on first use by GetImageResources, either parsed from the file or new, and cleared
	/// by Dispose3.
	/// </summary>
	private IDataSource2 outlines;
	private TextMetricsProxy defaultFont;
	private ElementCollection3 pages;
	private IFontList fonts;
	private ImageCollection images;
	private PdfDocumentInfo documentInfo;
	/// <summary>
	/// Set to 1 for a new document; for a loaded one, set to the reader's object count at load
	/// time.
	/// </summary>
	private long objectCount;
	private CatalogBuilder trailer;
	private Encoding textEncoding;
	private RevisionKey taggedStructure;
	private CompressionLevel compressionLevel;
	private bool isClosed;
	private int pageIndex;
	/// <summary>
	/// Collects every object passed to AddObject and writes them in WriteDocument; the load paths
	/// create it bound to the reader.
	/// </summary>
	private PdfDocumentWriter objectRegistry;
	private ITextRenderer layers;
	private PageLayout3 pageLayout;
	private ContentSource contentSource;
	/// <summary>
	/// Stream the document was parsed from; OnBeforeWrite may copy it byte for byte to the output,
	/// and Dispose3 closes it.
	/// </summary>
	private Stream sourceStream;
	/// <summary>
	/// Parser of the loaded file, null for documents built in memory; most methods test it to
	/// decide whether changed dictionaries must be passed to AppendToContent.
	/// </summary>
	private PdfWriter reader;
	private bool disposed;
	/// <summary>
	/// Password used by OpenStream to decrypt; when an encrypted file is opened without one, it is
	/// replaced by an empty string.
	/// </summary>
	private string password;
	/// <summary>
	/// True once OpenStream found an encryption entry in the file trailer.
	/// </summary>
	private bool isSecured;
	private LayerBinding layerBinding;
	private bool isRegistered;
	/// <summary>
	/// True after either load path; enables outline parsing and the content-writer fix-ups that
	/// need the source file.
	/// </summary>
	private bool isLoaded;
	/// <summary>
	/// Set only by LoadFromStream; it stops WriteDocument from adding an empty page and
	/// WriteToStream from drawing the evaluation text.
	/// </summary>
	private bool isLoadedFromStream;
	public long byteCount;
	private bool isTagged;
	private PdfConformance2 conformanceLevel;
	private PdfVersion? pdfVersionOverride;
	/// <summary>
	/// DetectConformance also sets this when the loaded file enables usage rights; it decides the
	/// font choice in WriteWatermark and whether WriteDocument emits content-writer output.
	/// </summary>
	private bool embedsFiles;
	/// <summary>
	/// Receives the indexed values, field values and bindings added through this class and emits
	/// them during WriteDocument.
	/// </summary>
	private ReportBuilder contentWriter;
	private ColorMode2 colorMode;
	/// <summary>
	/// Names already handed out by GenerateUniqueName, each stored as both key and value.
	/// </summary>
	private Hashtable usedNames;
	private bool isWritten;
	/// <summary>
	/// True once this instance created the embedded-files name tree; AttachResource will not add to
	/// a tree that came from a loaded file unless this is set.
	/// </summary>
	private bool embeddedFilesCreated;
	/// <summary>
	/// Source documents opened by the Append methods; Dispose3 disposes them with this document
	/// only when ownsChildren is true.
	/// </summary>
	private ArrayList subDocuments;
	private bool ownsChildren;
	/// <summary>
	/// While false, OnBeforeWrite copies the source file unchanged; WriteToStream sets it for
	/// linearized sources and for loaded documents that have content-writer output.
	/// </summary>
	private bool needsRefresh;
	private bool isMerged;
	private PrivateFontLoader privateFonts;
	/// <summary>
	/// Set by MergeDocument when a merged source brought content-writer output; it makes
	/// WriteDocument emit that output even when embedsFiles is false.
	/// </summary>
	private bool hasAttachedOutputs;
	/// <summary>
	/// Elements collected by TrackAnnotation; the list is created on first use, so it stays null
	/// when nothing was tracked, and WriteDocument passes it to the PDF/A-3a and PDF/A-1b passes.
	/// </summary>
	private List<DrawingElement> trackedElements;
	/// <summary>
	/// These multicast delegates are changed only through the lock-free Add and Remove methods
	/// below and invoked by the Raise and On methods near the end.
	/// </summary>
	private ItemEventHandler pageInserted;
	private ActionWrapper documentSaved;
	private Callback beforeWrite;
	private Callback afterWrite;

	/// <summary>
	/// Creates new empty document.
	/// </summary>
	/// <param name="conformance">Document will be created with this level of conformance.</param>
	/// <param name="mode">Color mode of the document.</param>
	public Document2(PdfConformance2 conformance, ColorMode2 mode) : this()
	{
		// The color mode is stored before any conformance set-up; levels not listed below need no
		// further set-up here.
		this.conformanceLevel = conformance;
		this.SetRenderer(mode);
		if (this.conformanceLevel == PdfConformance2.Pdf_A_1b || this.conformanceLevel == PdfConformance2.Pdf_A_2b)
		{
			// Calling XmpMetadata makes the info object create its XMP metadata, and
			// GetDocumentInfo creates and registers that info object on first use; the ToString
			// result is discarded.
			this.GetDocumentInfo().XmpMetadata().ToString();
			// PDF/A-1b and 2b are written as version 1.4, which turns the registry's append mode
			// off, and they get an output intent with a color profile.
			this.SetPdfVersion(PdfVersion.Format1_4);
			this.AddOutputIntent();
		}
		else if (this.conformanceLevel == PdfConformance2.Pdf_A_3b || this.conformanceLevel == PdfConformance2.Pdf_A_3u || this.conformanceLevel == PdfConformance2.Pdf_A_3a)
		{
			this.GetDocumentInfo().XmpMetadata().ToString();
			this.SetPdfVersion(PdfVersion.Format1_4);
			// PDF/A-3 keeps the registry at 1.4, but the header reads 1.7 through the override,
			// which WriteHeader checks before GetPdfVersion.
			this.SetPdfVersionOverride(new Nullable<PdfVersion>(PdfVersion.Format1_7));
			this.AddOutputIntent();
		}
		else if (this.conformanceLevel == PdfConformance2.Pdf_X_1a)
		{
			// PDF/X-1a fills the info dictionary directly and builds its own output intent without
			// a profile stream, unlike AddOutputIntent.
			this.SetPdfVersion(PdfVersion.Format1_4);
			// The cast guards against an info object of another type; in that case only the intent
			// below is added.
			PdfDocumentInfo info = this.GetDocumentInfo() as PdfDocumentInfo;
			if (info != null)
			{
				info[StringResolver.Decode(-75568900)] = new TextString(StringResolver.Decode(-75915548));
				info[StringResolver.Decode(-75593459)] = new TextString(StringResolver.Decode(-75915548));
				info[StringResolver.Decode(-75526503)] = new ObjectUri(StringResolver.Decode(-75593359));
				// Both dates take the local time at construction.
				info.CreationDate(DateTime.Now);
				info.ModificationDate(DateTime.Now);
				// An author that is already set is kept; only an empty one gets the default.
				if (info.Author() == string.Empty)
				{
					info.Author(StringResolver.Decode(-75665965));
				}
			}
			NamedObjectTable intent = new NamedObjectTable();
			intent[StringResolver.Decode(-75619286)] = new TextString(StringResolver.Decode(-75915640));
			intent[StringResolver.Decode(-75567141)] = new TextString(StringResolver.Decode(-75592380));
			intent[StringResolver.Decode(-75567589)] = new TextString(StringResolver.Decode(-75592271));
			intent[StringResolver.Decode(-75567123)] = new TextString(StringResolver.Decode(-75592351));
			intent[StringResolver.Decode(-75685778)] = new ObjectUri(StringResolver.Decode(-75568915));
			intent[StringResolver.Decode(-75527449)] = new ObjectUri(StringResolver.Decode(-75567564));
			PdfArray intents = new PdfArray();
			intents.InsertItem(0, intent);
			// The one-element array replaces any intents entry the catalog already holds under the
			// same key.
			this.GetTrailer()[StringResolver.Decode(-75567208)] = intents;
		}
	}

	/// <summary>
	/// Gets the layer binding, creating it on first use.
	/// </summary>
	public LayerBinding GetLayerBinding()
	{
		if (this.layerBinding == null)
		{
			this.layerBinding = new LayerBinding(this);
		}

		return this.layerBinding;
	}

	/// <summary>
	/// Gets the page layout, creating it on first use.
	/// </summary>
	public PageLayout3 GetPageLayout()
	{
		if (this.pageLayout == null)
		{
			this.pageLayout = new PageLayout3(this);
		}
		return this.pageLayout;
	}

	/// <summary>
	/// Gets the layers, creating them on first use.
	/// </summary>
	public ITextRenderer GetLayers()
	{
		if (this.layers == null)
		{
			// The new canvas hangs off the catalog, so a loaded document must pass the catalog to
			// AppendToContent, as every catalog change in such a document does.
			this.layers = new DrawingCanvas(this, this.GetTrailer());
			if (this.reader != null)
			{
				this.reader.AppendToContent(this.GetTrailer());
			}
		}
		return this.layers;
	}

	/// <summary>
	/// Gets a page size.
	/// </summary>
	public Margins2 GetPageSize()
	{
		return this.pageSize;
	}

	/// <summary>
	/// Sets a page size.
	/// </summary>
	public void SetPageSize(Margins2 value)
	{
		if (!object.ReferenceEquals(this.pageSize, value))
		{
			this.pageSize = value;
		}
	}

	/// <summary>
	/// Gets the resource cache, creating it on first use.
	/// </summary>
	public IGraphicsContext GetResourceCache()
	{
		if (this.resourceCache == null)
		{
			this.resourceCache = new CanvasProxy(this);
		}
		return this.resourceCache;
	}

	public bool GetHasChanges()
	{
		return this.hasChanges;
	}

	public void SetHasChanges(bool value)
	{
		if (this.hasChanges != value)
		{
			this.hasChanges = value;
		}
	}

	/// <summary>
	/// Returns list of opened PDF documents. This list is used for merging.
	/// </summary>
	public ArrayList GetSubDocuments()
	{
		return this.subDocuments;
	}

	/// <summary>
	/// Gets a value indicating whether are opened PDF documents disposed after merging.
	/// </summary>
	public bool GetOwnsChildren()
	{
		return this.ownsChildren;
	}

	/// <summary>
	/// Sets a value indicating whether are opened PDF documents disposed after merging.
	/// </summary>
	public void SetOwnsChildren(bool value)
	{
		this.ownsChildren = value;
	}

	public bool GetNeedsRefresh()
	{
		return this.needsRefresh;
	}

	public void SetNeedsRefresh(bool value)
	{
		this.needsRefresh = value;
	}

	/// <summary>
	/// Gets the view settings, creating and registering them on first use.
	/// </summary>
	public IEditorOptions GetFontResource()
	{
		// The view settings belong to the catalog and are registered so that they are written;
		// CreateGraphicsState also reaches this method, so drawing code can create them as a side
		// effect.
		if (this.viewSettings == null)
		{
			this.viewSettings = new ViewSettings2(this.GetTrailer());
			// регистрирует объект для записи в выходной файл
			this.AddObject(this.viewSettings);
			if (this.reader != null)
			{
				this.reader.AppendToContent(this.GetTrailer());
			}
		}
		return this.viewSettings;
	}

	public bool GetIsClosed()
	{
		return this.isClosed;
	}

	public void SetIsClosed(bool value)
	{
		this.isClosed = value;
	}

	public int GetPageIndex()
	{
		return this.pageIndex;
	}

	public void SetPageIndex(int value)
	{
		this.pageIndex = value;
	}

	/// <summary>
	/// Specifies compression rate.
	/// </summary>
	public CompressionLevel GetCompressionLevel()
	{
		return this.compressionLevel;
	}

	/// <summary>
	/// Specifies compression rate.
	/// </summary>
	public void SetCompressionLevel(CompressionLevel value)
	{
		if (this.compressionLevel != value)
		{
			this.compressionLevel = value;

			// Only None disables compression; every other level maps to Zlib. Nothing happens when
			// the level is already current, so compressionFormat keeps whatever an earlier call
			// set.
			switch (this.compressionLevel)
			{
				case CompressionLevel.None:
					// поток не сжимается
					this.compressionFormat = CompressionFormat.None;
					break;
				default:
					// поток сжимается
					this.compressionFormat = CompressionFormat.Zlib;
					break;
			}
		}
	}

	public DocumentPermissions GetAcroForm()
	{
		// OpenStream also creates this for encrypted files, where it carries the encryption
		// settings as its editor, and SetAcroForm replaces it.
		if (this.contentSource == null)
		{
			this.contentSource = new ContentSource(this);
		}

		return this.contentSource;
	}

	/// <summary>
	/// Document outlines.
	/// </summary>
	public IDataSource2 GetImageResources()
	{
		if (this.outlines == null)
		{
			bool loaded = false;

			// попытка разобрать существующий документ
			if (this.isLoaded)
			{
				try
				{
					// The outline root is parsed only when the catalog has the entry and it
					// resolves to a dictionary; the node loads its children, is linked to that
					// dictionary in the registry, and is passed to AppendToContent.
					if (this.GetTrailer().ContainsName(StringResolver.Decode(-75568410)))
					{
						NamedObjectTable dictionary = PdfWriter.ResolveIndirect(this.GetTrailer().GetItem(StringResolver.Decode(-75568410))) as NamedObjectTable;
						if (dictionary != null)
						{
							DeferredNode node = new DeferredNode(dictionary, this.reader);
							node.LoadChildren();
							this.outlines = node.Store();
							node.SetEnabled(true);
							this.GetObjectRegistry().LinkObjects(dictionary, node);
							this.reader.AppendToContent(node);

							loaded = true;
						}
					}
				}
				// не удалось разобрать документ, закладки создаются с нуля (см. ниже)
				catch
				{
				}
			}

			// A parse failure or a missing root falls back to an empty outline collection owned by
			// a new PageCacheEntry on the catalog; the two refer to each other.
			if (!loaded)
			{
				PageCacheEntry entry = new PageCacheEntry(this.GetTrailer());
				this.outlines = new NodeCollection5(entry);
				entry.SetCollection(this.outlines);
				this.AddObject(entry);
				if (this.reader != null)
				{
					this.reader.AppendToContent(this.GetTrailer());
				}
			}
		}

		return this.outlines;
	}

	/// <summary>
	/// Gets the last page, adding one if the document has none.
	/// </summary>
	public PdfPage2 GetLastPage()
	{
		// On an empty document this adds a page as a side effect, so methods that target the last
		// page always find one.
		if (this.GetPageTree().Count == 0)
		{
			return this.AddPage();
		}
		return this.GetPageTree()[this.GetPageTree().Count - 1];
	}

	/// <summary>
	/// Gets a current font.
	/// </summary>
	public Font2 GetDefaultFont()
	{
		// Adds Helvetica to the font library when no default font is held; the field itself is
		// assigned only by SetFontProvider.
		if (this.defaultFont == null)
		{
			Font2 font = this.GetFontLibrary().AddWithSharedFont(StandardFontFace.Helvetica);
		}
		return this.defaultFont;
	}

	/// <summary>
	/// Gets a container of fonts.
	/// </summary>
	public PrivateFontLoader GetImageCache()
	{
		if (this.privateFonts == null)
		{
			this.privateFonts = new PrivateFontLoader();
		}

		return this.privateFonts;
	}

	/// <summary>
	/// Gets pages.
	/// </summary>
	public IItemCollection GetPageTree()
	{
		return this.pages;
	}

	/// <summary>
	/// Gets fonts.
	/// </summary>
	public IFontList GetFontLibrary()
	{
		return this.fonts;
	}

	/// <summary>
	/// Gets a document images.
	/// </summary>
	public IImageList GetImageFactory()
	{
		return this.images;
	}

	/// <summary>
	/// Gets metadata.
	/// </summary>
	public IDocumentInfo GetDocumentInfo()
	{
		// Created once, passed to the registry's SetCurrentPage and registered; OpenStream instead
		// builds it from the file when the file has an info dictionary.
		if (this.documentInfo == null)
		{
			this.documentInfo = new PdfDocumentInfo(this);
			this.GetObjectRegistry().SetCurrentPage(this.documentInfo);
			this.AddObject(this.documentInfo);
		}
		return this.documentInfo;
	}

	/// <summary>
	/// Gets text encoding.
	/// </summary>
	public Encoding GetTextEncoding()
	{
		return this.textEncoding;
	}

	/// <summary>
	/// Sets text encoding.
	/// </summary>
	public void SetTextEncoding(Encoding value)
	{
		if (!object.ReferenceEquals(this.textEncoding, value))
		{
			this.textEncoding = value;
		}
	}

	/// <summary>
	/// Gets document format.
	/// </summary>
	public PdfVersion GetPdfVersion()
	{
		// Only two values come back: 1.5 when the registry's append mode is on, 1.4 otherwise.
		// Example: SetPdfVersion(Format1_7) turns append mode off, so this then returns Format1_4;
		// other header versions come only from the override.
		if (this.objectRegistry.CanAppend())
		{
			return PdfVersion.Format1_5;
		}
		return PdfVersion.Format1_4;
	}

	/// <summary>
	/// Sets document format.
	/// </summary>
	public void SetPdfVersion(PdfVersion value)
	{
		this.objectRegistry.SetAppendMode(value == PdfVersion.Format1_5);
	}

	/// <summary>
	/// Returns null if no default PDF format is specified.
	/// </summary>
	internal Nullable<PdfVersion> GetPdfVersionOverride()
	{
		return this.pdfVersionOverride;
	}

	internal void SetPdfVersionOverride(Nullable<PdfVersion> value)
	{
		this.pdfVersionOverride = value;
	}

	/// <summary>
	/// Gets the trailer.
	/// </summary>
	public CatalogBuilder GetTrailer()
	{
		return this.trailer;
	}

	/// <summary>
	/// Sets the trailer.
	/// </summary>
	public void SetTrailer(CatalogBuilder value)
	{
		if (!object.ReferenceEquals(this.trailer, value))
		{
			this.trailer = value;
		}
	}

	internal RevisionKey GetTaggedStructure()
	{
		return this.taggedStructure;
	}

	internal void SetTaggedStructure(RevisionKey value)
	{
		if (this.taggedStructure != value)
		{
			this.taggedStructure = value;
		}
	}

	/// <summary>
	/// Возвращает счетчик объектов.
	/// </summary>
	internal PdfDocumentWriter GetObjectRegistry()
	{
		// Documents built in memory get a registry on first use; loaded ones get one bound to the
		// reader in LoadFromStream or OpenStream.
		if (this.objectRegistry == null)
		{
			this.objectRegistry = new PdfDocumentWriter(this);
		}
		return this.objectRegistry;
	}

	/// <summary>
	/// Gets a value indicating whether the loaded document is encrypted.
	/// </summary>
	internal bool GetHasSignatureField()
	{
		return this.isSecured;
	}

	internal bool GetIsRegistered()
	{
		return this.isRegistered;
	}

	internal void SetIsRegistered(bool value)
	{
		this.isRegistered = value;
	}

	public bool GetIsTagged()
	{
		return this.isTagged;
	}

	public void SetIsTagged(bool value)
	{
		this.isTagged = value;
	}

	/// <summary>
	/// Gets target PDF conformance.
	/// </summary>
	public PdfConformance2 GetConformanceLevel()
	{
		return this.conformanceLevel;
	}

	/// <summary>
	/// Sets target PDF conformance.
	/// </summary>
	public void SetConformanceLevel(PdfConformance2 value)
	{
		this.conformanceLevel = value;
	}

	/// <summary>
	/// Gets a value indicating whether dependent attachment files shoud be embedded to created PDF file.
	/// </summary>
	public bool GetEmbedsFiles()
	{
		return this.embedsFiles;
	}

	/// <summary>
	/// Sets a value indicating whether dependent attachment files shoud be embedded to created PDF file.
	/// </summary>
	public void SetEmbedsFiles(bool value)
	{
		this.embedsFiles = value;
	}

	internal ReportBuilder GetContentWriter()
	{
		return this.contentWriter;
	}

	public void WriteTextAt(PdfPage2 page, int level, string name, string caption, string target)
	{
		// Pages that are not dictionaries and negative levels are ignored silently instead of
		// being rejected.
		NamedObjectTable dictionary = page as NamedObjectTable;
		if (dictionary == null)
		{
			return;
		}

		if (level < 0)
		{
			return;
		}

		this.contentWriter.AddIndexedValue(dictionary, level, name, caption, target);
	}

	public void AppendContent(string name)
	{
		this.contentWriter.OpenNode(name);
	}

	public void FlushContent()
	{
		this.contentWriter.CloseNode();
	}

	/// <summary>
	/// Copies depended outputs of the specified document to this document.
	/// </summary>
	public void MergeDocument(Document2 source)
	{
		if (source == null)
		{
			return;
		}
		// A null source is ignored; the source's content-writer output is merged using this
		// document's registry.
		this.contentWriter.MergeFrom(source.contentWriter, this.GetObjectRegistry());

		// If the source embeds files and has output, this document emits content-writer output on
		// save even when its own embedsFiles is false.
		if (source.embedsFiles && source.contentWriter.HasContent())
		{
			this.hasAttachedOutputs = true;
		}
		// The rest runs only for a loaded source whose catalog has one particular entry.
		if (source.isLoaded && source.reader != null && source.reader.GetTrailerDictionary() != null && source.reader.GetTrailerDictionary().GetItem(StringResolver.Decode(-75572348)) != null)
		{
			// Collects the replacements the registry holds for the source pages; a page with no
			// replacement, or whose replacement is the page itself, is skipped, so only copies
			// that belong to this document are cleaned.
			List<NamedObjectTable> list = new List<NamedObjectTable>();
			for (int i = 0; i < source.GetPageTree().Count; i++)
			{
				NamedObjectTable copy = this.GetObjectRegistry().GetReplacement(source.GetPageTree()[i] as PdfObject) as NamedObjectTable;
				if (copy != null && (object)copy != (object)source.GetPageTree()[i])
				{
					list.Add(copy);
				}
			}
			// Entries are cleared on the copies before the template is applied, and applying it
			// successfully also marks attached output.
			Document2.ClearOutlineActions(list, source.reader);
			if (this.contentWriter.ApplyTemplate(source.reader, source.reader.GetTrailerDictionary(), this.GetObjectRegistry(), false))
			{
				this.hasAttachedOutputs = true;
			}
		}
	}

	/// <summary>
	/// Removes the actions of the copied objects and of their nested entries.
	/// </summary>
	private static void ClearOutlineActions(List<NamedObjectTable> objects, PdfWriter writer)
	{
		// For each dictionary, removes one named entry, removes a second named entry from every
		// dictionary in one of its arrays, and walks one sub-dictionary with ClearNestedActions;
		// the writer resolves indirect values at each step.
		foreach (NamedObjectTable dictionary in objects)
		{
			if (dictionary.ContainsName(StringResolver.Decode(-75572401)))
			{
				dictionary.RemoveNamed(StringResolver.Decode(-75572401));
			}
			PdfArray array = writer.WriteObject(dictionary.GetItem(StringResolver.Decode(-75575491))) as PdfArray;
			if (array != null)
			{
				foreach (PdfObject item in array)
				{
					NamedObjectTable entry = writer.WriteObject(item) as NamedObjectTable;
					if (entry != null && entry.ContainsName(StringResolver.Decode(-75572440)))
					{
						entry.RemoveNamed(StringResolver.Decode(-75572440));
					}
				}
			}
			Document2.ClearNestedActions(writer.WriteObject(dictionary.GetItem(StringResolver.Decode(-75517609))) as NamedObjectTable, writer, 0);
		}
	}

	private static void ClearNestedActions(NamedObjectTable dictionary, PdfWriter writer, int depth)
	{
		// Recursion stops past depth 16, which bounds the work on cyclic or very deep structures.
		if (dictionary == null || depth > 16)
		{
			return;
		}

		NamedObjectTable children = writer.WriteObject(dictionary.GetItem(StringResolver.Decode(-75517593))) as NamedObjectTable;
		if (children == null)
		{
			return;
		}

		// Only values under name keys that resolve to streams are cleaned and descended into; each
		// such stream loses the same entry as the top-level dictionaries.
		foreach (object key in children.GetKeys())
		{
			ObjectUri name = key as ObjectUri;
			BufferedPayload stream = (name != null) ? writer.WriteObject(children[name]) as BufferedPayload : null;
			if (stream != null)
			{
				if (stream.ContainsName(StringResolver.Decode(-75572401)))
				{
					stream.RemoveNamed(StringResolver.Decode(-75572401));
				}

				Document2.ClearNestedActions(writer.WriteObject(stream.GetItem(StringResolver.Decode(-75517609))) as NamedObjectTable, writer, depth + 1);
			}
		}
	}

	public void WriteLabel(PdfPage2 page, object pdfDocument, string wasPageMoved, string name)
	{
		NamedObjectTable pageDictionary = page as NamedObjectTable;
		if (pageDictionary == null)
		{
			return;
		}
		NamedObjectTable documentDictionary = pdfDocument as NamedObjectTable;
		if (documentDictionary == null)
		{
			return;
		}
		// Both the page and the document argument must be dictionaries; otherwise the call does
		// nothing.
		this.contentWriter.AddFieldValue(pageDictionary, documentDictionary, wasPageMoved, name);
	}

	internal void WriteBlock(DocumentPage page, DrawingElement element)
	{
		if (null == page || null == element)
		{
			return;
		}
		// Elements without a resource table or an owner writer are skipped.
		if (null == element.GetResourceTable() || null == element.GetOwnerWriter())
		{
			return;
		}
		this.contentWriter.AddBinding(page, element, element.GetOwnerWriter(), element.GetResourceTable());
	}

	internal void TrackAnnotation(DrawingElement element)
	{
		// Elements without an owner writer are not tracked.
		if (null == element || null == element.GetOwnerWriter())
		{
			return;
		}
		if (null == this.trackedElements)
		{
			this.trackedElements = new List<DrawingElement>();
		}
		this.trackedElements.Add(element);
	}

	public string GetContentKeywords()
	{
		return this.contentWriter.GetCaption();
	}

	public void SetContentKeywords(string value)
	{
		this.contentWriter.SetCaption(value);
	}

	public string GetContentTitle()
	{
		// GetContentTitle reads and SetContentAuthor writes the same scope value of the content
		// writer, while keywords map to its caption.
		return this.contentWriter.GetScope();
	}

	public void SetContentAuthor(string value)
	{
		this.contentWriter.SetScope(value);
	}

	/// <summary>
	/// Adds XMP metadata.
	/// </summary>
	internal void SetMetadataTitle(string xmp)
	{
		// Only a PdfAXmpBuilder accepts entries; any other XMP object is skipped silently, unlike
		// AddMetadataEntry, which throws.
		PdfAXmpBuilder builder = this.GetDocumentInfo().XmpMetadata() as PdfAXmpBuilder;
		if (builder != null)
		{
			builder.AddMetadataEntries(xmp);
		}
	}

	/// <summary>
	/// Updates XMP metadata with the specified metadata.
	/// </summary>
	public void AddMetadataEntry(string title, string author, string subject, IDictionary<string, string> customMetadata)
	{
		PdfAXmpBuilder builder = this.GetDocumentInfo().XmpMetadata() as PdfAXmpBuilder;
		if (builder == null)
		{
			throw new Exception(StringResolver.Decode(-75915649));
		}
		builder.AddDescriptionNode(title, author, subject, customMetadata);
	}

	public bool GetIsMerged()
	{
		return this.isMerged;
	}

	public void SetIsMerged(bool value)
	{
		this.isMerged = value;
	}

	/// <summary>
	/// Adds event handler that gets invoked when a page is added.
	/// </summary>
	public void AddPageInsertedHandler(ItemEventHandler handler)
	{
		// Lock-free add: the handler is combined into a new delegate, which CompareExchange
		// publishes only if the field still holds previous; if another thread changed it
		// meanwhile, the returned value differs and the loop retries with it. The other Add and
		// Remove methods follow the same pattern.
		ItemEventHandler current = this.pageInserted;
		ItemEventHandler previous;
		do
		{
			previous = current;
			ItemEventHandler value = (ItemEventHandler)Delegate.Combine(previous, handler);
			current = Interlocked.CompareExchange<ItemEventHandler>(ref this.pageInserted, value, previous);
		}
		while (current != previous);
	}

	/// <summary>
	/// Removes event handler that gets invoked when a page is added.
	/// </summary>
	public void RemovePageInsertedHandler(ItemEventHandler handler)
	{
		// Same retry loop using Delegate.Remove; removing a handler that is not present leaves the
		// list unchanged.
		ItemEventHandler current = this.pageInserted;
		ItemEventHandler previous;
		do
		{
			previous = current;
			ItemEventHandler value = (ItemEventHandler)Delegate.Remove(previous, handler);
			current = Interlocked.CompareExchange<ItemEventHandler>(ref this.pageInserted, value, previous);
		}
		while (current != previous);
	}

	internal void AddDocumentSavedHandler(ActionWrapper handler)
	{
		ActionWrapper current = this.documentSaved;
		ActionWrapper previous;
		do
		{
			previous = current;
			ActionWrapper value = (ActionWrapper)Delegate.Combine(previous, handler);
			current = Interlocked.CompareExchange<ActionWrapper>(ref this.documentSaved, value, previous);
		}
		while (current != previous);
	}

	internal void RemoveDocumentSavedHandler(ActionWrapper handler)
	{
		ActionWrapper current = this.documentSaved;
		ActionWrapper previous;
		do
		{
			previous = current;
			ActionWrapper value = (ActionWrapper)Delegate.Remove(previous, handler);
			current = Interlocked.CompareExchange<ActionWrapper>(ref this.documentSaved, value, previous);
		}
		while (current != previous);
	}

	internal void AddBeforeWriteHandler(Callback handler)
	{
		Callback current = this.beforeWrite;
		Callback previous;
		do
		{
			previous = current;
			Callback value = (Callback)Delegate.Combine(previous, handler);
			current = Interlocked.CompareExchange<Callback>(ref this.beforeWrite, value, previous);
		}
		while (current != previous);
	}

	internal void RemoveBeforeWriteHandler(Callback handler)
	{
		Callback current = this.beforeWrite;
		Callback previous;
		do
		{
			previous = current;
			Callback value = (Callback)Delegate.Remove(previous, handler);
			current = Interlocked.CompareExchange<Callback>(ref this.beforeWrite, value, previous);
		}
		while (current != previous);
	}

	internal void AddAfterWriteHandler(Callback handler)
	{
		Callback current = this.afterWrite;
		Callback previous;
		do
		{
			previous = current;
			Callback value = (Callback)Delegate.Combine(previous, handler);
			current = Interlocked.CompareExchange<Callback>(ref this.afterWrite, value, previous);
		}
		while (current != previous);
	}

	internal void RemoveAfterWriteHandler(Callback handler)
	{
		Callback current = this.afterWrite;
		Callback previous;
		do
		{
			previous = current;
			Callback value = (Callback)Delegate.Remove(previous, handler);
			current = Interlocked.CompareExchange<Callback>(ref this.afterWrite, value, previous);
		}
		while (current != previous);
	}

	/// <summary>
	/// Adds the output intent with its color profile to the trailer.
	/// </summary>
	private void AddOutputIntent()
	{
		// Builds one intent dictionary with a profile stream that holds the bytes from
		// GetOutputIntentProfile and an entry with value 3, and stores it as a one-element array
		// under the catalog's intents key, replacing any earlier array.
		NamedObjectTable intent = new NamedObjectTable();

		BufferedPayload profile = new BufferedPayload();
		profile[StringResolver.Decode(-75685673)] = new FixedValue(3L);
		profile.SetBytes(this.GetOutputIntentProfile());
		intent[StringResolver.Decode(-75567120)] = new WrappedSource(profile);
		intent[StringResolver.Decode(-75619286)] = new TextString(StringResolver.Decode(-75567517));
		intent[StringResolver.Decode(-75567141)] = new TextString(string.Empty);
		intent[StringResolver.Decode(-75567589)] = new TextString(StringResolver.Decode(-75915732));
		intent[StringResolver.Decode(-75567123)] = new TextString(string.Empty);
		intent[StringResolver.Decode(-75685778)] = new ObjectUri(StringResolver.Decode(-75567605));
		intent[StringResolver.Decode(-75527449)] = new ObjectUri(StringResolver.Decode(-75567564));

		PdfArray intents = new PdfArray();
		intents.AddItem(intent);

		this.GetTrailer()[StringResolver.Decode(-75567208)] = intents;
	}

	/// <summary>
	/// Opens existing document.
	/// </summary>
	public static Document2 CreateFromFile(string path)
	{
		return new Document2(path);
	}

	/// <summary>
	/// Opens existing password protected document.
	/// </summary>
	public static Document2 OpenWithPassword(string path, string password)
	{
		return new Document2(path, password);
	}

	/// <summary>
	/// Opens existing document.
	/// </summary>
	public static Document2 CreateFromStream(Stream stream)
	{
		return new Document2(stream);
	}

	/// <summary>
	/// Opens existing password protected document.
	/// </summary>
	public static Document2 OpenStreamWithPassword(Stream stream, string password)
	{
		return new Document2(stream, password);
	}

	/// <summary>
	/// Creates empty document.
	/// </summary>
	public static Document2 CreateEmpty()
	{
		return new Document2();
	}

	/// <summary>
	/// Merges documents.
	/// </summary>
	/// <param name="output">Path of created file.</param>
	/// <param name="inputs">Array of paths to files to merge.</param>
	public static void MergeFilesToFile(string output, string[] inputs)
	{
		// All arguments are checked before any file is opened.
		if (output == null)
		{
			throw new Exception(StringResolver.Decode(-75915719));
		}
		if (inputs == null)
		{
			throw new Exception(StringResolver.Decode(-75915312));
		}
		if (inputs.Length == 0)
		{
			throw new Exception(StringResolver.Decode(-75915378));
		}

		Document2 document = Document2.MergeFiles(inputs);
		if (document != null)
		{
			// Owning the children makes Dispose3 below also dispose every source document opened
			// during the merge.
			document.SetOwnsChildren(true);
		}
		// The true argument puts the evaluation text, when it is drawn at all, on every page
		// instead of the last one.
		document.SaveToFile(output, true);
		document.Dispose3();
	}

	/// <summary>
	/// Merges documents.
	/// </summary>
	/// <param name="inputs">Array of paths to files to merge.</param>
	public static Document2 MergeFiles(string[] inputs)
	{
		if (inputs == null)
		{
			throw new Exception(StringResolver.Decode(-75915370));
		}
		if (inputs.Length == 0)
		{
			throw new Exception(StringResolver.Decode(-75915378));
		}

		// Folds the inputs: the first AppendFile call receives null and creates the result, and
		// each later call extends it. Example: three paths give one result document with three
		// entries in its sub-document list.
		Document2 document = null;

		foreach (string filePath in inputs)
		{
			document = Document2.AppendFile(document, filePath);
		}

		return document;
	}

	/// <summary>
	/// Merges documents.
	/// </summary>
	/// <param name="output">Output stream.</param>
	/// <param name="inputs">Array of streams to merge.</param>
	public static void SaveMergedStreams(Stream output, Stream[] inputs)
	{
		if (output == null)
		{
			throw new Exception(StringResolver.Decode(-75915445));
		}
		if (inputs == null)
		{
			throw new Exception(StringResolver.Decode(-75915412));
		}
		if (inputs.Length == 0)
		{
			throw new Exception(StringResolver.Decode(-75915513));
		}

		Document2 document = Document2.MergeStreams(inputs);
		if (document != null)
		{
			document.SetOwnsChildren(true);
		}
		document.WriteToStream(output, true);
		document.Dispose3();
	}

	/// <summary>
	/// Merges documents.
	/// </summary>
	/// <param name="inputs">Array of streams to merge.</param>
	public static Document2 MergeStreams(Stream[] inputs)
	{
		if (inputs == null)
		{
			throw new Exception(StringResolver.Decode(-75915412));
		}
		if (inputs.Length == 0)
		{
			throw new Exception(StringResolver.Decode(-75915513));
		}

		Document2 document = null;
		foreach (Stream stream in inputs)
		{
			document = Document2.AppendStream(document, stream);
		}
		return document;
	}

	/// <summary>
	/// Inserts the document to document.
	/// </summary>
	/// <param name="document">Document being modified.</param>
	/// <param name="path">Path of document inserted.</param>
	/// <returns>Resultant document.</returns>
	public static Document2 AppendFile(Document2 document, string path)
	{
		return Document2.AppendPages(document, path, 0);
	}

	/// <summary>
	/// Inserts the document to document.
	/// </summary>
	/// <param name="document">Document being modified.</param>
	/// <param name="path">Path to document inserted.</param>
	/// <param name="index">Index of the first page to insert.</param>
	/// <returns>Resultant document.</returns>
	public static Document2 AppendPages(Document2 document, string path, int index)
	{
		// Index 0 starts at the first page, and a count of -1 means every page from index on.
		return Document2.AppendPageRange(document, path, index, -1);
	}

	/// <summary>
	/// Inserts the document to document.
	/// </summary>
	/// <param name="document">Document being modified.</param>
	/// <param name="path">Path to document inserted.</param>
	/// <param name="index">Index of the first page to insert.</param>
	/// <param name="count">Pages count.</param>
	/// <returns>Resultant document.</returns>
	public static Document2 AppendPageRange(Document2 document, string path, int index, int count)
	{
		return Document2.AppendPagesFromFile(document, null, path, index, count);
	}

	/// <summary>
	/// Inserts the document to document.
	/// </summary>
	/// <param name="document">Document being modified.</param>
	/// <param name="passwordOwner">Document password.</param>
	/// <param name="path">Path to document inserted.</param>
	/// <param name="index">Index of the first page to insert.</param>
	/// <param name="count">Pages count.</param>
	/// <returns>Resultant document.</returns>
	public static Document2 AppendPagesFromFile(Document2 document, string passwordOwner, string path, int index, int count)
	{
		if (path == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}

		// The file is opened read-only with read sharing and is closed after the stream overload
		// returns.
		Stream stream = new FileStream(path, FileMode.Open, FileAccess.Read, FileShare.Read);
		Document2 result = Document2.AppendPagesFromStream(document, passwordOwner, stream, index, count);
		stream.Close();
		return result;
	}

	/// <summary>
	/// Inserts the document to document.
	/// </summary>
	/// <param name="document">Document being modified.</param>
	/// <param name="stream">Stream of document inserted.</param>
	/// <returns>Resultant document.</returns>
	public static Document2 AppendStream(Document2 document, Stream stream)
	{
		return Document2.AppendStreamPages(document, stream, 0);
	}

	/// <summary>
	/// Inserts the document to document.
	/// </summary>
	/// <param name="document">Document being modified.</param>
	/// <param name="stream">Stream of document inserted.</param>
	/// <param name="index">Index of the first page to insert.</param>
	/// <returns>Resultant document.</returns>
	public static Document2 AppendStreamPages(Document2 document, Stream stream, int index)
	{
		return Document2.AppendStreamPageRange(document, stream, index, -1);
	}

	/// <summary>
	/// Inserts the document to document.
	/// </summary>
	/// <param name="document">Document being modified.</param>
	/// <param name="stream">Stream of document inserted.</param>
	/// <param name="index">Index of the first page to insert.</param>
	/// <param name="count">Pages count.</param>
	/// <returns>Resultant document.</returns>
	public static Document2 AppendStreamPageRange(Document2 document, Stream stream, int index, int count)
	{
		return Document2.AppendPagesFromStream(document, null, stream, index, count);
	}

	/// <summary>
	/// Inserts the document to document.
	/// </summary>
	/// <param name="document">Document being modified.</param>
	/// <param name="passwordOwner">Document password.</param>
	/// <param name="stream">Stream of document inserted.</param>
	/// <param name="index">Index of the first page to insert.</param>
	/// <param name="count">Pages count.</param>
	/// <returns>Resultant document.</returns>
	public static Document2 AppendPagesFromStream(Document2 document, string passwordOwner, Stream stream, int index, int count)
	{
		// A null stream or a negative index throws; an index past the last page processes no
		// pages.
		if (stream == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (index < 0)
		{
			throw new Exception(StringResolver.Decode(-75915475));
		}

		// A null document starts a new one, which is how the first step of a merge creates the
		// result.
		if (document == null)
		{
			document = new Document2();
		}

		Document2 source;
		// The source is parsed with a password only when one is given.
		if (passwordOwner == null)
		{
			source = new Document2(stream);
		}
		else
		{
			source = new Document2(stream, passwordOwner);
		}

		int position = index;
		int copied = 0;
		// The limit is the source's page count when count is negative. Example: index 2, count 3
		// and a source of 4 pages process positions 2 and 3, and the loop then stops at the end of
		// the source.
		int limit = (count < 0) ? source.GetPageTree().Count : count;
		while (position < source.GetPageTree().Count && copied < limit)
		{
			// Each selected source page is passed to the destination page tree's IndexOf.
			document.GetPageTree().IndexOf(source.GetPageTree()[position]);
			position++;
			copied++;
		}
		// Outlines and layers come along only when the whole source is taken: index 0 with a limit
		// equal to its page count, so count -1 or an exact count qualify. Failures in either step
		// are swallowed and leave the pages in place.
		if (index == 0 && limit == source.GetPageTree().Count)
		{
			try
			{
				// Enumerates the source outline items and adds each to the destination outlines;
				// the enumerator is disposed when it implements IDisposable.
				IItemSource enumerator = source.GetImageResources().GetEnumerator();
				try
				{
					while (enumerator.MoveNext())
					{
						NativeBookmark current = enumerator.CurrentNode();
						document.GetImageResources().AddItem(current);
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
			}
			catch
			{
			}
			try
			{
				document.ImportFormFields(source);
			}
			catch
			{
			}
		}
		// The file overload closes this stream right after returning, and the source only drops
		// its reference to it; the source is listed once so that Dispose3 can release it when
		// ownsChildren is set.
		source.ClearStream();
		if (!document.GetSubDocuments().Contains(source))
		{
			document.GetSubDocuments().Add(source);
		}
		return document;
	}

	/// <summary>
	/// Splits PDF file into multiple.
	/// </summary>
	/// <param name="sourcePath">Path to source.</param>
	/// <param name="destinationPath">Path to destination.</param>
	/// <param name="startPageNumber">Start page number for naming.</param>
	public static void SplitToFiles(string sourcePath, string destinationPath, int startPageNumber)
	{
		if (sourcePath == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (destinationPath == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		// The destination path is later used as a composite format string with the page number as
		// argument 0. A path that does not match the pattern is rebuilt: without a dot it is
		// combined with a second piece, otherwise it becomes the part before the last dot, an
		// inserted piece and the extension.
		Regex regex = new Regex(StringResolver.Decode(-75568258), RegexOptions.Compiled);
		Document2 document = new Document2(sourcePath);
		if (!regex.Match(destinationPath).Success)
		{
			int dot = destinationPath.LastIndexOf('.');
			if (dot < 0)
			{
				destinationPath = string.Format(StringResolver.Decode(-75609268), destinationPath, StringResolver.Decode(-75568382));
			}
			else
			{
				destinationPath = string.Format(StringResolver.Decode(-75568356), destinationPath.Substring(0, dot), StringResolver.Decode(-75734162), destinationPath.Substring(dot, destinationPath.Length - dot));
			}
		}
		// Each page becomes its own document, saved with Save under the formatted name. Example:
		// startPageNumber 1 and 3 pages give the format arguments 1, 2 and 3.
		int count = document.GetPageTree().Count;
		for (int i = 0; i < count; i++)
		{
			Document2 part = new Document2();
			part.GetPageTree().IndexOf(document.GetPageTree()[i]);
			part.Save(string.Format(destinationPath, i + startPageNumber));
		}
	}

	/// <summary>
	/// Copies pages of the source document to the destination document.
	/// </summary>
	/// <param name="source">Source document.</param>
	/// <param name="destination">Destination document.</param>
	/// <param name="startPageIndex">Start page index.</param>
	/// <param name="count">Pages count.</param>
	/// <returns>Resultant document.</returns>
	public static Document2 CopyPages(Document2 source, Document2 destination, int startPageIndex, int count)
	{
		if (source == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (destination == null)
		{
			destination = new Document2();
		}
		// The loop stops at the end of the source, so a count that runs past it copies fewer
		// pages; a null destination starts a new document.
		for (int i = startPageIndex; i < startPageIndex + count && i < source.GetPageTree().Count; i++)
		{
			destination.GetPageTree().IndexOf(source.GetPageTree()[i]);
		}
		return destination;
	}

	/// <summary>
	/// Saves output to file.
	/// </summary>
	/// <param name="filePath">Path to file.</param>
	public void Save(string filePath)
	{
		this.SaveToFile(filePath, false);
	}

	/// <summary>
	/// Saves output to file.
	/// </summary>
	/// <param name="filePath">Path to file.</param>
	/// <param name="allPages">Whether the evaluation text is drawn on all pages.</param>
	public void SaveToFile(string filePath, bool allPages)
	{
		// Null and empty paths throw, a missing directory is created, and an existing read-only
		// file throws before anything is written.
		if (filePath == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}

		if (filePath.Length == 0)
		{
			throw new Exception(StringResolver.Decode(-75891585));
		}

		string fullPath = Path.GetFullPath(filePath);

		string directoryName = Path.GetDirectoryName(fullPath);
		if (!Directory.Exists(directoryName))
		{
			Directory.CreateDirectory(directoryName);
		}

		if (File.Exists(fullPath) && ((File.GetAttributes(fullPath) & FileAttributes.ReadOnly) != 0))
		{
			throw new Exception(StringResolver.Decode(-75916065));
		}

		// FileMode.Create truncates an existing file, and the stream is closed even when writing
		// fails.
		FileStream stream = new FileStream(filePath, FileMode.Create, FileAccess.ReadWrite, FileShare.Read);
		try
		{
			this.WriteToStream(stream, allPages);
		}
		finally
		{
			stream.Close();
		}
	}

	public void SaveToStream(Stream stream)
	{
		// With allPages false, any evaluation text goes only on the last page.
		this.WriteToStream(stream, false);
	}

	/// <summary>
	/// Saves output to stream.
	/// </summary>
	/// <param name="stream">Output.</param>
	/// <param name="allPages">Whether the evaluation text is drawn on all pages.</param>
	public void WriteToStream(Stream stream, bool allPages)
	{
		if (stream == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}

		// Evaluation text is drawn only when LicenseGuard reports evaluation mode and CheckLicense
		// returns true, and never for documents opened by LoadFromStream; a drawing failure is
		// rethrown with its message.
		if (!this.isLoadedFromStream && LicenseGuard.IsEvaluation && LicenseGuard.CheckLicense())
		{
			try
			{
				this.WriteWatermark(LicenseGuard.EvaluationMessage, allPages);
			}
			catch (Exception ex)
			{
				throw new Exception(string.Format(StringResolver.Decode(-75916046), ex.Message));
			}
		}

		// For a loaded document, a linearized source or pending content-writer output forces a
		// rebuild instead of the verbatim copy that OnBeforeWrite would otherwise do.
		if (this.reader != null)
		{
			this.needsRefresh = (this.needsRefresh || this.reader.IsLinearized());
			if (this.isLoaded)
			{
				if ((this.embedsFiles || this.hasAttachedOutputs) && this.contentWriter.HasContent())
				{
					this.needsRefresh = true;
				}
			}
		}

		// The writer is disposed after WriteDocument whether writing succeeds or fails.
		CompressingWriter writer = new CompressingWriter(stream);
		try
		{
			writer.SetCurrentSink(this);

			// set compression mode
			writer.AddFilterKind(this.compressionFormat);

			// write document
			this.WriteDocument(writer);
		}
		finally
		{
			((IDisposable)writer).Dispose();
		}
	}

	/// <summary>
	/// Saves document to stream.
	/// </summary>
	/// <param name="writer">Writer.</param>
	/// <returns>Wrote bytes count.</returns>
	internal long WriteDocument(CompressingWriter writer)
	{
		if (writer == null)
		{
			throw new Exception(StringResolver.Decode(-75901133));
		}
		// A document can be written only once; a second call throws after isWritten was set below.
		if (this.isWritten)
		{
			throw new Exception(StringResolver.Decode(-75916117));
		}
		// Archival levels reject a document whose content source carries encryption settings, and
		// PDF/A-3a requires embedsFiles.
		if (Document2.IsArchival(this.conformanceLevel) && this.contentSource != null && this.contentSource.HasEditor())
		{
			throw new Exception(StringResolver.Decode(-75915893));
		}
		if (this.conformanceLevel == PdfConformance2.Pdf_A_3a && !this.embedsFiles)
		{
			throw new Exception(StringResolver.Decode(-75916006));
		}

		// creates empty page to allow reload
		if (!this.isLoadedFromStream && this.GetPageTree().Count == 0)
		{
			// Documents from LoadFromStream are exempt from getting a page added.
			this.AddPage();
		}

		StateChangedEventArgs args = new StateChangedEventArgs(writer);
		// Before-write handlers run first; loaded documents register OnBeforeWrite here, which may
		// copy the source file or rebuild the trailer. If a handler marks the arguments handled,
		// nothing is written, 0 is returned and isWritten stays false.
		this.RaiseBeforeWrite(args);
		if (args.Handled())
		{
			return 0L;
		}

		this.isWritten = true;

		// The start position lets the method return the byte count of this write, from the header
		// to the last object.
		long position = writer.GetPosition();
		this.WriteHeader(writer);
		// After-write handlers see the writer right after the header, before any object is
		// written.
		this.RaiseAfterWrite(args);
		if (this.embedsFiles || this.hasAttachedOutputs)
		{
			// For a loaded source with the particular catalog entry, page dictionaries are cleaned
			// as in MergeDocument and the template is applied without a registry before the
			// content writer emits.
			if (this.isLoaded && this.contentWriter.HasContent() && this.reader != null && this.reader.GetTrailerDictionary() != null && this.reader.GetTrailerDictionary().GetItem(StringResolver.Decode(-75572348)) != null)
			{
				List<NamedObjectTable> list = new List<NamedObjectTable>();
				for (int i = 0; i < this.GetPageTree().Count; i++)
				{
					NamedObjectTable page = this.GetPageTree()[i] as NamedObjectTable;
					if (page != null)
					{
						list.Add(page);
					}
				}
				Document2.ClearOutlineActions(list, this.reader);
				this.contentWriter.ApplyTemplate(this.reader, this.reader.GetTrailerDictionary(), null, true);
			}
			this.contentWriter.Emit(this, this.embedsFiles);
		}

		// Fix-ups run in this order before objects are written: annotation flags for every
		// archival level, then the PDF/A-3a codec or the PDF/A-1b walk over the tracked elements.
		if (Document2.IsArchival(this.conformanceLevel))
		{
			this.SetAnnotationPrintFlags();
		}

		if (this.conformanceLevel == PdfConformance2.Pdf_A_3a)
		{
			TextPayloadCodec.Apply(this.trackedElements);
		}

		if (this.conformanceLevel == PdfConformance2.Pdf_A_1b)
		{
			PdfAnnotationWalker.WalkRoots(this.trackedElements);
		}

		// All registered objects are written here, and the saved handlers then receive the writer.
		this.GetObjectRegistry().WriteObjects(writer);

		StreamEventArgs savedArgs = new StreamEventArgs(writer);
		this.RaiseDocumentSaved(savedArgs);
		return writer.GetPosition() - position;
	}

	/// <summary>
	/// Draws the specified text in red in the middle of the last page or of all pages.
	/// </summary>
	private void WriteWatermark(string text, bool allPages)
	{
		// Null or empty text throws.
		if (null == text || string.Empty == text)
		{
			throw new Exception(StringResolver.Decode(-75916655));
		}

		Font2 font = null;
		// Standard conformance without embedded files uses the built-in bold Helvetica; every
		// other case creates a 14 pt bold font through AddFontWithOptions.
		if (PdfConformance2.Standard == this.GetConformanceLevel() && !this.embedsFiles)
		{
			font = this.GetFontLibrary().AddWithSharedFont(StandardFontFace.HelveticaBold);
		}
		else
		{
			font = this.GetFontLibrary().AddFontWithOptions(new Font(StringResolver.Decode(-75753657), 14f, FontStyle.Bold, GraphicsUnit.Point), true);
		}
		font.SetFontSize(14f);

		if (!allPages)
		{
			// Single-page mode places a layout item across the full content width of the last
			// page, starting at half its content height and as tall as the font size, and draws
			// the text centered in red inside it. Example: a content height of 800 puts the band
			// at y 400, 14 units tall.
			LayoutItem2 item = this.GetPageLayout().AddBoundedItem(new RectangleF(0f, this.GetLastPage().GetContentHeight() / 2f, this.GetLastPage().GetContentWidth(), font.Size()));
			SizeF size = new SizeF(item.Width(), item.Height());
			RenderContext2 state = this.CreateGraphicsState();
			state.SetHorizontalAlign(HorizontalAlign2.Center);
			state.SetColor(new ColorValue(Color.Red));
			item.GetRenderSurface().DrawStringInBoxStyled(0f, 0f, size.Width, size.Height, text, font, state);
		}
		else
		{
			// The same red centered style is reused for every page.
			RenderContext2 state = this.CreateGraphicsState();
			state.SetHorizontalAlign(HorizontalAlign2.Center);
			state.SetColor(new ColorValue(Color.Red));

			IItemEnumerator enumerator = this.GetPageTree().GetEnumerator();
			try
			{
				while (enumerator.MoveNext())
				{
					PdfPage2 page = enumerator.CurrentItem();

					// With embedsFiles, each page renderer gets Restore before the drawing and
					// SaveState after it.
					if (this.embedsFiles)
					{
						page.GetRenderer().Restore();
					}
					page.GetRenderer().DrawStringInBoxStyled(0f, page.GetContentHeight() / 2f, page.GetContentWidth(), font.Size(), text, font, state);

					if (this.embedsFiles)
					{
						page.GetRenderer().SaveState();
					}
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
		}
	}

	/// <summary>
	/// Creates document outline.
	/// </summary>
	/// <param name="title">Outline title.</param>
	/// <param name="target">Action target.</param>
	/// <returns>Document outline.</returns>
	public NativeBookmark AddNamedReference(string title, ActionTarget target)
	{
		// Null or empty titles and a null target throw; the item is appended to the outline
		// collection from GetImageResources, which is created on first use.
		if (null == title)
		{
			throw new Exception(StringResolver.Decode(-75916727));
		}
		if (string.Empty == title)
		{
			throw new Exception(StringResolver.Decode(-75916690));
		}
		if (null == target)
		{
			throw new Exception(StringResolver.Decode(-75916788));
		}

		return this.GetImageResources().AppendNamed(title, target);
	}

	/// <summary>
	/// Creates document outline.
	/// </summary>
	/// <param name="title">Outline title.</param>
	/// <param name="action">Action.</param>
	/// <returns>Document outline.</returns>
	public NativeBookmark AddNamedAction(string title, ActionReference action)
	{
		if (null == title)
		{
			throw new Exception(StringResolver.Decode(-75916727));
		}
		if (string.Empty == title)
		{
			throw new Exception(StringResolver.Decode(-75916690));
		}
		if (null == action)
		{
			throw new Exception(StringResolver.Decode(-75916761));
		}

		return this.GetImageResources().AppendNamedWithSource(title, action);
	}

	/// <summary>
	/// Converts color gradient to the shading pattern.
	/// </summary>
	public IGradientBrush CreateGradientBrushWithOptions(Color startColor, Color endColor, LinearGradientMode mode, bool extendStart, bool extendEnd)
	{
		return new GradientFill2(mode, startColor, endColor, extendStart, extendEnd);
	}

	/// <summary>
	/// Converts color gradient to the shading pattern.
	/// </summary>
	public IGradientBrush CreateGradientBrush(Color startColor, Color endColor, LinearGradientMode mode)
	{
		return new GradientFill2(mode, startColor, endColor);
	}

	/// <summary>
	/// Converts color gradient to the shading pattern.
	/// </summary>
	public static IGradientBrush CreateGradient(Color startColor, Color endColor, LinearGradientMode mode)
	{
		return new GradientFill2(mode, startColor, endColor);
	}

	/// <summary>
	/// Creates a drawing state aligned like the view settings.
	/// </summary>
	public RenderContext2 CreateGraphicsState()
	{
		// Reading the alignment goes through GetFontResource, which creates and registers view
		// settings when none exist.
		DefaultPen state = new DefaultPen();
		state.SetHorizontalAlign(this.GetFontResource().GetHorizontalAlign());
		return state;
	}

	/// <summary>
	/// Creates a default drawing state.
	/// </summary>
	public static RenderContext2 NewGraphicsState()
	{
		return new DefaultPen();
	}

	public ColorMode2 GetRenderer()
	{
		return this.colorMode;
	}

	public void SetRenderer(ColorMode2 value)
	{
		this.colorMode = value;
	}

	public IBuffer AddEmptyElement()
	{
		// Each call registers a new graphics-state object; calls never share one.
		GraphicsState2 state = new GraphicsState2();
		this.AddObject(state);
		return state;
	}

	public IBuffer AddElementWithId(int id)
	{
		GraphicsState2 state = new GraphicsState2(id);
		this.AddObject(state);
		return state;
	}

	public IBuffer AddElementWithStyle(int id, BlendMode mode)
	{
		GraphicsState2 state = new GraphicsState2(id, mode);
		this.AddObject(state);
		return state;
	}

	public StructureElement AddTextBlock(PdfPage2 page, ActionTarget target, RectangleF bounds)
	{
		if (page == null)
		{
			throw new Exception(StringResolver.Decode(-75894800));
		}
		if (null == target)
		{
			throw new Exception(StringResolver.Decode(-75916347));
		}

		LinkElement link = new LinkElement(page, bounds, target);
		this.AddObject(link);
		return link;
	}

	public StructureElement AddTextBlockNamed(PdfPage2 page, ActionTarget target, RectangleF bounds, string name)
	{
		if (page == null)
		{
			throw new Exception(StringResolver.Decode(-75894800));
		}
		if (null == target)
		{
			throw new Exception(StringResolver.Decode(-75916347));
		}

		LinkElement link = new LinkElement(page, bounds, target, name);
		this.AddObject(link);
		return link;
	}

	public IStyled AddImageElement(PdfPage2 page, RectangleF bounds)
	{
		if (page == null)
		{
			throw new Exception(StringResolver.Decode(-75894800));
		}

		// For archival levels the note gets a default appearance sized to its bounds, unless it
		// already has one.
		NoteAnnotation note = new NoteAnnotation(bounds, page);
		this.AddObject(note);

		if (Document2.IsArchival(this.conformanceLevel))
		{
			this.AddAttachmentAppearance(note, bounds.Width, bounds.Height);
		}

		return note;
	}

	public IStyled AddImageNamed(PdfPage2 page, RectangleF bounds, string text)
	{
		if (page == null)
		{
			throw new Exception(StringResolver.Decode(-75894800));
		}

		NoteAnnotation note = new NoteAnnotation(bounds, page, text);
		this.AddObject(note);

		if (Document2.IsArchival(this.conformanceLevel))
		{
			this.AddAttachmentAppearance(note, bounds.Width, bounds.Height);
		}

		return note;
	}

	public IAnnotation AddShape(PdfPage2 page, RectangleF bounds, string text)
	{
		if (page == null)
		{
			throw new Exception(StringResolver.Decode(-75894800));
		}

		LinkElement2 link = new LinkElement2(bounds, page, text);
		this.AddObject(link);
		return link;
	}

	public IAttachmentAnnotation AddImageFromFile(PdfPage2 page, RectangleF bounds, string path)
	{
		if (page == null)
		{
			throw new Exception(StringResolver.Decode(-75894800));
		}
		if (path == null)
		{
			throw new Exception(StringResolver.Decode(-75916290));
		}
		if (path.Length == 0)
		{
			throw new Exception(StringResolver.Decode(-75916387));
		}

		FileAttachmentAnnotation2 annotation = null;
		// A missing file gives null rather than an exception; an existing one becomes a registered
		// file entry named after the file and a registered annotation, which archival levels
		// complete with MIME type, relationship and appearance.
		if (File.Exists(path))
		{
			ResourceSource resource = new ResourceSource(path);
			ContentEntry entry = new ContentEntry(Path.GetFileName(path), resource);
			this.AddObject(entry);
			annotation = new FileAttachmentAnnotation2(bounds, page, entry);
			this.AddObject(annotation);
			this.PrepareAttachmentAnnotation(entry, resource, annotation, bounds);
		}
		return annotation;
	}

	public void AddAttachmentFromFile(string path)
	{
		if (path == null)
		{
			throw new Exception(StringResolver.Decode(-75916290));
		}
		if (path.Length == 0)
		{
			throw new Exception(StringResolver.Decode(-75916387));
		}

		// Unlike AddEmbeddedFile, this ignores a missing file silently.
		if (!File.Exists(path))
		{
			return;
		}

		ResourceSource resource = new ResourceSource(path);
		string name = Path.GetFileName(path);
		this.AttachResource(resource, name);
	}

	public void AddAttachment(Stream stream, string name)
	{
		ResourceSource resource = new ResourceSource(stream);
		this.AttachResource(resource, name);
	}

	private void AttachResource(ResourceSource resource, string name)
	{
		if (resource == null)
		{
			throw new Exception(StringResolver.Decode(-75916367));
		}
		if (name == null)
		{
			throw new Exception(StringResolver.Decode(-75894287));
		}
		if (name == string.Empty)
		{
			throw new Exception(StringResolver.Decode(-75894371));
		}

		// The embedded-files tree is looked up in the catalog's names dictionary, where it may be
		// held directly or behind a reference.
		object value = this.GetValue(this.GetTrailer().Outlines(), StringResolver.Decode(-75576719), typeof(Section2));
		Section2 files = null;
		if (value is Section2)
		{
			files = (Section2)value;
		}
		else if (value is WrappedSource)
		{
			files = ((WrappedSource)value).Inner() as Section2;
		}

		// With no tree yet, a sorted one is created, registered and linked into the names
		// dictionary; for a loaded document the catalog also gets a reference to the names
		// dictionary if it lacks one, and both dictionaries are passed to AppendToContent.
		if (files == null)
		{
			files = new Section2();
			files.SetSorted(true);
			this.AddObject(files);
			WrappedSource reference = new WrappedSource(files);
			this.GetTrailer().Outlines().AddNamedItem(StringResolver.Decode(-75576719), reference);
			if (this.reader != null)
			{
				this.reader.AppendToContent(this.GetTrailer().Outlines());
				this.reader.AppendToContent(this.GetTrailer());
				if (!this.GetTrailer().ContainsName(StringResolver.Decode(-75576731)))
				{
					WrappedSource namesReference = new WrappedSource(this.GetTrailer().Outlines());
					this.GetTrailer().SetNamed(StringResolver.Decode(-75576731), namesReference);
				}
			}
			this.embeddedFilesCreated = true;
		}
		else if (this.reader != null && !this.embeddedFilesCreated)
		{
			return;
		}

		this.AddObject(resource);
		ContentEntry entry = new ContentEntry(name, resource);
		this.AddObject(entry);
		// The entry is stored under a unique name, so attaching two files with the same name keeps
		// both.
		files.AddEntry(this.GetUniqueName(files, name), entry);

		// For PDF/A-3 levels, a missing MIME type is taken from the file name, a missing
		// relationship title gets the default, and the entry is listed as an associated file of
		// the catalog.
		if (Document2.IsPdfA3(this.conformanceLevel))
		{
			if (string.IsNullOrEmpty(resource.MimeType()))
			{
				resource.MimeType(Document2.GetMimeType(name));
			}
			if (string.IsNullOrEmpty(entry.Title()))
			{
				entry.Title(StringResolver.Decode(-75576495));
			}

			this.AddAssociatedFile(entry);
		}
	}

	private static bool IsPdfA3(PdfConformance2 level)
	{
		return level == PdfConformance2.Pdf_A_3b || level == PdfConformance2.Pdf_A_3u || level == PdfConformance2.Pdf_A_3a;
	}

	public void AddEmbeddedFile(string path, AttachmentRelationship relationship, string mimeType, string description)
	{
		if (path == null)
		{
			throw new Exception(StringResolver.Decode(-75916290));
		}
		if (path.Length == 0)
		{
			throw new Exception(StringResolver.Decode(-75916387));
		}
		if (!File.Exists(path))
		{
			throw new Exception(StringResolver.Decode(-75916461) + path);
		}

		ResourceSource resource = new ResourceSource(path);
		string name = Path.GetFileName(path);
		this.EmbedResource(resource, name, relationship, mimeType, description);
	}

	public void AddEmbeddedFileStream(Stream stream, string name, AttachmentRelationship relationship, string mimeType, string description)
	{
		if (stream == null)
		{
			throw new Exception(StringResolver.Decode(-75916530));
		}

		ResourceSource resource = new ResourceSource(stream);
		this.EmbedResource(resource, name, relationship, mimeType, description);
	}

	private void EmbedResource(ResourceSource resource, string name, AttachmentRelationship relationship, string mimeType, string description)
	{
		if (resource == null)
		{
			throw new Exception(StringResolver.Decode(-75916367));
		}
		if (name == null)
		{
			throw new Exception(StringResolver.Decode(-75894287));
		}
		if (name == string.Empty)
		{
			throw new Exception(StringResolver.Decode(-75894371));
		}

		// The MIME type is stored as given, even when null, and every embedded file becomes an
		// associated file whatever the conformance level.
		resource.MimeType(mimeType);

		Section2 files = this.GetOrCreateEmbeddedFiles();

		this.AddObject(resource);
		ContentEntry entry = new ContentEntry(name, resource);
		entry.Title(Document2.GetRelationshipName(relationship));
		entry.Caption(description);
		this.AddObject(entry);

		files.AddEntry(this.GetUniqueName(files, name), entry);
		this.AddAssociatedFile(entry);
	}

	private Section2 GetOrCreateEmbeddedFiles()
	{
		object value = this.GetValue(this.GetTrailer().Outlines(), StringResolver.Decode(-75576719), typeof(Section2));
		Section2 result = null;
		if (value is Section2)
		{
			result = (Section2)value;
		}
		else if (value is WrappedSource)
		{
			result = ((WrappedSource)value).Inner() as Section2;
		}

		if (result == null)
		{
			result = new Section2();
			result.SetSorted(true);
			this.AddObject(result);
			WrappedSource reference = new WrappedSource(result);
			this.GetTrailer().Outlines().AddNamedItem(StringResolver.Decode(-75576719), reference);
			if (this.reader != null)
			{
				this.reader.AppendToContent(this.GetTrailer().Outlines());
				this.reader.AppendToContent(this.GetTrailer());
			}
			// Unlike AttachResource, this adds the names reference to the catalog for in-memory
			// documents too, and it uses an existing tree even when the tree came from a loaded
			// file.
			if (!this.GetTrailer().ContainsName(StringResolver.Decode(-75576731)))
			{
				WrappedSource namesReference = new WrappedSource(this.GetTrailer().Outlines());
				this.GetTrailer().SetNamed(StringResolver.Decode(-75576731), namesReference);
			}
			this.embeddedFilesCreated = true;
		}
		return result;
	}

	private void AddAssociatedFile(ContentEntry entry)
	{
		PdfArray files = null;
		// The associated-files array may be direct or behind a reference; a new array is stored
		// directly in the catalog.
		if (this.GetTrailer().ContainsName(StringResolver.Decode(-75519846)))
		{
			object value = this.GetTrailer().GetItem(StringResolver.Decode(-75519846));
			if (value is PdfArray)
			{
				files = (PdfArray)value;
			}
			else if (value is WrappedSource)
			{
				files = ((WrappedSource)value).Inner() as PdfArray;
			}
		}

		if (files == null)
		{
			files = new PdfArray();
			this.GetTrailer().SetNamed(StringResolver.Decode(-75519846), files);
		}

		// Each call appends a reference to the entry, so an entry added twice appears twice.
		files.AddItem(new WrappedSource(entry));
		if (this.reader != null)
		{
			this.reader.AppendToContent(this.GetTrailer());
		}
	}

	private void PrepareAttachmentAnnotation(ContentEntry entry, ResourceSource resource, FileAttachmentAnnotation2 annotation, RectangleF bounds)
	{
		// Only archival levels get a MIME type, a default relationship title, an associated-file
		// listing and an appearance; other levels return at once.
		if (!Document2.IsArchival(this.conformanceLevel) || entry == null)
		{
			return;
		}

		if (resource != null && string.IsNullOrEmpty(resource.MimeType()))
		{
			resource.MimeType(Document2.GetMimeType(entry.Path()));
		}

		if (string.IsNullOrEmpty(entry.Title()))
		{
			entry.Title(StringResolver.Decode(-75576495));
		}
		this.AddAssociatedFile(entry);

		this.AddAttachmentAppearance(annotation, bounds.Width, bounds.Height);
	}

	private void AddAttachmentAppearance(NamedObjectTable annotation, float width, float height)
	{
		// An annotation that already has an appearance is left as it is.
		if (null == annotation || annotation.ContainsName(StringResolver.Decode(-75574937)))
		{
			return;
		}

		CultureInfo invariantCulture = CultureInfo.InvariantCulture;
		// Sizes below 1 are raised to 1, so the bounding box is never empty. Example: width 20 and
		// height 0.4 give a box of 20 by 1.
		float boxWidth = Math.Max(1f, width);
		float boxHeight = Math.Max(1f, height);
		BufferedPayload appearance = new BufferedPayload();
		appearance.SetNamed(StringResolver.Decode(-75527449), new ObjectUri(StringResolver.Decode(-75517593)));
		appearance.SetNamed(StringResolver.Decode(-75527467), new ObjectUri(StringResolver.Decode(-75759573)));
		appearance.SetNamed(StringResolver.Decode(-75622485), new PdfArray(new float[]
		{
			0f,
			0f,
			boxWidth,
			boxHeight
		}));
		appearance.SetNamed(StringResolver.Decode(-75517609), new NamedObjectTable());
		// The content embeds the box size minus 1.5, formatted in the invariant culture so the
		// decimal separator never depends on the locale. Example: a 20 by 1 box yields 18.5 and
		// -0.5 in the text.
		string content = StringResolver.Decode(-75916499)
			+ (boxWidth - 1.5f).ToString(StringResolver.Decode(-75917099), invariantCulture)
			+ StringResolver.Decode(-75665965)
			+ (boxHeight - 1.5f).ToString(StringResolver.Decode(-75917099), invariantCulture)
			+ StringResolver.Decode(-75917087);
		appearance.SetBytes(Encoding.ASCII.GetBytes(content));
		this.AddObject(appearance);

		NamedObjectTable appearances = new NamedObjectTable();
		// The stream is registered and referenced from a new appearance dictionary stored on the
		// annotation.
		appearances.SetNamed(StringResolver.Decode(-75685673), new WrappedSource(appearance));
		annotation.SetNamed(StringResolver.Decode(-75574937), appearances);
	}

	private static string GetMimeType(string path)
	{
		// The extension keeps its dot and is lower-cased, so matching ignores case; a null path or
		// an unknown extension gets the default type.
		string extension;
		if (path == null)
		{
			extension = string.Empty;
		}
		else
		{
			extension = Path.GetExtension(path).ToLowerInvariant();
		}

		string result;
		if (extension == StringResolver.Decode(-75617536))
		{
			result = StringResolver.Decode(-75592928);
		}
		else if (extension == StringResolver.Decode(-75917137))
		{
			result = StringResolver.Decode(-75917288);
		}
		else if (extension == StringResolver.Decode(-75617505))
		{
			result = StringResolver.Decode(-75917130);
		}
		else if (extension == StringResolver.Decode(-75917069))
		{
			result = StringResolver.Decode(-75917241);
		}
		else if (extension == StringResolver.Decode(-75917170) || extension == StringResolver.Decode(-75727507))
		{
			result = StringResolver.Decode(-75917226);
		}
		else if (extension == StringResolver.Decode(-75917179))
		{
			result = StringResolver.Decode(-75917210);
		}
		else if (extension == StringResolver.Decode(-75677670))
		{
			result = StringResolver.Decode(-75917199);
		}
		else if (extension == StringResolver.Decode(-75734255))
		{
			result = StringResolver.Decode(-75602921);
		}
		else if (extension == StringResolver.Decode(-75917168) || extension == StringResolver.Decode(-75917126))
		{
			result = StringResolver.Decode(-75621432);
		}
		else
		{
			result = StringResolver.Decode(-75917272);
		}

		return result;
	}

	private static string GetRelationshipName(AttachmentRelationship relationship)
	{
		// Unlisted values fall back to the same default title that attachments without one
		// receive.
		switch (relationship)
		{
			case AttachmentRelationship.Source:
				return StringResolver.Decode(-75576508);
			case AttachmentRelationship.Data:
				return StringResolver.Decode(-75576503);
			case AttachmentRelationship.Alternative:
				return StringResolver.Decode(-75576389);
			case AttachmentRelationship.Supplement:
				return StringResolver.Decode(-75518411);
			default:
				return StringResolver.Decode(-75576495);
		}
	}

	/// <summary>
	/// Creates a file attachment annotation for specified stream.
	/// </summary>
	public IAttachmentAnnotation AddImageFromStream(PdfPage2 page, RectangleF bounds, Stream stream, string name)
	{
		if (page == null)
		{
			throw new Exception(StringResolver.Decode(-75916853));
		}
		if (stream == null)
		{
			throw new Exception(StringResolver.Decode(-75916530));
		}
		if (name == null)
		{
			throw new Exception(StringResolver.Decode(-75916823));
		}
		if (name == string.Empty)
		{
			throw new Exception(StringResolver.Decode(-75916928));
		}

		// Unlike the path overload, which returns null for a missing file, a stream always
		// produces an annotation.
		FileAttachmentAnnotation2 annotation = null;
		ResourceSource resource = new ResourceSource(stream);
		this.AddObject(resource);
		ContentEntry entry = new ContentEntry(name, resource);
		this.AddObject(entry);
		annotation = new FileAttachmentAnnotation2(bounds, page, entry);
		this.AddObject(annotation);
		this.PrepareAttachmentAnnotation(entry, resource, annotation, bounds);

		return annotation;
	}

	/// <summary>
	/// Creates an audio track for specified file.
	/// </summary>
	public IAudioSource AddImageFileLinked(PdfPage2 page, RectangleF bounds, string path)
	{
		if (page == null)
		{
			throw new Exception(StringResolver.Decode(-75894800));
		}
		if (path == null)
		{
			throw new Exception(StringResolver.Decode(-75916290));
		}
		if (path.Length == 0)
		{
			throw new Exception(StringResolver.Decode(-75916387));
		}

		AudioTrack result = null;
		// A missing file returns null; an existing one is loaded from its full path into a
		// registered audio track.
		if (File.Exists(path))
		{
			path = Path.GetFullPath(path);
			BigEndianTextLoader loader = new BigEndianTextLoader(path);
			result = new AudioTrack(bounds, page, loader);
			this.AddObject(result);
		}
		return result;
	}

	public IHasKind AddFileLinked(PdfPage2 page, RectangleF bounds, string path)
	{
		if (page == null)
		{
			throw new Exception(StringResolver.Decode(-75894800));
		}
		if (path == null)
		{
			throw new Exception(StringResolver.Decode(-75916290));
		}
		if (path.Length == 0)
		{
			throw new Exception(StringResolver.Decode(-75916387));
		}

		LinkShape shape = null;
		// A missing file returns null; otherwise the entry is built from the full path alone, with
		// no resource source, and the shape is registered.
		if (File.Exists(path))
		{
			path = Path.GetFullPath(path);
			ContentEntry entry = new ContentEntry(path);
			shape = new LinkShape(bounds, page, entry);
			this.AddObject(shape);
		}

		return shape;
	}

	/// <summary>
	/// Creates a registered destination on the last page.
	/// </summary>
	public ActionTarget AddPathSegment(DestinationKind kind, PointF point)
	{
		// Uses GetLastPage, so an empty document gains a page; the Pair variants build the same
		// destination without registering it.
		PdfDestination3 destination = new PdfDestination3(this.GetLastPage());
		destination.SetTarget(kind);
		destination.SetTarget(point);
		this.AddObject(destination);
		return destination;
	}

	/// <summary>
	/// Creates a destination on the last page.
	/// </summary>
	public ActionTarget AddPathSegmentPair(DestinationKind kind, PointF point)
	{
		PdfDestination3 destination = new PdfDestination3(this.GetLastPage());
		destination.SetTarget(kind);
		destination.SetTarget(point);
		return destination;
	}

	/// <summary>
	/// Creates a registered destination on the specified page.
	/// </summary>
	public ActionTarget AddPathOnPage(DestinationKind kind, PointF point, PdfPage2 page)
	{
		if (page == null)
		{
			throw new Exception(StringResolver.Decode(-75894800));
		}
		PdfDestination3 destination = new PdfDestination3(page);
		destination.SetTarget(kind);
		destination.SetTarget(point);
		this.AddObject(destination);
		return destination;
	}

	/// <summary>
	/// Creates a destination on the specified page.
	/// </summary>
	public ActionTarget AddPathSegmentOnPage(DestinationKind kind, PointF point, PdfPage2 page)
	{
		if (page == null)
		{
			throw new Exception(StringResolver.Decode(-75894800));
		}
		PdfDestination3 destination = new PdfDestination3(page);
		destination.SetTarget(kind);
		destination.SetTarget(point);
		return destination;
	}

	/// <summary>
	/// Creates a registered destination on the specified page.
	/// </summary>
	public ActionTarget AddPath(PdfPage2 page)
	{
		if (page == null)
		{
			throw new Exception(StringResolver.Decode(-75894800));
		}
		PdfDestination3 destination = new PdfDestination3(page);
		this.AddObject(destination);
		return destination;
	}

	/// <summary>
	/// Creates a destination on the specified page.
	/// </summary>
	public ActionTarget CreatePath(PdfPage2 page)
	{
		if (page == null)
		{
			throw new Exception(StringResolver.Decode(-75894800));
		}
		return new PdfDestination3(page);
	}

	/// <summary>
	/// Creates a registered destination at the point of the specified page.
	/// </summary>
	public ActionTarget AddPathPoint(PdfPage2 page, PointF point)
	{
		if (page == null)
		{
			throw new Exception(StringResolver.Decode(-75894800));
		}
		PdfDestination3 destination = new PdfDestination3(page);
		destination.SetTarget(point);
		this.AddObject(destination);
		return destination;
	}

	/// <summary>
	/// Creates a destination at the point of the specified page.
	/// </summary>
	public ActionTarget AddPathPointPair(PdfPage2 page, PointF point)
	{
		if (page == null)
		{
			throw new Exception(StringResolver.Decode(-75894800));
		}
		PdfDestination3 destination = new PdfDestination3(page);
		destination.SetTarget(point);
		return destination;
	}

	/// <summary>
	/// Sets the page labels of the document.
	/// </summary>
	public void SetPageLabels(int[] indices, string[] styles, string[] prefixes, int[] starts)
	{
		// A null or empty index array removes the page-labels entry. Otherwise one label is built
		// per index, and styles, prefixes and starts, when given, must be at least as long as
		// indices.
		if (indices == null || indices.Length == 0)
		{
			if (this.GetTrailer().ContainsName(StringResolver.Decode(-75569143)))
			{
				this.GetTrailer().RemoveNamed(StringResolver.Decode(-75569143));
			}
		}
		else
		{
			PdfArray nums = new PdfArray();
			for (int n = 0; n < indices.Length; n++)
			{
				NamedObjectTable label = new NamedObjectTable();
				if (styles != null)
				{
					if (!string.IsNullOrEmpty(styles[n]))
					{
						label.AddNamedItem(StringResolver.Decode(-75685778), new ObjectUri(styles[n]));
					}
				}
				if (prefixes != null && !string.IsNullOrEmpty(prefixes[n]))
				{
					label.AddNamedItem(StringResolver.Decode(-75685735), new TextString(prefixes[n]));
				}
				// A start of 1 is left out of the dictionary, and pairs follow the order given.
				// Example: indices {0, 4} produce the array 0, first label, 4, second label.
				if (starts != null && starts[n] != 1)
				{
					label.AddNamedItem(StringResolver.Decode(-75593274), new FixedValue((long)starts[n]));
				}
				nums.AddItem(new FixedValue((long)indices[n]));
				nums.AddItem(label);
			}

			NamedObjectTable labels = new NamedObjectTable();
			labels.AddNamedItem(StringResolver.Decode(-75572397), nums);
			this.GetTrailer().SetNamed(StringResolver.Decode(-75569143), labels);
		}
		if (null != this.reader)
		{
			this.reader.AppendToContent(this.GetTrailer());
		}
	}

	/// <summary>
	/// Merges the page labels of the inserted pages of the source document into this document.
	/// </summary>
	public void ImportPageRange(Document2 source, int index, int count)
	{
		// Nothing changes for a null source, a count of 0 or less, or a source without labels.
		if (source == null || count <= 0)
		{
			return;
		}

		SortedList<int, NamedObjectTable> sourceLabels = Document2.GetPageLabels(source);
		if (sourceLabels.Count == 0)
		{
			return;
		}

		SortedList<int, NamedObjectTable> ownLabels = Document2.GetPageLabels(this);
		SortedList<int, NamedObjectTable> merged = new SortedList<int, NamedObjectTable>();
		// Own labels at or after index are dropped; only those before the insertion point survive.
		foreach (KeyValuePair<int, NamedObjectTable> entry in ownLabels)
		{
			if (entry.Key >= index)
			{
				continue;
			}
			merged[entry.Key] = entry.Value;
		}
		// When there are pages before the insertion point and no label at 0, a default label with
		// start 1 is added so those pages keep a defined style.
		if (index > 0 && !merged.ContainsKey(0))
		{
			merged[0] = Document2.CreateLabel(StringResolver.Decode(-75684883), null, 1L);
		}
		// A source with no label on its first page gets the default label at index, so the
		// inserted pages do not continue the preceding style.
		if (!sourceLabels.ContainsKey(0))
		{
			merged[index] = Document2.CreateLabel(StringResolver.Decode(-75684883), null, 1L);
		}
		// Source labels are shifted by index; those at or beyond count fall outside the inserted
		// range and are dropped.
		foreach (KeyValuePair<int, NamedObjectTable> entry in sourceLabels)
		{
			if (entry.Key >= count)
			{
				continue;
			}
			merged[index + entry.Key] = entry.Value;
		}

		if (index > 0)
		{
			// After the range, numbering resumes from the last label before index, at its start
			// plus the distance to index. Example: own label at 0 with start 1, index 3, count 2,
			// source label at 0 give keys 0 and 3 plus a resume label at 5 with start 1 + (3 - 0)
			// = 4.
			int previous = -1;
			foreach (int key in merged.Keys)
			{
				if (key <= index - 1 && key > previous)
				{
					previous = key;
				}
			}

			NamedObjectTable label = merged[previous];
			ObjectUri style = label.GetItem(StringResolver.Decode(-75685778)) as ObjectUri;
			TextString prefix = label.GetItem(StringResolver.Decode(-75685735)) as TextString;
			FixedValue start = label.GetItem(StringResolver.Decode(-75593274)) as FixedValue;
			long next = (start != null ? start.Value() : 1L) + (long)(index - previous);

			merged[index + count] = Document2.CreateLabel(style != null ? style.GetPath() : null, prefix != null ? prefix.GetValue() : null, next);
		}

		// The SortedList yields keys in ascending order, which a number tree array needs.
		PdfArray nums = new PdfArray();
		foreach (KeyValuePair<int, NamedObjectTable> entry in merged)
		{
			nums.AddItem(new FixedValue((long)entry.Key));
			nums.AddItem(entry.Value);
		}
		NamedObjectTable labels = new NamedObjectTable();
		labels.AddNamedItem(StringResolver.Decode(-75572397), nums);
		this.GetTrailer().SetNamed(StringResolver.Decode(-75569143), labels);
		if (null != this.reader)
		{
			this.reader.AppendToContent(this.GetTrailer());
		}
	}

	/// <summary>
	/// Creates a page label dictionary.
	/// </summary>
	private static NamedObjectTable CreateLabel(string style, string prefix, long start)
	{
		NamedObjectTable label = new NamedObjectTable();
		if (!string.IsNullOrEmpty(style))
		{
			label.AddNamedItem(StringResolver.Decode(-75685778), new ObjectUri(style));
		}
		if (!string.IsNullOrEmpty(prefix))
		{
			label.AddNamedItem(StringResolver.Decode(-75685735), new TextString(prefix));
		}
		if (start != 1)
		{
			label.AddNamedItem(StringResolver.Decode(-75593274), new FixedValue(start));
		}

		return label;
	}

	/// <summary>
	/// Gets the page labels of the specified document.
	/// </summary>
	private static SortedList<int, NamedObjectTable> GetPageLabels(Document2 document)
	{
		SortedList<int, NamedObjectTable> labels = new SortedList<int, NamedObjectTable>();
		NamedObjectTable catalog = document.GetTrailer();
		if (catalog == null || !catalog.ContainsName(StringResolver.Decode(-75569143)))
		{
			return labels;
		}

		NamedObjectTable tree = Document2.ResolveValue(document, catalog.GetItem(StringResolver.Decode(-75569143))) as NamedObjectTable;
		Document2.CollectPageLabels(document, tree, labels, 0);

		return labels;
	}

	/// <summary>
	/// Collects page labels from the specified number tree node.
	/// </summary>
	private static void CollectPageLabels(Document2 document, NamedObjectTable node, SortedList<int, NamedObjectTable> labels, int depth)
	{
		// Recursion stops past depth 32.
		if (null == node || depth > 32)
		{
			return;
		}
		PdfArray nums = Document2.ResolveValue(document, node.GetItem(StringResolver.Decode(-75572397))) as PdfArray;
		if (null != nums)
		{
			for (int j = 0; j + 1 < nums.Count; j += 2)
			{
				FixedValue key = Document2.ResolveValue(document, nums[j]) as FixedValue;
				NamedObjectTable label = Document2.ResolveValue(document, nums[j + 1]) as NamedObjectTable;
				// Keys must be non-negative and fit in an int. Labels are rebuilt through
				// CreateLabel, so a start below 1 becomes 1 and a start of 1 is omitted, and a key
				// seen again later replaces the earlier label.
				if (null != key && null != label && key.Value() >= 0L && key.Value() <= 2147483647L)
				{
					ObjectUri style = Document2.ResolveValue(document, label.GetItem(StringResolver.Decode(-75685778))) as ObjectUri;
					TextString prefix = Document2.ResolveValue(document, label.GetItem(StringResolver.Decode(-75685735))) as TextString;
					FixedValue start = Document2.ResolveValue(document, label.GetItem(StringResolver.Decode(-75593274))) as FixedValue;
					labels[(int)key.Value()] = Document2.CreateLabel(style != null ? style.GetPath() : null, prefix != null ? prefix.GetValue() : null, (start != null && start.Value() >= 1L) ? start.Value() : 1L);
				}
			}
		}
		// Child nodes are visited after this node's own pairs.
		PdfArray kids = Document2.ResolveValue(document, node.GetItem(StringResolver.Decode(-75619268))) as PdfArray;
		if (kids != null)
		{
			for (int k = 0; k < kids.Count; k++)
			{
				Document2.CollectPageLabels(document, Document2.ResolveValue(document, kids[k]) as NamedObjectTable, labels, depth + 1);
			}
		}
	}

	/// <summary>
	/// Gets actual value from an indirect.
	/// </summary>
	private static PdfObject ResolveValue(Document2 document, PdfObject value)
	{
		if (value == null)
		{
			return null;
		}
		// In-memory documents hold direct objects, so the value is returned as it is.
		if (document.reader == null)
		{
			return value;
		}
		return document.reader.WriteObject(value);
	}

	/// <summary>
	/// Adds named destination.
	/// </summary>
	public void SetDictionaryEntry(string key, ActionTarget target)
	{
		// An existing entry under the same key is removed first, so the new target replaces it.
		if (string.IsNullOrEmpty(key))
		{
			throw new Exception(StringResolver.Decode(-75916872));
		}

		PdfObject value = target as PdfObject;
		if (value == null)
		{
			throw new Exception(StringResolver.Decode(-75916347));
		}

		NamedObjectTable destinations = this.GetTrailer().Threads();
		if (destinations.ContainsName(key))
		{
			destinations.RemoveNamed(key);
		}
		destinations.AddNamedItem(key, value);
		if (null != this.reader)
		{
			this.reader.AppendToContent(destinations);
			this.reader.AppendToContent(this.GetTrailer());
		}
	}

	/// <summary>
	/// Adds image.
	/// </summary>
	/// <param name="image">Image.</param>
	public ImageSource AddImage(Image image)
	{
		if (image == null)
		{
			throw new Exception(StringResolver.Decode(-75894604));
		}

		ImageSource source = ImageSourceFactory.FromImage(image);

		// The registered object is the frame encoder itself or, for a wrapper, its inner encoder.
		FrameImageEncoder encoder = source as FrameImageEncoder;
		if (source is SourceWrapper)
		{
			encoder = ((SourceWrapper)source).GetInnerVp();
		}

		this.AddObject(encoder);

		return source;
	}

	/// <summary>
	/// Adds image.
	/// </summary>
	/// <param name="path">Path to the image.</param>
	public ImageSource AddImageFromPath(string path)
	{
		if (path == null)
		{
			throw new Exception(StringResolver.Decode(-75916969));
		}

		ImageSource source = ImageSourceFactory.FromPath(path);
		// Images loaded from a path go through the image list instead of AddObject.
		this.GetImageFactory().Add(source);
		return source;
	}

	/// <summary>
	/// Adds page to end of document.
	/// </summary>
	/// <returns>Page.</returns>
	public PdfPage2 AddPage()
	{
		// Uses the default margins; every Add method raises the page-inserted event with the
		// page's index.
		PdfPage2 page = this.pages.Create(this.GetPageSize());
		this.OnPageAdded(page);

		return page;
	}

	/// <summary>
	/// Adds page to end of document.
	/// </summary>
	/// <param name="size">Page size.</param>
	/// <returns>Page.</returns>
	public PdfPage2 AddPageWithSize(SizeF size)
	{
		PdfPage2 page = this.pages.CreateSized(size, this.GetPageSize());
		this.OnPageAdded(page);

		return page;
	}

	/// <summary>
	/// Adds page to end of document.
	/// </summary>
	/// <param name="size">Page size.</param>
	/// <param name="orientation">Page orientation.</param>
	/// <returns>Page.</returns>
	public PdfPage2 AddPageWithOrientation(SizeF size, LocalPageOrientation orientation)
	{
		PdfPage2 page = this.pages.CreateSizedStyled(size, orientation, this.GetPageSize());
		this.OnPageAdded(page);

		return page;
	}

	/// <summary>
	/// Adds page to end of document.
	/// </summary>
	/// <param name="size">Page size.</param>
	/// <param name="orientation">Page orientation.</param>
	/// <param name="margins">Page margins.</param>
	/// <returns>Page.</returns>
	public PdfPage2 AddPageWithSizeAndLayout(SizeF size, LocalPageOrientation orientation, Margins2 margins)
	{
		PdfPage2 page = this.pages.CreateSizedStyled(size, orientation, margins);
		this.OnPageAdded(page);

		return page;
	}

	/// <summary>
	/// Creates a layout element of the specified size.
	/// </summary>
	public LayoutElementBase CreateBoxFromSize(SizeF size)
	{
		return this.CreateBox(new RectangleF(PointF.Empty, size));
	}

	/// <summary>
	/// Creates a layout element at the specified position.
	/// </summary>
	public LayoutElementBase CreateBox(RectangleF bounds)
	{
		// The layout element is not registered, unlike the drawing elements made by the
		// CreateFrame variants.
		return new LayoutAdapter(this, bounds);
	}

	/// <summary>
	/// Creates a registered drawing element of the specified size.
	/// </summary>
	public ContentBlock CreateFrame(SizeF size)
	{
		return this.CreateFrameFromRect(new RectangleF(PointF.Empty, size));
	}

	/// <summary>
	/// Creates a registered drawing element at the specified position.
	/// </summary>
	public ContentBlock CreateFrameFromRect(RectangleF bounds)
	{
		DrawingElement element = new DrawingElement(this, bounds);
		this.AddObject(element);

		return element;
	}

	public ActionReference CreateActionByType(ActionKind kind)
	{
		// Unlisted kinds return null, string-based actions start with an empty string, and GoTo
		// targets the last page, which adds a page to an empty document.
		ActionReference action = null;
		switch (kind)
		{
			case ActionKind.SubmitForm:
				action = new SubmitFormAction2();
				break;
			case ActionKind.ResetForm:
				action = new ItemListController();
				break;
			case ActionKind.Named:
				action = new NamedFormField();
				break;
			case ActionKind.JavaScript:
				action = new ScriptResource();
				break;
			case ActionKind.URI:
				action = new ContentReference(string.Empty);
				break;
			case ActionKind.Launch:
				action = new FileSettings(string.Empty);
				break;
			case ActionKind.Sound:
				action = new AudioStream(string.Empty);
				break;
			case ActionKind.GoTo:
				action = new GoToAction(this.GetLastPage());
				break;
			default:
				break;
		}

		return action;
	}

	/// <summary>
	/// Creates a action that can be used to go to a destination, page.
	/// </summary>
	/// <param name="destination">Action destination.</param>
	/// <returns>Action.</returns>
	public static ITypedItem CreateGoToAction(ActionTarget destination)
	{
		return new GoToAction(destination);
	}

	/// <summary>
	/// Creates action that can be used to execute a JavaScript to the document.
	/// </summary>
	/// <param name="script">JavaScript.</param>
	/// <returns>Action.</returns>
	public static IIdentifiedItem CreateJavaScriptAction(string script)
	{
		return new ScriptResource(script);
	}

	/// <summary>
	/// Closes the document and releases its resources.
	/// </summary>
	public void Dispose3()
	{
		// A second call does nothing.
		if (!this.disposed)
		{
			this.disposed = true;

			if (this.reader != null)
			{
				// The reader is released before the source stream is closed.
				this.reader.Dispose();
				this.reader = null;
			}

			if (this.sourceStream != null)
			{
				this.sourceStream.Close();
				this.ClearStream();
			}

			this.layers = null;
			this.outlines = null;
			this.fonts = null;
			this.trailer = null;
			this.images = null;
			this.documentInfo = null;
			this.pages = null;
			this.viewSettings = null;
			if (this.objectRegistry != null)
			{
				this.objectRegistry.Dispose();
				this.objectRegistry = null;
			}
			if (this.contentSource != null && this.contentSource.GetRenderer() != null)
			{
				this.contentSource.GetRenderer().GetSurface().Dispose();
			}
			this.contentSource = null;

			// Children are disposed only when owned, and their errors are swallowed so that one
			// failure does not stop the rest.
			if (this.ownsChildren)
			{
				foreach (Document2 child in this.subDocuments)
				{
					try
					{
						if (child != null)
						{
							child.Dispose3();
						}
					}
					catch
					{
					}
				}
			}
			// After disposal, GetSubDocuments returns null.
			this.subDocuments = null;

			this.privateFonts = null;

			// A full garbage collection is forced after everything is released.
			GC.SuppressFinalize(this);
			GC.Collect();
		}
	}

	/// <summary>
	/// Releases the reference to the source stream.
	/// </summary>
	public void ClearStream()
	{
		this.sourceStream = null;
	}

	/// <summary>
	/// Writes header.
	/// </summary>
	/// <param name="writer">Writer.</param>
	private void WriteHeader(CompressingWriter writer)
	{
		if (writer == null)
		{
			throw new Exception(StringResolver.Decode(-75901133));
		}

		StringBuilder header = new StringBuilder();
		// The override wins when set; otherwise the version follows GetPdfVersion.
		if (this.pdfVersionOverride.HasValue)
		{
			header.Append(Document2.GetVersionString(this.pdfVersionOverride.Value));
		}
		else if (this.GetPdfVersion() == PdfVersion.Format1_4)
		{
			header.Append(StringResolver.Decode(-75917048));
		}
		else
		{
			header.Append(StringResolver.Decode(-75917029));
		}
		header.Append(StringResolver.Decode(-75751888));
		writer.WriteString(header.ToString());
		// A second line carries binaryMarker between fixed strings.
		writer.WriteString(StringResolver.Decode(-75684130));
		writer.WriteBytes(this.binaryMarker);
		writer.WriteString(StringResolver.Decode(-75751888));
		writer.WriteString(StringResolver.Decode(-75684130));
		writer.WriteString(StringResolver.Decode(-75751888));
	}

	internal static bool IsPdfA(PdfConformance2 level)
	{
		return Document2.IsArchival(level);
	}

	/// <summary>
	/// Adjusts the flags of the page annotations as archival documents require.
	/// </summary>
	private void SetAnnotationPrintFlags()
	{
		IItemEnumerator enumerator = this.GetPageTree().GetEnumerator();
		try
		{
			while (enumerator.MoveNext())
			{
				DocumentPage page = enumerator.CurrentItem() as DocumentPage;
				if (null == page)
				{
					continue;
				}
				PdfArray annotations = page.GetChildElements();
				if (null == annotations)
				{
					continue;
				}
				foreach (PdfObject item in annotations)
				{
					NamedObjectTable annotation = PdfWriter.ResolveIndirect(item) as NamedObjectTable;
					if (null != annotation)
					{
						ObjectUri subtype = PdfWriter.ResolveIndirect(annotation.GetItem(StringResolver.Decode(-75527467))) as ObjectUri;
						// Annotations of one subtype, compared ignoring case, are left alone; all
						// others get their flags adjusted.
						if (subtype == null || !string.Equals(subtype.GetPath(), StringResolver.Decode(-75575358), StringComparison.OrdinalIgnoreCase))
						{
							long flags = 0L;
							FixedValue value = PdfWriter.ResolveIndirect(annotation.GetItem(StringResolver.Decode(-75684969))) as FixedValue;
							if (value != null)
							{
								flags = value.Value();
							}
							// Bit 4 is set and bits 1, 2 and 32 are cleared, since -36 equals ~35.
							// Example: flags 34 become (34 | 4) & ~35 = 4; a missing entry becomes
							// 4 and is always written.
							long adjusted = (flags | 4L) & -36L;
							if (adjusted != flags || null == value)
							{
								annotation.SetNamed(StringResolver.Decode(-75684969), new FixedValue(adjusted));
							}
						}
					}
				}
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
	}

	private static bool IsArchival(PdfConformance2 level)
	{
		return level == PdfConformance2.Pdf_A_1b || level == PdfConformance2.Pdf_A_2b || level == PdfConformance2.Pdf_A_3b || level == PdfConformance2.Pdf_A_3u || level == PdfConformance2.Pdf_A_3a;
	}

	private static string GetVersionString(PdfVersion version)
	{
		switch (version)
		{
			case PdfVersion.Format1_4:
				return StringResolver.Decode(-75917048);
			case PdfVersion.Format1_5:
				return StringResolver.Decode(-75917029);
			case PdfVersion.Format1_6:
				return StringResolver.Decode(-75917014);
			case PdfVersion.Format1_7:
				return StringResolver.Decode(-75917019);
			// Unknown versions fall back to the 1.4 string.
			default:
				return StringResolver.Decode(-75917048);
		}
	}

	/// <summary>
	/// Initializes a new empty document.
	/// </summary>
	private void InitializeNew()
	{
		// Object numbering starts at 1, and the default margins are 10 mm converted to points and
		// truncated: 10 / 25.4 × 72 ≈ 28.35, so 28.
		this.objectCount = 1L;
		this.pageSize = new Margins2((float)(int)DrawingHelpers.ConvertUnits(10f, MeasureUnit.Millimeter, MeasureUnit.Point));

		// trailer
		this.trailer = new CatalogBuilder(this);
		// The catalog is created and registered before the page tree.
		this.AddObject(this.trailer);

		// page container
		this.pages = new ElementCollection3(this);

		this.InitializeResources();
	}

	private void InitializeResources()
	{
		// Shared by new and loaded documents: ASCII text encoding, empty font and image
		// collections, and normal compression.
		this.textEncoding = Encoding.ASCII;
		this.fonts = new ControlCollection(this);
		this.images = new ImageCollection(this);
		this.SetCompressionLevel(CompressionLevel.Normal);
	}

	/// <summary>
	/// Generates GUID that is valid PDF object name.
	/// </summary>
	/// <returns>GUID.</returns>
	internal string GenerateUniqueId()
	{
		string text = Guid.NewGuid().ToString(StringResolver.Decode(-75685673));
		StringBuilder builder = new StringBuilder();
		for (int i = 0; i < text.Length; i++)
		{
			char character = text[i];
			if (character >= '0' && character <= '9')
			{
				// Decimal digits are shifted to letters: 103 + c - 48 maps '0' to 'g' and '9' to
				// 'p', so the result contains no digit, and other characters are kept. Example:
				// '3' becomes 'j'.
				character = (char)(103 + character - 48);
			}
			builder.Append(character);
		}
		return builder.ToString();
	}

	internal void SetFontProvider(TextMetricsProxy font)
	{
		if (font == null)
		{
			throw new Exception(StringResolver.Decode(-75903086));
		}
		this.defaultFont = font;
	}

	internal IIdentified AddCanvas(RectangleF bounds)
	{
		IIdentified canvas = new IIdentified(this, bounds);
		this.AddObject(canvas);
		return canvas;
	}

	/// <summary>
	/// Gets the specific object from dictionary.
	/// </summary>
	internal object GetValue(NamedObjectTable dictionary, string name, Type type)
	{
		// Every argument is checked, but type is only tested for null; the raw entry is returned
		// and callers test its type themselves.
		if (dictionary == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (name == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (name.Length == 0)
		{
			throw new Exception(StringResolver.Decode(-75891585));
		}
		if (type == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		return dictionary.GetItem(name);
	}

	/// <summary>
	/// Registers specified object.
	/// </summary>
	internal void AddObject(PdfObject value)
	{
		if (value == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		// An object already in the registry is not added again, so repeated registration is
		// harmless.
		if (!this.GetObjectRegistry().ContainsItem(value))
		{
			this.GetObjectRegistry().AddItem(value);
		}
	}

	/// <summary>
	/// Creates an audio track for specified stream.
	/// </summary>
	internal IAudioSource AddStreamImage(PdfPage2 page, RectangleF bounds, Stream stream)
	{
		if (page == null)
		{
			throw new Exception(StringResolver.Decode(-75894800));
		}
		if (stream == null)
		{
			throw new Exception(StringResolver.Decode(-75901803));
		}

		AudioTrack track = null;
		BigEndianTextLoader loader = new BigEndianTextLoader(stream);
		track = new AudioTrack(bounds, page, loader);
		this.AddObject(track);
		return track;
	}

	internal void SetAcroForm(DocumentPermissions permissions)
	{
		if (permissions == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		this.contentSource = permissions as ContentSource;
	}

	/// <summary>
	/// Creates color separation.
	/// </summary>
	internal CompositeBase CreateShading(ColorSpaceKind kind)
	{
		CompositeBase shading = null;

		// создать объект в зависимости от указанного типа
		if (kind == ColorSpaceKind.Separation)
		{
			shading = new VersionedFlags();
		}

		this.AddObject(shading);

		return shading;
	}

	internal RecordBase CreatePattern(PatternKind kind)
	{
		RecordBase pattern = null;
		if (kind == PatternKind.ShadingPattern)
		{
			pattern = new TargetBinding();
		}
		this.AddObject(pattern);
		return pattern;
	}

	internal TypedEntry CreateShadingByKind(ShadingKind kind)
	{
		TypedEntry shading = null;
		if (kind == ShadingKind.AxialShading)
		{
			shading = new ResourceNode();
		}

		this.AddObject(shading);
		return shading;
	}

	private void CopyOutlines(Document2 source)
	{
		NamedObjectTable sourceOutlines = source.GetTrailer().Outlines();
		if (sourceOutlines != null)
		{
			this.GetTrailer().Outlines(sourceOutlines);
		}
		else
		{
			this.GetTrailer().AddOutlineEntry(sourceOutlines);
		}
	}

	/// <summary>
	/// Copies layers from the specified document to this document
	/// </summary>
	/// <param name="source">Document with layers to copy.</param>
	public void ImportFormFields(Document2 source)
	{
		ITextRenderer sourceLayers = source.GetLayers();
		// Reading the source layers may create an empty canvas in the source; nothing is copied
		// when it has no children.
		if (sourceLayers.Children().Count <= 0)
		{
			return;
		}

		// A layer tree parsed from a file is re-attached to this document; if this document has no
		// layers yet, the source canvas is attached to this catalog and adopted.
		if (sourceLayers is FormFieldNode)
		{
			(sourceLayers as FormFieldNode).AttachTo(this);
		}
		if (null == this.layers)
		{
			(sourceLayers as DrawingCanvas).Attach(this.GetTrailer());
			this.layers = sourceLayers;
		}
	}

	/// <summary>
	/// Resolves PDF reference.
	/// </summary>
	/// <param name="value">Object.</param>
	/// <param name="deep">Whether the reference is resolved fully.</param>
	/// <returns>Resolved object.</returns>
	internal PdfObject ResolveObject(PdfObject value, bool deep)
	{
		if (value == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		// Without a reader the value is returned unresolved.
		if (this.reader != null)
		{
			value = this.reader.WriteObjectInternal(value, deep);
		}
		return value;
	}

	internal PdfObject ResolveObjectAuto(PdfObject value)
	{
		return this.ResolveObject(value, true);
	}

	internal PdfWriter GetReader()
	{
		return this.reader;
	}

	/// <summary>
	/// Gets the destination array registered under the specified name.
	/// </summary>
	internal PdfArray GetDestinationByName(ObjectUri name)
	{
		// Looks the name up in the catalog's Threads dictionary and returns its destination array,
		// unwrapping the dictionary form.
		NamedObjectTable destinations = this.GetTrailer().Threads();
		return Document2.GetDestinationArray(destinations[name]);
	}

	/// <summary>
	/// Gets the destination array registered in the name tree under the specified name.
	/// </summary>
	internal PdfArray GetDestinationByString(TextString name)
	{
		NamedObjectTable names = this.GetTrailer().Outlines();
		PdfArray result = null;

		// A null name gives null; otherwise the name tree under one entry of the names dictionary
		// is searched.
		if (null != name)
		{
			NamedObjectTable tree = PdfWriter.ResolveIndirect(names.GetItem(StringResolver.Decode(-75564449))) as NamedObjectTable;

			if (tree != null)
			{
				PdfObject value = this.FindInNameTree(tree, name);
				if (value != null)
				{
					result = Document2.GetDestinationArray(value);
				}
			}
		}

		return result;
	}

	/// <summary>
	/// Searches the name tree for the specified key.
	/// </summary>
	private PdfObject FindInNameTree(NamedObjectTable root, TextString key)
	{
		bool found = false;
		PdfObject result = null;
		NamedObjectTable node = root;
		// Descends while a node has kids, choosing the kid whose limits contain the key; a node
		// with a names array ends the search with a binary search, and a node with neither, or no
		// matching kid, yields null.
		while (!found && node != null)
		{
			if (node.ContainsName(StringResolver.Decode(-75619268)))
			{
				node = this.FindKid(node, key);
			}
			else if (node.ContainsName(StringResolver.Decode(-75576731)))
			{
				result = this.FindInNames(node, key);
				found = true;
			}
			else
			{
				break;
			}
		}

		return result;
	}

	private NamedObjectTable FindKid(NamedObjectTable node, TextString key)
	{
		NamedObjectTable result = null;
		PdfArray kids = PdfWriter.ResolveIndirect(node.GetItem(StringResolver.Decode(-75619268))) as PdfArray;

		IEnumerator enumerator = kids.GetEnumerator();
		try
		{
			// Returns the first kid whose limits contain the key, or null when none does.
			while (enumerator.MoveNext())
			{
				NamedObjectTable kid = PdfWriter.ResolveIndirect((PdfObject)enumerator.Current) as NamedObjectTable;
				if (this.IsInLimits(kid, key))
				{
					result = kid;
					break;
				}
				result = null;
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

		return result;
	}

	private bool IsInLimits(NamedObjectTable node, TextString key)
	{
		PdfArray limits = node.GetItem(StringResolver.Decode(-75564119)) as PdfArray;
		bool result = false;

		// Limits are inclusive and need both bounds, so a node without limits never matches.
		// Example: limits (b, f) contain b, d and f but not g.
		if (null != limits && limits.Count >= 2)
		{
			TextString lower = limits[0] as TextString;
			TextString upper = limits[1] as TextString;
			int lowerComparison = TextString.Compare(lower, key);
			int upperComparison = TextString.Compare(upper, key);

			if (0 == lowerComparison || 0 == upperComparison)
			{
				result = true;
			}
			else if ((lowerComparison < 0) && (0 < upperComparison))
			{
				result = true;
			}
		}

		return result;
	}

	private PdfObject FindInNames(NamedObjectTable node, TextString key)
	{
		PdfArray names = PdfWriter.ResolveIndirect(node.GetItem(StringResolver.Decode(-75576731))) as PdfArray;
		int low = 0;
		// Binary search over key-value pairs: key i sits at 2i and its value at 2i + 1, so high
		// starts at the pair count minus 1. Example: 6 items give pairs 0 to 2, and middle 1
		// checks item 2. Keys must be sorted, and a trailing odd item is ignored.
		int high = names.Count / 2 - 1;
		int middle = 0;
		bool found = false;
		while (!found)
		{
			middle = (low + high) / 2;
			if (low > high)
			{
				break;
			}
			TextString current = PdfWriter.ResolveIndirect(names[middle * 2]) as TextString;
			int comparison = TextString.Compare(key, current);
			if (comparison > 0)
			{
				low = middle + 1;
			}
			else if (comparison < 0)
			{
				high = middle - 1;
			}
			else
			{
				found = true;
				break;
			}
		}

		PdfObject result = null;
		if (found)
		{
			result = PdfWriter.ResolveIndirect(names[middle * 2 + 1]);
		}
		return result;
	}

	/// <summary>
	/// Возвращает уникальное имя.
	/// </summary>
	internal string GenerateUniqueName(string suffix)
	{
		string alphabet = StringResolver.Decode(-75600378);
		string name = string.Empty;
		Random random = new Random();
		do
		{
			// Six random characters from the alphabet plus a separator and the suffix; on a
			// collision the loop appends six more characters and the suffix to the previous
			// candidate, so retries only make the name longer. Each returned name is remembered in
			// usedNames.
			for (int i = 0; i < 6; i++)
			{
				int index = random.Next(alphabet.Length);
				name += alphabet[index].ToString();
			}
			name = name + StringResolver.Decode(-75684067) + suffix;
		}
		while (this.usedNames.Contains(name));
		this.usedNames[name] = name;
		return name;
	}

	internal string GetUniqueName(Section2 files, string name)
	{
		// An empty name gets the default. A clash adds a counter from 2 between the base and the
		// extension, split at the last dot; a dot at position 0 counts as no extension. Example:
		// if report.pdf is taken, report, a separator, 2, a separator and .pdf are tried, then 3.
		if (string.IsNullOrEmpty(name))
		{
			name = StringResolver.Decode(-75917004);
		}

		if (files != null && files.ContainsEntry(name))
		{
			int dot = name.LastIndexOf('.');
			string baseName = (dot > 0) ? name.Substring(0, dot) : name;
			string extension = (dot > 0) ? name.Substring(dot) : string.Empty;
			for (int i = 2; ; i++)
			{
				string candidate = baseName + StringResolver.Decode(-75668036) + i.ToString(CultureInfo.InvariantCulture) + StringResolver.Decode(-75670783) + extension;
				if (!files.ContainsEntry(candidate))
				{
					return candidate;
				}
			}
		}
		return name;
	}

	private static PdfArray GetDestinationArray(PdfObject value)
	{
		// A dictionary destination yields the array under one entry, unwrapped from a reference;
		// any other value is returned when it is an array and as null otherwise.
		NamedObjectTable dictionary = value as NamedObjectTable;
		PdfArray result;
		if (null != dictionary)
		{
			value = dictionary.GetItem(StringResolver.Decode(-75684883));
			WrappedSource reference = value as WrappedSource;
			if (reference != null)
			{
				value = reference.Inner();
			}
			result = value as PdfArray;
		}
		else
		{
			result = value as PdfArray;
		}
		return result;
	}

	/// <summary>
	/// Gets the number of pages from a PDF.
	/// </summary>
	public static int GetPageCount(Stream stream)
	{
		if (stream == null)
		{
			throw new Exception(StringResolver.Decode(-75917627));
		}

		// Reads only the trailer, the root and its count entry, without loading pages; each
		// missing or wrongly typed step throws, and the count is cast to int.
		PdfWriter parser = new PdfWriter(stream);
		NamedObjectTable trailerDictionary = parser.WriteObjectInternal(parser.GetDocument().TrailerReference(), false) as NamedObjectTable;
		if (trailerDictionary == null)
		{
			throw new Exception(StringResolver.Decode(-75917577));
		}
		PdfObject rootReference = trailerDictionary.GetItem(StringResolver.Decode(-75619008));
		NamedObjectTable root;
		if ((root = (parser.WriteObjectInternal(rootReference, false) as NamedObjectTable)) == null)
		{
			throw new Exception(StringResolver.Decode(-75917651));
		}
		PdfObject countReference = root.GetItem(StringResolver.Decode(-75619106));
		if (countReference == null)
		{
			throw new Exception(StringResolver.Decode(-75917759));
		}
		FixedValue count;
		if ((count = (parser.WriteObjectInternal(countReference, false) as FixedValue)) == null)
		{
			throw new Exception(StringResolver.Decode(-75917817));
		}
		return (int)count.Value();
	}

	/// <summary>
	/// Gets a value indicating whether the document was loaded from a stream.
	/// </summary>
	public bool GetIsLoadedFromStream()
	{
		return this.isLoadedFromStream;
	}

	/// <summary>
	/// Starts loading of PDF document.
	/// </summary>
	/// <param name="stream">Input stream.</param>
	public void LoadFromStream(Stream stream)
	{
		// validation
		if (stream == null)
		{
			throw new Exception(StringResolver.Decode(-75917627));
		}

		// PDF stream
		this.sourceStream = stream;
		// initialization of the empty page is not needed
		this.isLoadedFromStream = true;
		this.reader = new PdfWriter(stream);
		this.reader.SetContentWriter(this);
		// internal object list
		this.objectRegistry = new PdfDocumentWriter(this, this.reader);

		// reads the file trailer
		NamedObjectTable trailerDictionary = this.reader.WriteObjectInternal(this.reader.GetDocument().TrailerReference(), false) as NamedObjectTable;

		// checks trailer
		if (trailerDictionary == null)
		{
			throw new Exception(StringResolver.Decode(-75917577));
		}
		// The parsed dictionary is wrapped in a catalog and linked to it in the registry; view
		// settings are wrapped and linked the same way when they are referenced.
		this.trailer = new CatalogBuilder(this, trailerDictionary);
		this.GetObjectRegistry().LinkObjects(trailerDictionary, this.trailer);
		WrappedSource reference = trailerDictionary.GetItem(StringResolver.Decode(-75592296)) as WrappedSource;
		if (null != reference)
		{
			NamedObjectTable settings = this.reader.WriteObject(reference) as NamedObjectTable;
			if (null != settings)
			{
				this.viewSettings = new ViewSettings2(this.trailer, settings, this.reader);
				this.GetObjectRegistry().LinkObjects(settings, this.viewSettings);
			}
		}

		// OnBeforeWrite is registered so that saving can copy or rebuild the source. Unlike
		// OpenStream, this path reads no encryption, info, pages or layers and does not detect
		// conformance.
		this.AddBeforeWriteHandler(new Callback(this.OnBeforeWrite));
		this.reader.GetDocument().Trailer();
		this.InitializeResources();

		this.objectCount = this.reader.GetObjectCount();
		this.isLoaded = true;
	}

	/// <summary>
	/// Loads the document from the specified stream, decrypting it when needed.
	/// </summary>
	private void OpenStream(Stream stream)
	{
		if (stream == null)
		{
			throw new Exception(StringResolver.Decode(-75917627));
		}

		this.sourceStream = stream;
		this.reader = new PdfWriter(stream);
		this.reader.SetContentWriter(this);
		this.objectRegistry = new PdfDocumentWriter(this, this.reader);

		NamedObjectTable fileTrailer = this.reader.GetDocument().Trailer();
		PdfObject encryption = fileTrailer.GetItem(StringResolver.Decode(-75619084));
		// An encryption entry requires an ID array in the file trailer, or loading throws; a
		// missing password is tried as the empty string.
		if (encryption != null)
		{
			NamedObjectTable encryptionDictionary = this.ResolveObjectAuto(encryption) as NamedObjectTable;
			if (this.password == null)
			{
				this.password = string.Empty;
			}
			PdfObject identifiers = fileTrailer.GetItem(StringResolver.Decode(-75526030));
			if (identifiers == null)
			{
				throw new Exception(StringResolver.Decode(-75917358));
			}
			// The decryption settings use the first ID element; a direct encryption dictionary is
			// registered and replaced by a reference.
			TextString firstIdentifier = (identifiers as PdfArray)[0] as TextString;
			EncryptedSettings settings = new EncryptedSettings(this, encryptionDictionary, this.password, firstIdentifier);
			this.reader.CopyObjectId(encryptionDictionary, settings);
			if (fileTrailer.GetItem(StringResolver.Decode(-75619084)) is NamedObjectTable)
			{
				this.AddObject(settings);
				fileTrailer.SetNamed(StringResolver.Decode(-75619084), new WrappedSource(settings));
			}
			// The settings become the editor of a new content source, which later methods test to
			// tell encrypted documents apart.
			this.contentSource = new ContentSource(this);
			this.contentSource.SetEditor(settings);
			this.isSecured = true;
			this.reader.SetRootReference(settings);
		}

		NamedObjectTable rootDictionary = this.reader.GetTrailerDictionary();
		this.trailer = new CatalogBuilder(this, rootDictionary);
		this.GetObjectRegistry().LinkObjects(rootDictionary, this.trailer);

		WrappedSource reference = rootDictionary.GetItem(StringResolver.Decode(-75592296)) as WrappedSource;
		if (null != reference)
		{
			NamedObjectTable viewDictionary = this.reader.WriteObject(reference) as NamedObjectTable;
			if (null != viewDictionary)
			{
				this.viewSettings = new ViewSettings2(this.trailer, viewDictionary, this.reader);
				this.GetObjectRegistry().LinkObjects(viewDictionary, this.viewSettings);
			}
		}
		// The info dictionary comes from the file trailer and is wrapped and linked like the
		// catalog.
		NamedObjectTable infoDictionary = this.reader.WriteObject(this.reader.GetDocument().Trailer().GetItem(StringResolver.Decode(-75619286))) as NamedObjectTable;
		if (null != infoDictionary)
		{
			this.documentInfo = new PdfDocumentInfo(this, this.reader, infoDictionary);
			this.GetObjectRegistry().LinkObjects(infoDictionary, this.documentInfo);
		}
		// Pages are read through the reader, and a properties dictionary in the catalog becomes
		// the layer tree.
		this.pages = new NodeCollection4(this, this.reader);
		PdfObject properties = this.trailer.GetItem(StringResolver.Decode(-75619215));
		NamedObjectTable propertiesDictionary = this.reader.WriteObject(properties) as NamedObjectTable;
		if (propertiesDictionary != null)
		{
			this.layers = new FormFieldNode(this, this.reader, propertiesDictionary);
		}

		this.AddBeforeWriteHandler(new Callback(this.OnBeforeWrite));
		fileTrailer.Resolve(this.reader);
		this.InitializeResources();

		this.objectCount = this.reader.GetObjectCount();
		this.isLoaded = true;

		// Conformance is detected last, after the catalog and view settings exist.
		this.DetectConformance();
	}

	/// <summary>
	/// Reads the usage rights and the archival conformance of the loaded document.
	/// </summary>
	private void DetectConformance()
	{
		try
		{
			PdfObject permissionsReference = this.trailer.GetItem(StringResolver.Decode(-75568821));
			NamedObjectTable permissions = null;
			if (permissionsReference != null)
			{
				permissions = this.ResolveObjectAuto(permissionsReference) as NamedObjectTable;
			}
			// An enabled usage-rights entry turns on embedsFiles and the matching view setting; a
			// failure to set the latter is ignored.
			if (permissions != null && permissions.GetItem(StringResolver.Decode(-75563635)) != null)
			{
				ConfigEntry entry = this.ResolveObjectAuto(permissions.GetItem(StringResolver.Decode(-75563635))) as ConfigEntry;
				if (entry != null && entry.IsEnabled())
				{
					this.embedsFiles = true;

					try
					{
						this.GetFontResource().SetUsageRightsEnabled(true);
					}
					catch
					{
					}
				}
			}

			PdfObject metadataReference = this.trailer.GetItem(StringResolver.Decode(-75624401));
			BufferedPayload metadata = (metadataReference != null) ? (this.ResolveObjectAuto(metadataReference) as BufferedPayload) : null;
			// The XMP stream is decoded as UTF-8 and scanned only if it contains a marker; the
			// part number picks 1b, 2b or a 3 variant, with the level letter choosing among the 3
			// variants and a default level when none is found. Any exception leaves the level
			// unchanged.
			if (null != metadata && null != metadata.ToBytes())
			{
				string xml = Encoding.UTF8.GetString(metadata.ToBytes());
				if (xml.IndexOf(StringResolver.Decode(-75567188), StringComparison.Ordinal) >= 0)
				{
					Match partMatch = Regex.Match(xml, StringResolver.Decode(-75917429));
					if (partMatch.Success)
					{
						Match levelMatch = Regex.Match(xml, StringResolver.Decode(-75917393));
						string part = partMatch.Groups[1].Value;
						string level = levelMatch.Success ? levelMatch.Groups[1].Value.ToUpperInvariant() : StringResolver.Decode(-75685317);
						if (part == StringResolver.Decode(-75684756))
						{
							this.conformanceLevel = PdfConformance2.Pdf_A_1b;
						}
						else if (part == StringResolver.Decode(-75684751))
						{
							this.conformanceLevel = PdfConformance2.Pdf_A_2b;
						}
						else if (part == StringResolver.Decode(-75684838))
						{
							this.conformanceLevel = (level == StringResolver.Decode(-75685348)) ? PdfConformance2.Pdf_A_3a : ((level == StringResolver.Decode(-75685872)) ? PdfConformance2.Pdf_A_3u : PdfConformance2.Pdf_A_3b);
						}
					}
				}
			}
		}
		catch
		{
		}
	}

	private void OnBeforeWrite(object sender, StateChangedEventArgs args)
	{
		// Only a Document2 sender is handled.
		if (sender is Document2)
		{
			CompressingWriter output = args.Source();
			EncryptedSettings settings = (this.GetAcroForm() as ContentSource).GetEditor();
			// When the encryption state is unchanged, the source bytes are copied as they are if
			// no refresh is needed; otherwise the trailer is rebuilt without touching encryption.
			if (this.isSecured == (this.GetAcroForm() as ContentSource).HasEditor() && !settings.GetIsModified())
			{
				if (!this.needsRefresh)
				{
					this.CopyStream(this.sourceStream, output.GetBaseStream());
					return;
				}
				this.UpdateTrailer(false);
				return;
			}
			// In the other case, the trailer is rebuilt with encryption handling when there is no
			// password or the settings changed.
			if (null != this.reader)
			{
				if (null == this.password || settings.GetIsModified())
				{
					this.UpdateTrailer(true);
				}
			}
		}
	}

	/// <summary>
	/// Обновляет служебные данные в PDF файле.
	/// </summary>
	private void UpdateTrailer(bool secured)
	{
		// The writer is reset and frozen, and the catalog is registered again, before any entries
		// are added.
		this.reader.ResetWriter();
		this.reader.FreezeWriter();
		this.AddObject(this.GetTrailer());

		// With encryption, changed settings that have passwords are written again, and settings
		// without passwords remove the encryption entry.
		if (secured)
		{
			EncryptedSettings settings = (this.GetAcroForm() as ContentSource).GetEditor();
			if (settings.HasPasswords() && settings.GetIsModified())
			{
				this.AddObject(settings);
			}
			else if (!settings.HasPasswords())
			{
				this.reader.GetDocument().Trailer().RemoveNamed(StringResolver.Decode(-75619084));
			}
		}

		// Each reference held in the file trailer is passed to the registry's GetReference.
		foreach (FormEntry entry in this.reader.GetDocument().Trailer())
		{
			if (entry.Value() is WrappedSource)
			{
				this.objectRegistry.GetReference(entry.Value());
			}
		}

		try
		{
			// View settings are taken out of the registry and attached to the catalog instead;
			// errors here and in the next step are swallowed.
			if (this.viewSettings != null)
			{
				this.GetObjectRegistry().RemoveItem(this.viewSettings);
				this.viewSettings.Attach(this.GetTrailer());
			}
		}
		catch
		{
		}

		// ссылка на закладки
		try
		{
			// A new outline owner is likewise removed from the registry and referenced from the
			// catalog under the outlines key.
			if (this.outlines != null && this.outlines.AsOwner() is PageCacheEntry)
			{
				PageCacheEntry owner = this.outlines.AsOwner() as PageCacheEntry;
				this.GetObjectRegistry().RemoveItem(owner);
				if (this.GetTrailer() != null)
				{
					WrappedSource reference = new WrappedSource(owner);
					this.GetTrailer().SetNamed(StringResolver.Decode(-75568410), reference);
				}
			}
		}
		catch
		{
		}
	}

	private void CopyStream(Stream source, Stream target)
	{
		// The source is read from position 0 into one buffer of its full length and written in one
		// call.
		byte[] buffer = new byte[source.Length];
		source.Position = 0L;
		source.Read(buffer, 0, (int)source.Length);
		target.Write(buffer, 0, (int)source.Length);
	}

	/// <summary>
	/// Raises the page inserted event for the added page.
	/// </summary>
	private void OnPageAdded(PdfPage2 page)
	{
		if (page == null)
		{
			throw new Exception(StringResolver.Decode(-75894800));
		}

		// The index passed to handlers is the page's last position in the tree.
		int index = this.GetPageTree().LastIndexOf(page);
		SourceCursor cursor = new SourceCursor(page, index);
		this.OnPageInserted(cursor);
	}

	protected void OnPageInserted(SourceCursor cursor)
	{
		if (this.pageInserted != null)
		{
			this.pageInserted(this, cursor);
		}
	}

	private void RaiseBeforeWrite(StateChangedEventArgs args)
	{
		if (this.beforeWrite != null)
		{
			this.beforeWrite(this, args);
		}
	}

	private void RaiseAfterWrite(StateChangedEventArgs args)
	{
		if (this.afterWrite != null)
		{
			this.afterWrite(this, args);
		}
	}

	private void RaiseDocumentSaved(StreamEventArgs args)
	{
		// Null arguments throw; with no handlers registered, nothing is raised.
		if (null == args)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (this.documentSaved != null)
		{
			this.documentSaved(this, args);
		}
	}
}
