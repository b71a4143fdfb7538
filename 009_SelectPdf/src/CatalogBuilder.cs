/*
 * Builds the document catalog dictionary. It tracks viewer page mode and layout, lazily created
 * outline and thread dictionaries, named destinations, an open action and a language. The
 * one-argument constructor starts a new catalog. The two-argument one copies an existing
 * dictionary and reads its entries back, resolving indirect references through the document.
 * WriteTo turns the settings into entries just before the base class serializes the dictionary:
 * page mode and layout names first, then outlines, open action, threads and language.
 */
using System;
using System.Diagnostics;

internal sealed class CatalogBuilder : NamedObjectTable
{
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private LocalViewerPageMode pageMode;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private LocalViewerPageLayout pageLayout;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private NamedObjectTable outlines;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private NamedObjectTable threads;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private Document2 document;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private XmlBackedElement destinations;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private string language;
	/// <summary>
	/// Adds the type entry only if it is absent, then sets the layout to OneColumn. The page mode
	/// keeps its enum default.
	/// </summary>
	public CatalogBuilder(Document2 document)
	{
		if (document == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		this.document = document;
		this.ReadFromCatalogueDictionary();
		pageLayout = LocalViewerPageLayout.OneColumn;
	}
	/// <summary>
	/// A null document throws before any entry is read.
	/// </summary>
	public CatalogBuilder(Document2 document, NamedObjectTable parent)
		: base(parent)
	{
		if (document == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		this.document = document;
		this.ReadFromPdfDocument();
	}
	public Document2 Document()
	{
		return this.document;
	}
	public string Language()
	{
		return language;
	}
	/// <summary>
	/// Setting a different language notifies the document's reader, if one is attached. An equal
	/// value does nothing.
	/// </summary>
	public void Language(string language)
	{
		if (this.language != language)
		{
			this.language = language;
			if (this.document.GetReader() != null)
			{
				this.document.GetReader().abno((PdfObject)this);
			}
		}
	}
	public LocalViewerPageMode PageMode()
	{
		return pageMode;
	}
	public void PageMode(LocalViewerPageMode pageMode)
	{
		if (this.pageMode != pageMode)
		{
			this.pageMode = pageMode;
		}
	}
	public LocalViewerPageLayout PageLayout()
	{
		return pageLayout;
	}
	public void PageLayout(LocalViewerPageLayout pageLayout)
	{
		if (this.pageLayout != pageLayout)
		{
			this.pageLayout = pageLayout;
		}
	}
	/// <summary>
	/// Creates the outline dictionary on first use and registers it with the document. Later calls
	/// return the same object.
	/// </summary>
	public NamedObjectTable Outlines()
	{
		if (outlines == null)
		{
			outlines = new NamedObjectTable();
			document.AddObject((PdfObject)outlines);
		}
		return outlines;
	}
	public void Outlines(NamedObjectTable value)
	{
		if (value == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		outlines = value;
	}
	/// <summary>
	/// Works like Outlines. WriteNameCatalogue calls this, so every write creates and registers a
	/// thread dictionary if none exists.
	/// </summary>
	public NamedObjectTable Threads()
	{
		if (threads == null)
		{
			threads = new NamedObjectTable();
			document.AddObject((PdfObject)threads);
		}
		return threads;
	}
	internal XmlBackedElement Destinations()
	{
		return destinations;
	}
	internal void Destinations(XmlBackedElement value)
	{
		if (value == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		destinations = value;
	}
	public override void WriteTo(CompressingWriter writer)
	{
		if (writer == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		WritePageMode();
		WriteNameCatalogue();
		base.WriteTo(writer);
	}
	/// <summary>
	/// Appends the node to the array stored under one key of the outline dictionary, unwrapping a
	/// WrappedSource first. That array entry must already exist, because nothing here creates it.
	/// </summary>
	internal void AddOutlineEntry(NamedObjectTable node)
	{
		PdfArray array;
		PdfObject pDFObject = Outlines().GetItem(StringResolver.Decode(-75619268));
		if (pDFObject is WrappedSource)
		{
			array = (pDFObject as WrappedSource).Inner() as PdfArray;
		}
		else
		{
			array = pDFObject as PdfArray;
		}
		array.AddItem(new WrappedSource(node));
	}
	private void ReadFromCatalogueDictionary()
	{
		if (!ContainsName(StringResolver.Decode(-75527449)))
		{
			ObjectUri pDFName = ToKey(StringResolver.Decode(-75568689));
			SetNamed(StringResolver.Decode(-75527449), pDFName);
		}
	}
	private void ReadFromPdfDocument()
	{
		// The document is non-null here, since both constructors check it. The flag is true unless
		// the document was loaded from a stream.
		bool pdfIsOnlyReader = document != null ? !document.GetIsLoadedFromStream() : true;
		// Each entry follows the same pattern: resolve it, check its type, and throw on any other
		// type. A malformed catalog therefore stops construction.
		PdfObject dictionary = GetItem(StringResolver.Decode(-75580924));
		if (dictionary != null)
		{
			dictionary = document.ResolveObject(dictionary, pdfIsOnlyReader);
			if (dictionary is ObjectUri)
			{
				PageMode(GetPageModeFromPDFName(dictionary as ObjectUri));
			}
			else
			{
				throw new Exception(StringResolver.Decode(-75892597));
			}
		}
		dictionary = GetItem(StringResolver.Decode(-75580905));
		if (dictionary != null)
		{
			dictionary = document.ResolveObject(dictionary, pdfIsOnlyReader);
			if (dictionary is ObjectUri)
			{
				PageLayout(GetPageLayoutFromPDFName(dictionary as ObjectUri));
			}
			else
			{
				throw new Exception(StringResolver.Decode(-75892597));
			}
		}
		dictionary = GetItem(StringResolver.Decode(-75576731));
		if (dictionary != null)
		{
			dictionary = document.ResolveObject(dictionary, pdfIsOnlyReader);
			if (dictionary is NamedObjectTable)
			{
				outlines = dictionary as NamedObjectTable;
			}
			else
			{
				throw new Exception(StringResolver.Decode(-75892597));
			}
		}
		dictionary = GetItem(StringResolver.Decode(-75564449));
		if (dictionary != null)
		{
			dictionary = document.ResolveObject(dictionary, pdfIsOnlyReader);
			if (dictionary is NamedObjectTable)
			{
				threads = dictionary as NamedObjectTable;
			}
			else
			{
				throw new Exception(StringResolver.Decode(-75892597));
			}
		}
		dictionary = GetItem(StringResolver.Decode(-75624401));
		if (dictionary != null)
		{
			dictionary = document.ResolveObject(dictionary, pdfIsOnlyReader);
			if (dictionary is BufferedPayload)
			{
				destinations = new XmlBackedElement(dictionary as BufferedPayload);
				document.GetObjectRegistry().anye(dictionary, (PdfObject)destinations);
			}
			else
			{
				throw new Exception(StringResolver.Decode(-75892597));
			}
		}
		// Unlike the other entries, any failure reading the language is swallowed and leaves
		// language null.
		try
		{
			dictionary = GetItem(StringResolver.Decode(-75572311));
			if (dictionary != null)
			{
				dictionary = document.ResolveObject(dictionary, pdfIsOnlyReader);
				if (dictionary is TextString)
				{
					language = (dictionary as TextString).xoq();
				}
				else
				{
					throw new Exception(StringResolver.Decode(-75892597));
				}
			}
		}
		catch
		{
		}
	}
	/// <summary>
	/// Any unrecognised name falls back to OneColumn, the same value the first name maps to.
	/// </summary>
	private LocalViewerPageLayout GetPageLayoutFromPDFName(ObjectUri name)
	{
		string text = name.GetPath();
		if (text == StringResolver.Decode(-75893856))
		{
			return LocalViewerPageLayout.OneColumn;
		}
		if (text == StringResolver.Decode(-75893840))
		{
			return LocalViewerPageLayout.SinglePage;
		}
		if (text == StringResolver.Decode(-75893951))
		{
			return LocalViewerPageLayout.TwoColumnLeft;
		}
		if (text == StringResolver.Decode(-75893931))
		{
			return LocalViewerPageLayout.TwoColumnRight;
		}
		return LocalViewerPageLayout.OneColumn;
	}
	/// <summary>
	/// Unrecognised mode names fall back to UseNone.
	/// </summary>
	private LocalViewerPageMode GetPageModeFromPDFName(ObjectUri name)
	{
		string text = name.GetPath();
		if (text == StringResolver.Decode(-75893890))
		{
			return LocalViewerPageMode.FullScreen;
		}
		if (text == StringResolver.Decode(-75894001))
		{
			return LocalViewerPageMode.UseNone;
		}
		if (text == StringResolver.Decode(-75893991))
		{
			return LocalViewerPageMode.UseOC;
		}
		if (text == StringResolver.Decode(-75893995))
		{
			return LocalViewerPageMode.UseOutlines;
		}
		if (text == StringResolver.Decode(-75893957))
		{
			return LocalViewerPageMode.UseThumbs;
		}
		if (text == StringResolver.Decode(-75894581))
		{
			return LocalViewerPageMode.UseAttachments;
		}
		return LocalViewerPageMode.UseNone;
	}
	private void WritePageMode()
	{
		// Enum member names are written as the name values, so renaming a member changes the
		// output.
		ObjectUri pDFName = ToKey(DrawingHelpers.EnumToName(PageMode()));
		SetNamed(StringResolver.Decode(-75580924), pDFName);
		ObjectUri layoutName = ToKey(DrawingHelpers.EnumToName(PageLayout()));
		SetNamed(StringResolver.Decode(-75580905), layoutName);
	}
	private void WriteNameCatalogue()
	{
		// An outline entry already present is kept. Only a missing one is added, pointing at the
		// outline object.
		if (outlines != null && !ContainsName(StringResolver.Decode(-75576731)))
		{
			WrappedSource value = new WrappedSource(outlines);
			SetNamed(StringResolver.Decode(-75576731), value);
		}
		if (document.usd().kmx() != null)
		{
			WriteOpenAction();
		}
		// Thread and language entries are added on every write. Any exception while building or
		// adding them is swallowed, so it does not stop serialization.
		try
		{
			NamedObjectTable threadTable = Threads();
			ObjectUri key = ToKey(StringResolver.Decode(-75564449));
			AddItem(key, new WrappedSource(threadTable));
		}
		catch
		{
		}
		try
		{
			ObjectUri key = ToKey(StringResolver.Decode(-75572311));
			AddItem(key, new TextString(language));
		}
		catch
		{
		}
	}
	/// <summary>
	/// Adds the open action only when the document has one. The cast gives null for an object that
	/// is not an ActionBase.
	/// </summary>
	private void WriteOpenAction()
	{
		if (document.usd().kmx() != null)
		{
			ObjectUri key = ToKey(StringResolver.Decode(-75577292));
			ActionBase action = document.usd().kmx() as ActionBase;
			AddItem(key, action);
		}
	}
}
