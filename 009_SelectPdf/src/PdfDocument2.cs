/*
 * Holds one in-memory PDF document and assembles it for output. The constructors pass an object
 * list, a writer and a root annotation object to apns. The conformance constructor then sets the
 * cross-reference kind, the version and the output intent for archival or print conformance. Most
 * collections are created lazily on first get, and several register themselves in the apoe()
 * dictionary at that moment, so calling a getter can change what gets written. The stream-writing
 * override prepares conformance data, page labels and tagging entries, writes through apod(),
 * raises events and resets the thread-static conformance. Dispose2 releases cached images, fonts
 * and collections and clears shared statics.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Text;
using System.IO;

public sealed partial class PdfDocument2 : Document3, IDisposable
{

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private CellAnchors documentInfo;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private EmbeddedFileCollection embeddedFiles;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private ItemCollection14 pageItems;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private ItemCollection9 structureTree;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private AnnotationCollection annotations;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private PageLayout5 pageSize;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private TreeItemCollection pageLabels;

	/// <summary>
	/// Set only by MarkTagsPending; BuildPageLabelRanges returns immediately while this is false.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private bool tagsPending;

	/// <summary>
	/// Returned by the __nbbded417c15db90197ca764f override; Dispose2 resets it to false.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private bool hasChanges;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private PdfAnnotationDictionary namedDestinations;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private ColorSpace3 colorMode;

	/// <summary>
	/// Thread-static, so the value set by the most recent constructor on a thread applies to every
	/// document on that thread until a write or a dispose resets it to None.
	/// </summary>
	[ThreadStatic]
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	internal static PdfConformance conformance;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private bool disposed;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private bool embedAttachments;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private StructureTreeBuilder structureBuilder;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private bool pendingSignature;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private InvoiceProfile outputIntent;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private ColorProfile colorProfile;

	/// <summary>
	/// Despite its name, this holds ImageSource2 values; Dispose2 frees the memory streams of the
	/// FrameImage entries among them.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	internal Dictionary<string, ImageSource2> fontRegistry;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	internal static PrivateFontCollection privateFonts;

	/// <summary>
	/// Holds PdfFont2 values, each of which Dispose2 disposes.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private Dictionary<string, PdfFont2> imageCache;

	/// <summary>
	/// Thread-static: the static constructor fills it only for the thread that triggers it. Other
	/// threads see null until GetThreadCache creates their own instance.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	[ThreadStatic]
	private static FontMetricsCache threadCache;

	/// <summary>
	/// Shared by all threads and built lazily by GetDefaultFont; Dispose2 of any document nulls it,
	/// so the next caller rebuilds it.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private static MeasuredText defaultFont;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private static object syncRoot;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private static bool autoCompress;

	/// <summary>
	/// Thread-static and kept as the inverse of validateStrict by SetValidateStrict. The static
	/// constructor initializes it only on the first thread.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	[ThreadStatic]
	internal static bool legacyMode;

	/// <summary>
	/// Thread-static, so on threads other than the one that ran the static constructor it starts as
	/// false, not true.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	[ThreadStatic]
	private static bool validateStrict;

	/// <summary>
	/// Not thread-static; SetLenientMode keeps autoCompress as its inverse for every thread.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private static bool lenientMode;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private bool isOpen = true;

	/// <summary>
	/// Runs once per process, so the thread-static fields it assigns get these values only on the
	/// thread that first touches the type.
	/// </summary>
	static PdfDocument2()
	{
		threadCache = new FontMetricsCache();
		defaultFont = null;
		syncRoot = new object();
		autoCompress = true;
		legacyMode = false;
		validateStrict = true;
		lenientMode = false;
		privateFonts = new PrivateFontCollection();
	}

	/// <summary>
	/// Builds the core object graph: an object list, a writer bound to this document, and a root
	/// AnnotationObject added to that list, each handed to an apns overload. The annotations and
	/// page item collections are created here, so they stay non-null until Dispose2.
	/// </summary>
	internal PdfDocument2(bool indexed)
	{
		ObjectList3 objects = new ObjectList3();
		apns(objects);
		DocumentWriter2 writer = new DocumentWriter2();
		writer.SetDocument((Document3)this);
		apns(writer);
		AnnotationObject catalog = new AnnotationObject();
		apns(catalog);
		objects.Add((PdfObject2)catalog);
		// When not indexed, the root object gets position -1 instead of whatever position the list
		// assigned.
		if (!indexed)
		{
			catalog.Position(-1);
		}
		annotations = new AnnotationCollection(this);
		pageItems = new ItemCollection14(this);
		catalog.SetAppearance(annotations);
	}

	/// <summary>
	/// Chains to the parameterless constructor, then stores the thread-wide conformance before any
	/// check, because GetConformance reads that static field.
	/// </summary>
	public PdfDocument2(PdfConformance documentConformance)
		: this()
	{
		conformance = documentConformance;
		// These are all eight PDF/A levels. Each gets a cross-reference table, version 1.4 and an
		// output intent, and the accessible A levels also turn on attachment embedding.
		if (GetConformance() == PdfConformance.Pdf_A1B || GetConformance() == PdfConformance.Pdf_A1A || GetConformance() == PdfConformance.Pdf_A3B || GetConformance() == PdfConformance.Pdf_A2B || GetConformance() == PdfConformance.Pdf_A2A || GetConformance() == PdfConformance.Pdf_A2U || GetConformance() == PdfConformance.Pdf_A3A || GetConformance() == PdfConformance.Pdf_A3U)
		{
			apnz().mkc(CrossRefKind.CrossReferenceTable);
			apnz().mkc(PdfVersion2.Version1_4);
			if (documentConformance == PdfConformance.Pdf_A1A || documentConformance == PdfConformance.Pdf_A2A || documentConformance == PdfConformance.Pdf_A3A)
			{
				SetEmbedAttachments(true);
			}
			AddPdfaOutputIntent();
		}
		else if (documentConformance == PdfConformance.Pdf_X1A2001)
		{
			apnz().mkc(PdfVersion2.Version1_3);
			apnz().mkc(CrossRefKind.CrossReferenceTable);
			base.__neba900ea5939c97cf8478f0a().hie().ToString();
			base.__neba900ea5939c97cf8478f0a().hij();
			apoe().BuildDefaults();
		}
	}

	public InvoiceProfile GetOutputIntent()
	{
		return outputIntent;
	}

	/// <summary>
	/// Hands the value to hhw before storing it, so the document behind apoe() sees it first;
	/// SetColorProfile follows the same order.
	/// </summary>
	public void SetOutputIntent(InvoiceProfile value)
	{
		apoe().GetAppearance().GetDocument().__neba900ea5939c97cf8478f0a().hhw(value);
		outputIntent = value;
	}

	public ColorProfile GetColorProfile()
	{
		return colorProfile;
	}

	public void SetColorProfile(ColorProfile value)
	{
		apoe().GetAppearance().GetDocument().__neba900ea5939c97cf8478f0a().hhw(value);
		colorProfile = value;
	}

	public CellAnchors GetDocumentInfo()
	{
		if (documentInfo == null)
		{
			documentInfo = new CellAnchors();
		}
		return documentInfo;
	}

	public void SetDocumentInfo(CellAnchors value)
	{
		documentInfo = value;
	}

	internal override bool GetIsOpen()
	{
		return isOpen;
	}

	internal override void SetIsOpen(bool value)
	{
		isOpen = value;
	}

	/// <summary>
	/// The first call creates the dictionary and stores its provided object in apoe() under a fixed
	/// key. The entry therefore exists only once someone asks for it, and later calls return the
	/// same instance.
	/// </summary>
	public PdfAnnotationDictionary GetNamedDestinations()
	{
		if (namedDestinations == null)
		{
			namedDestinations = new PdfAnnotationDictionary(apoe());
			apoe()[StringResolver.Decode(-75519770)] = ((ISource)namedDestinations).Provide();
		}
		return namedDestinations;
	}

	public bool GetEmbedAttachments()
	{
		return embedAttachments;
	}

	/// <summary>
	/// Mirrors the flag into apnz() via mke so the writer configuration stays in step with the
	/// field.
	/// </summary>
	public void SetEmbedAttachments(bool value)
	{
		embedAttachments = value;
		apnz().mke(embedAttachments);
	}

	/// <summary>
	/// Returns the page item collection; GetPdfaValidationCount and EnsureFirstPage use its Count
	/// as the page count.
	/// </summary>
	public ItemCollection14 GetPdfaContext()
	{
		return pageItems;
	}

	/// <summary>
	/// Creates the tree on first use and links it under a fixed key inside the bag that a reference
	/// in apoe() points to. If apoe() lacks that reference, GetDictionary() is called, which may
	/// add it, and the lookup is tried once more. When neither lookup yields a PropertyBag3, the
	/// tree is returned but not linked.
	/// </summary>
	public ItemCollection9 GetStructureTree()
	{
		if (structureTree == null)
		{
			structureTree = new ItemCollection9();
			if (apoe().ContainsKey2(StringResolver.Decode(-75576731)))
			{
				ValueReference reference = apoe().GetValue(StringResolver.Decode(-75576731)) as ValueReference;
				if (reference != null)
				{
					PropertyBag3 properties = reference.GetValue() as PropertyBag3;
					if (properties != null)
					{
						properties[StringResolver.Decode(-75564449)] = (PdfObject2)new ValueReference((ISource)structureTree);
					}
				}
			}
			else
			{
				apoe().GetDictionary();
				if (apoe().ContainsKey2(StringResolver.Decode(-75576731)))
				{
					ValueReference reference2 = apoe().GetValue(StringResolver.Decode(-75576731)) as ValueReference;
					if (reference2 != null)
					{
						PropertyBag3 properties2 = reference2.GetValue() as PropertyBag3;
						if (properties2 != null)
						{
							properties2[StringResolver.Decode(-75564449)] = (PdfObject2)new ValueReference((ISource)structureTree);
						}
					}
				}
			}
		}
		return structureTree;
	}

	public AnnotationCollection GetResourceRegistry()
	{
		return annotations;
	}

	internal bool HasPendingSignature()
	{
		return pendingSignature;
	}

	internal void SetPendingSignature(bool value)
	{
		pendingSignature = value;
	}

	/// <summary>
	/// Defaults to a PageLayout5 built with 40f on first access.
	/// </summary>
	public PageLayout5 GetPageSize()
	{
		if (pageSize == null)
		{
			pageSize = new PageLayout5(40f);
		}
		return pageSize;
	}

	public void SetPageSize(PageLayout5 value)
	{
		if (value == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75593062));
		}
		pageSize = value;
	}

	/// <summary>
	/// The first call also registers a reference in apoe(). The writer removes that entry again if
	/// the collection ends up with no children.
	/// </summary>
	public override TreeItemCollection GetPageLabels()
	{
		if (pageLabels == null)
		{
			pageLabels = new TreeItemCollection();
			apoe()[StringResolver.Decode(-75568410)] = (PdfObject2)new ValueReference((ISource)pageLabels);
		}
		return pageLabels;
	}

	/// <summary>
	/// Despite its name, this returns the embedded-file collection, registered once with rbn on the
	/// dictionary. The PDF/A-3 branch of the writer iterates it as the list of attached files.
	/// </summary>
	public EmbeddedFileCollection GetPageTree()
	{
		if (embeddedFiles == null)
		{
			embeddedFiles = new EmbeddedFileCollection();
			apoe().GetDictionary().rbn(embeddedFiles);
		}
		return embeddedFiles;
	}

	/// <summary>
	/// The ScriptSession lives in the color slot of apoe() and is created on demand, so callers
	/// here do not have to create it first.
	/// </summary>
	public ScriptSession GetPageContents()
	{
		if (apoe().GetColor() == null)
		{
			apoe().SetColor(new ScriptSession());
		}
		return apoe().GetColor();
	}

	/// <summary>
	/// Only the default value, CMYK and GrayScale pass through unchanged; any other stored value
	/// reads back as RGB.
	/// </summary>
	public ColorSpace3 GetColorMode()
	{
		if (colorMode == default(ColorSpace3) || colorMode == ColorSpace3.CMYK || colorMode == ColorSpace3.GrayScale)
		{
			return colorMode;
		}
		return ColorSpace3.RGB;
	}

	/// <summary>
	/// Uses the same rule as the getter: for example, any value other than the default, CMYK or
	/// GrayScale is stored as RGB.
	/// </summary>
	public void SetColorMode(ColorSpace3 value)
	{
		if (value == default(ColorSpace3) || value == ColorSpace3.CMYK || value == ColorSpace3.GrayScale)
		{
			colorMode = value;
		}
		else
		{
			colorMode = ColorSpace3.RGB;
		}
	}

	internal override bool __nbbded417c15db90197ca764f()
	{
		return hasChanges;
	}

	/// <summary>
	/// The lock serializes creation, and because the field is thread-static, each thread lazily
	/// receives its own cache.
	/// </summary>
	internal static FontMetricsCache GetThreadCache()
	{
		lock (syncRoot)
		{
			if (threadCache == null)
			{
				threadCache = new FontMetricsCache();
			}
			return threadCache;
		}
	}

	internal static void SetThreadCache(FontMetricsCache value)
	{
		threadCache = value;
	}

	internal static PrivateFontCollection GetPrivateFonts()
	{
		if (privateFonts == null)
		{
			privateFonts = new PrivateFontCollection();
		}
		return privateFonts;
	}

	/// <summary>
	/// Builds 8-point Helvetica metrics under the lock. The return also happens under the lock,
	/// which Dispose2 takes to null the field.
	/// </summary>
	internal static MeasuredText GetDefaultFont()
	{
		lock (syncRoot)
		{
			if (defaultFont == null)
			{
				defaultFont = new StandardFontMetrics(Standard14Font.Helvetica, 8f);
			}
			return defaultFont;
		}
	}

	internal Dictionary<string, ImageSource2> GetFontRegistry()
	{
		if (fontRegistry == null)
		{
			fontRegistry = new Dictionary<string, ImageSource2>();
		}
		return fontRegistry;
	}

	internal Dictionary<string, PdfFont2> GetImageCache()
	{
		if (imageCache == null)
		{
			imageCache = new Dictionary<string, PdfFont2>();
		}
		return imageCache;
	}

	/// <summary>
	/// Counts the page items rather than running any validation.
	/// </summary>
	public override int GetPdfaValidationCount()
	{
		return GetPdfaContext().Count();
	}

	public PdfConformance GetConformance()
	{
		return conformance;
	}

	/// <summary>
	/// Writes the whole document to the stream; a null stream is rejected before any state changes.
	/// </summary>
	public override void __na1cc9dd3b30a435ea1c4fbe0(Stream stream)
	{
		if (stream == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75593047));
		}
		// Lets the page contents' host process this document via abgq before pages and conformance
		// data are finalized.
		if (GetPageContents() != null && GetPageContents().GetHost() != null)
		{
			GetPageContents().GetHost().abgq(this);
		}
		// Guarantees at least one page, because an empty page collection would otherwise be
		// written.
		EnsureFirstPage();
		// Only the PDF/A-1 levels scan font resources through FontSubsetter before the general
		// PDF/A step.
		if (GetConformance() == PdfConformance.Pdf_A1B || GetConformance() == PdfConformance.Pdf_A1A)
		{
			FontSubsetter.ScanFontResources(this);
		}
		if (GetConformance() == PdfConformance.Pdf_A1B || GetConformance() == PdfConformance.Pdf_A1A || GetConformance() == PdfConformance.Pdf_A3B || GetConformance() == PdfConformance.Pdf_A2B || GetConformance() == PdfConformance.Pdf_A2A || GetConformance() == PdfConformance.Pdf_A2U || GetConformance() == PdfConformance.Pdf_A3A || GetConformance() == PdfConformance.Pdf_A3U)
		{
			base.__neba900ea5939c97cf8478f0a().hie();
			// For PDF/A-3 levels with attachments, each file specification is referenced in an
			// array stored in apoe(). When an output intent is set, a file lacking the
			// relationship entry first gets Alternative; with the default intent, files are added
			// unchanged.
			if (GetConformance() == PdfConformance.Pdf_A3B || GetConformance() == PdfConformance.Pdf_A3A || GetConformance() == PdfConformance.Pdf_A3U)
			{
				if (apoe() != null && apoe().GetDictionary() != null && GetPageTree() != null && GetPageTree().GetCount() > 0)
				{
					PdfName relationshipKey = new PdfName(StringResolver.Decode(-75576813));
					ObjectArray2 files = new ObjectArray2();
					for (int i = 0; i < GetPageTree().GetCount(); i++)
					{
						if (GetOutputIntent() == default(InvoiceProfile))
						{
							files.Add((PdfObject2)new ValueReference((PdfObject2)GetPageTree()[i].apzi()));
							continue;
						}
						if (!GetPageTree()[i].apzi().GetEntries().ContainsKey(relationshipKey))
						{
							GetPageTree()[i].apzi().GetEntries()[relationshipKey] = (PdfObject2)new PdfName((Enum)AfRelationship.Alternative);
						}
						files.Add((PdfObject2)new ValueReference((PdfObject2)GetPageTree()[i].apzi()));
					}
					apoe().GetEntries().Add(new PdfName(StringResolver.Decode(-75519846)), (PdfObject2)files);
				}
			}
		}
		BufferedWriter2 writer = new BufferedWriter2(stream);
		writer.SetPayload((Document3)this);
		// An empty label tree is dropped from apoe() so it is not written.
		if (pageLabels != null)
		{
			int num = pageLabels.CountChildren();
			if (num < 1)
			{
				apoe().Remove(StringResolver.Decode(-75568410));
			}
		}
		// When a shared cache exists, the tagging entries are filled in. Existing structure-tree
		// and marked bags are kept, then the structure builder is fetched from apoe().
		if (AnnotationObject.GetSharedCache() != null)
		{
			apoe()[StringResolver.Decode(-75572311)] = (PdfObject2)new TextValue(StringResolver.Decode(-75593052));
			if (!apoe().ContainsKey2(StringResolver.Decode(-75572348)))
			{
				apoe()[StringResolver.Decode(-75572348)] = (PdfObject2)new ValueReference((PdfObject2)AnnotationObject.GetSharedCache());
			}
			if (!apoe().ContainsKey2(StringResolver.Decode(-75568821)))
			{
				apoe()[StringResolver.Decode(-75568821)] = (PdfObject2)new PropertyBag3();
			}
			apnx().hpn(true);
			(apoe().GetValue(StringResolver.Decode(-75568821)) as PropertyBag3)[StringResolver.Decode(-75563635)] = (PdfObject2)new AnnotationItem(true);
			structureBuilder = DocumentWriter2.UnwrapIndirect(apoe().GetValue(StringResolver.Decode(-75572348))) as StructureTreeBuilder;
			// Kids may be stored directly or behind a reference. If the builder tracks as many
			// struct IDs as there are kids, for example 3 and 3, the kids are reordered by those
			// IDs. Otherwise their paths are resolved one by one.
			if (structureBuilder != null && structureBuilder.ReadHasChanges() && structureBuilder.ContainsKey2(StringResolver.Decode(-75685090)))
			{
				ValueReference reference = structureBuilder.GetValue(StringResolver.Decode(-75685090)) as ValueReference;
				ObjectArray2 kids;
				if (reference == null)
				{
					kids = structureBuilder.GetValue(StringResolver.Decode(-75685090)) as ObjectArray2;
				}
				else
				{
					kids = reference.GetValue() as ObjectArray2;
				}
				if (structureBuilder.GetStructIds().Count == kids.GetCount())
				{
					structureBuilder.ReorderKids(kids, structureBuilder.GetStructIds());
				}
				else
				{
					structureBuilder.ResolveKidPaths(kids);
				}
			}
		}
		// Runs after tagging and before writing, because it edits apoe() entries that
		// WriteDocument serializes.
		BuildPageLabelRanges();
		// When afbl() is true and afbf() returns an empty string, FontException is thrown before
		// WriteDocument runs.
		if (apnu().afbl() && apnu().afbf() == string.Empty)
		{
			throw new FontException(StringResolver.Decode(-75568340));
		}
		apod().WriteDocument(writer);
		// Reports the page count through a SampleLayout only when a change handler is attached;
		// the count is passed as both arguments.
		if (itemChangedHandler != null)
		{
			int num2 = GetPdfaContext().Count();
			SampleLayout layout = new SampleLayout(num2, num2);
			apns(layout);
		}
		ContentEventArgs args = new ContentEventArgs(writer);
		apns(args);
		// Resets the thread-wide conformance before the final flush, so the next document on this
		// thread starts from None unless its constructor sets it again.
		conformance = PdfConformance.None;
		writer.FlushStream();
	}

	/// <summary>
	/// The disposed flag makes repeated calls no-ops. The first block runs only when disposing and
	/// apog() are both true. Everything from base.Dispose2 onward runs in every case, including the
	/// clearing of statics that other documents share.
	/// </summary>
	public override void Dispose2(bool disposing)
	{
		if (disposed)
		{
			return;
		}
		disposed = true;
		if (disposing)
		{
			if (GetPageContents() != null && apog())
			{
				GetPageContents().ResetState();
			}
		}
		if (disposing && apog())
		{
			sheetRefs = null;
			apmy = null;
			rowRefs = null;
			if (pageLabels != null)
			{
				pageLabels.ClearChildren();
			}
			itemChangedHandler = null;
			nameRefs = null;
			if (pageItems != null)
			{
				pageItems.Release();
			}
			if (annotations != null)
			{
				annotations.Dispose();
			}
			// Clears the shared default font for all threads; GetDefaultFont recreates it on
			// demand.
			lock (syncRoot)
			{
				defaultFont = null;
			}
		}
		base.Dispose2(disposing);
		conformance = PdfConformance.None;
		documentInfo = null;
		embeddedFiles = null;
		pageItems = null;
		annotations = null;
		pageSize = null;
		pageLabels = null;
		tagsPending = false;
		hasChanges = false;
		namedDestinations = null;
		// Clears a static cache, which affects every document, not just this one.
		AnnotationObject.sharedCache = null;
		if (structureBuilder != null)
		{
			structureBuilder.ClearState();
		}
		if (fontRegistry != null)
		{
			// For a FrameImage whose provider is an IndexedImageReader, the reader's inner image
			// stream is released first, then the frame's own stream. Values that are not
			// FrameImage are only removed by the Clear that follows.
			foreach (KeyValuePair<string, ImageSource2> item in fontRegistry)
			{
				FrameImage frameImage = item.Value as FrameImage;
				if (frameImage == null)
				{
					continue;
				}
				if (frameImage.GetFrameProvider() != null)
				{
					IndexedImageReader reader = frameImage.GetFrameProvider() as IndexedImageReader;
					if (reader != null)
					{
						FrameImage image = reader.Image();
						if (image != null)
						{
							ReleaseImageStream(image);
						}
					}
				}
				ReleaseImageStream(frameImage);
			}
			fontRegistry.Clear();
		}
		// Drops the shared private font collection without disposing it; GetPrivateFonts creates a
		// new one when needed.
		privateFonts = null;
		if (imageCache != null)
		{
			foreach (KeyValuePair<string, PdfFont2> current in imageCache)
			{
				current.Value.Dispose();
			}
			imageCache.Clear();
		}
	}

	/// <summary>
	/// Acts only when a stream is present: inf runs, then the stream is disposed and set to null
	/// through ina, so a second release finds nothing to dispose.
	/// </summary>
	private void ReleaseImageStream(FrameImage image)
	{
		if (image.GetOrCreatePropertyBag() != null && image.GetOrCreatePropertyBag().imz() != null)
		{
			image.GetOrCreatePropertyBag().inf();
			image.GetOrCreatePropertyBag().imz().Dispose();
			image.GetOrCreatePropertyBag().ina((MemoryStream)null);
		}
	}

	/// <summary>
	/// Passes apog() as the disposing flag, so when apog() is false only the unconditional part of
	/// Dispose2 runs.
	/// </summary>
	public void Dispose()
	{
		if (apog())
		{
			Dispose2(true);
		}
		else
		{
			Dispose2(false);
		}
		GC.SuppressFinalize(this);
	}

	/// <summary>
	/// Refuses to clone when apod() has an info dictionary. The shallow MemberwiseClone otherwise
	/// shares every collection and cache with the original.
	/// </summary>
	public object CloneDocument()
	{
		if (apod().GetInfoDictionary() != null)
		{
			throw new ArgumentException(StringResolver.Decode(-75593027));
		}
		return MemberwiseClone();
	}

	/// <summary>
	/// Works on the current thread's cache only. PdfFont2 entries with font data get their data
	/// released, while all other entries are simply removed when the lookup is cleared.
	/// </summary>
	public static void ReleaseFontEntries()
	{
		Dictionary<string, MeasuredText> lookup = GetThreadCache().GetFontLookup();
		if (lookup != null && lookup.Count > 0)
		{
			foreach (KeyValuePair<string, MeasuredText> current in lookup)
			{
				if (current.Value != null && current.Value is PdfFont2 font && font.FontData != null)
				{
					font.FontData.__n2c0037c56ea84efbad8ff9b4();
				}
			}
			lookup.Clear();
		}
	}

	internal static void ResetStatics()
	{
	}

	internal void MarkTagsPending()
	{
		tagsPending = true;
	}

	private void EnsureFirstPage()
	{
		if (GetPdfaContext().Count() == 0)
		{
			GetPdfaContext().CreateNewItem();
		}
	}

	public static bool GetAutoCompress()
	{
		return autoCompress;
	}

	public static void SetAutoCompress(bool value)
	{
		autoCompress = value;
	}

	public static bool GetValidateStrict()
	{
		return validateStrict;
	}

	/// <summary>
	/// Both fields are thread-static, so strict validation and legacy mode change only for the
	/// calling thread, and they always stay opposite.
	/// </summary>
	public static void SetValidateStrict(bool value)
	{
		validateStrict = value;
		if (value)
		{
			legacyMode = false;
		}
		else
		{
			legacyMode = true;
		}
	}

	public static bool GetLenientMode()
	{
		return lenientMode;
	}

	/// <summary>
	/// Turning lenient mode on disables automatic compression process-wide, and turning it off
	/// re-enables it.
	/// </summary>
	public static void SetLenientMode(bool value)
	{
		lenientMode = value;
		if (value)
		{
			autoCompress = false;
		}
		else
		{
			autoCompress = true;
		}
	}

	/// <summary>
	/// Gets or creates a bag in apoe() and replaces its number array with pairs of start index and
	/// format, one pair per container in the resource registry. For example, containers holding 3
	/// and 2 items give [0, format1, 3, format2]. A container without an owner gets a default
	/// ListNumberFormat.
	/// </summary>
	private void BuildPageLabelRanges()
	{
		if (!tagsPending)
		{
			return;
		}
		PropertyBag3 labels = apoe().GetValue(StringResolver.Decode(-75569143)) as PropertyBag3;
		if (labels == null)
		{
			labels = new PropertyBag3();
			apoe()[StringResolver.Decode(-75569143)] = (PdfObject2)labels;
		}
		ObjectArray2 ranges = new ObjectArray2();
		labels[StringResolver.Decode(-75572397)] = (PdfObject2)ranges;
		int num = 0;
		foreach (ShapeContainer item in GetResourceRegistry())
		{
			ListNumberFormat format = item.GetOwner() ?? new ListNumberFormat();
			ranges.Add((PdfObject2)new NumericValue(num));
			ranges.Add(((ISource)format).Provide());
			num += item.CountItems();
		}
	}

	/// <summary>
	/// Builds one output intent dictionary of text and name entries, two of them empty strings,
	/// plus a reference to a new PlotRenderer. The single-element array replaces any earlier array
	/// under that key in apoe().
	/// </summary>
	private void AddPdfaOutputIntent()
	{
		PropertyBag3 intent = new PropertyBag3();
		intent[StringResolver.Decode(-75619286)] = (PdfObject2)new TextValue(StringResolver.Decode(-75567517));
		intent[StringResolver.Decode(-75685778)] = (PdfObject2)new PdfName(StringResolver.Decode(-75567605));
		intent[StringResolver.Decode(-75567589)] = (PdfObject2)new TextValue(StringResolver.Decode(-75567557));
		intent[StringResolver.Decode(-75527449)] = (PdfObject2)new PdfName(StringResolver.Decode(-75567564));
		intent[StringResolver.Decode(-75567141)] = (PdfObject2)new TextValue(string.Empty);
		intent[StringResolver.Decode(-75567123)] = (PdfObject2)new TextValue(string.Empty);
		PlotRenderer profile = new PlotRenderer();
		intent[StringResolver.Decode(-75567120)] = (PdfObject2)new ValueReference((ISource)profile);
		ObjectArray2 intents = new ObjectArray2();
		intents.Add((PdfObject2)intent);
		apoe()[StringResolver.Decode(-75567208)] = (PdfObject2)intents;
	}

	/// <summary>
	/// ImageConverter turns the image into a byte array; the one-byte initial array only supplies
	/// the target type. EncodeBytes then returns the string produced by the apns(byte[]) overload.
	/// </summary>
	internal string EncodeImage(Image img)
	{
		ImageConverter converter = new ImageConverter();
		byte[] mimg = new byte[1];
		mimg = (byte[])converter.ConvertTo(img, mimg.GetType());
		return EncodeBytes(mimg);
	}

	internal string EncodeBytes(byte[] mimg)
	{
		string result = apns(mimg);
		return result;
	}

	internal override ScriptSession GetContentsStore()
	{
		return GetPageContents();
	}

	/// <summary>
	/// Merges the source form's resources first, so imported fields are added after fonts are
	/// available. When apog() is false, each field loses one property entry before apwt adds it
	/// with the canvas.
	/// </summary>
	internal override void __na1cc9dd3b30a435ea1c4fbe0(PdfDocument3 source, DocumentCanvas canvas, List<PropertyNode> fields)
	{
		if (source.apoe().ContainsKey2(StringResolver.Decode(-75619215)))
		{
			MergeAcroFormResources(source);
		}
		for (int i = 0; i < fields.Count; i++)
		{
			if (!apog() && fields[i].GetProperties().ContainsKey2(StringResolver.Decode(-75685735)))
			{
				fields[i].GetProperties().Remove(StringResolver.Decode(-75685735));
			}
			GetPageContents().GetItems().apwt(fields[i], canvas);
		}
		// Maps the source form's reference key to this document's page-contents properties in the
		// source's object cache, so later lookups of that key resolve here. An existing mapping is
		// never overwritten.
		if (apog() && GetPageContents() != null && GetPageContents().GetItems().GetCount() > 0 && source.GetAcroForm() != null)
		{
			ValueReference reference = source.apoe().GetValue(StringResolver.Decode(-75619215)) as ValueReference;
			if (reference != null && !source.apod().GetObjectCache().ContainsKey((PdfObject2)reference.GetKey()))
			{
				IKey key = apod().GetReference((PdfObject2)GetPageContents().GetProperties());
				source.apod().GetObjectCache().Add((PdfObject2)reference.GetKey(), key);
			}
		}
	}

	internal override DocumentCanvas __na1cc9dd3b30a435ea1c4fbe0(PdfDocument3 source, DocumentCanvas canvas, List<ObjectArray2> kids)
	{
		return GetPdfaContext().BuildItem(source, canvas, kids);
	}

	/// <summary>
	/// Returns early, without copying the form flags at the end, when the source form is not a
	/// PropertyBag3. When apog() is true, fonts and resources are copied into this document through
	/// CreateCopy(apod()); otherwise the source objects are used directly.
	/// </summary>
	private void MergeAcroFormResources(PdfDocument3 source)
	{
		PropertyBag3 sourceForm = DocumentWriter2.UnwrapIndirect(source.apoe().GetValue(StringResolver.Decode(-75619215))) as PropertyBag3;
		if (sourceForm == null)
		{
			return;
		}
		PropertyBag3 sourceResources = DocumentWriter2.UnwrapIndirect(sourceForm.GetValue(StringResolver.Decode(-75577821))) as PropertyBag3;
		if (sourceResources != null && sourceResources.ContainsKey2(StringResolver.Decode(-75596960)))
		{
			PropertyBag3 sourceFonts = DocumentWriter2.UnwrapIndirect(sourceResources.GetValue(StringResolver.Decode(-75596960))) as PropertyBag3;
			if (GetPageContents().GetProperties() != null && sourceFonts != null)
			{
				if (GetPageContents().GetProperties().ContainsKey2(StringResolver.Decode(-75577821)))
				{
					PropertyBag3 targetResources = DocumentWriter2.UnwrapIndirect(GetPageContents().GetProperties().GetValue(StringResolver.Decode(-75577821))) as PropertyBag3;
					// This bag is read from the source resources again, not from the target, so
					// missing entries are added to the source's own font dictionary.
					PropertyBag3 mergedFonts = DocumentWriter2.UnwrapIndirect(sourceResources.GetValue(StringResolver.Decode(-75596960))) as PropertyBag3;
					PropertyBag3 copiedFonts = apog() ? sourceFonts.CreateCopy(apod()) as PropertyBag3 : sourceFonts;
					if (copiedFonts != null && targetResources != null)
					{
						foreach (KeyValuePair<PdfName, PdfObject2> item in copiedFonts.GetEntries())
						{
							if (mergedFonts != null && mergedFonts.GetEntries() != null && !mergedFonts.GetEntries().ContainsKey(item.Key))
							{
								mergedFonts.GetEntries().Add(item.Key, item.Value);
							}
							// Source fonts the target lacks are added to the target's font
							// dictionary, and the loop then moves to the next entry.
							PropertyBag3 targetFonts = DocumentWriter2.UnwrapIndirect(targetResources.GetEntries()[new PdfName(StringResolver.Decode(-75596960))]) as PropertyBag3;
							if (targetFonts != null && !targetFonts.GetEntries().ContainsKey(item.Key))
							{
								PropertyBag3 fonts = DocumentWriter2.UnwrapIndirect(targetResources.GetEntries()[new PdfName(StringResolver.Decode(-75596960))]) as PropertyBag3;
								if (fonts != null)
								{
									fonts.GetEntries().Add(item.Key, item.Value);
								}
								continue;
							}
							if (targetFonts == null)
							{
								continue;
							}
							// When both fonts carry the same name under the compared key, that
							// entry is rewritten and the target resources are reinstalled through
							// a new ImageResourceCache, as both symbol table and resources entry,
							// and the properties are marked dirty.
							PropertyBag3 targetFont = DocumentWriter2.UnwrapIndirect(targetFonts.GetEntries()[item.Key]) as PropertyBag3;
							PdfName key = new PdfName(StringResolver.Decode(-75528045));
							if (targetFont == null || mergedFonts == null || mergedFonts.GetEntries() == null || !targetFont.GetEntries().ContainsKey(key) || !mergedFonts.GetEntries().ContainsKey(item.Key))
							{
								continue;
							}
							PdfName targetName = DocumentWriter2.UnwrapIndirect(targetFont.GetEntries()[key]) as PdfName;
							PropertyBag3 sourceFont = DocumentWriter2.UnwrapIndirect(mergedFonts.GetEntries()[item.Key]) as PropertyBag3;
							if (sourceFont != null && sourceFont.ContainsKey3(key))
							{
								PdfName sourceName = DocumentWriter2.UnwrapIndirect(sourceFont.GetEntries()[key]) as PdfName;
								if (targetName != null && sourceName != null && targetName.Equals(sourceName))
								{
									targetFont.GetEntries().Remove(new PdfName(StringResolver.Decode(-75528045)));
									targetFont.GetEntries().Add(new PdfName(StringResolver.Decode(-75528045)), (PdfObject2)sourceName);
									ImageResourceCache resourceCache = new ImageResourceCache(targetResources);
									GetPageContents().SetSymbolTable(resourceCache);
									GetPageContents().GetProperties().SetEntry(StringResolver.Decode(-75577821), (PdfObject2)resourceCache);
									GetPageContents().GetProperties().MarkDirty();
								}
							}
						}
					}
					else if (copiedFonts != null)
					{
						foreach (KeyValuePair<PdfName, PdfObject2> item2 in copiedFonts.GetEntries())
						{
							if (mergedFonts != null && mergedFonts.GetEntries() != null && !mergedFonts.GetEntries().ContainsKey(item2.Key))
							{
								mergedFonts.GetEntries().Add(item2.Key, item2.Value);
							}
						}
					}
					if (mergedFonts != null)
					{
						mergedFonts.MarkDirty();
					}
				}
				else
				{
					// The target has no resources entry, so the source resources, copied when
					// apog() is true, are installed as a whole.
					PropertyBag3 copiedResources = apog() ? sourceResources.CreateCopy(apod()) as PropertyBag3 : sourceResources;
					ImageResourceCache resourceCache2 = new ImageResourceCache(copiedResources);
					GetPageContents().SetSymbolTable(resourceCache2);
					GetPageContents().GetProperties().SetEntry(StringResolver.Decode(-75577821), (PdfObject2)resourceCache2);
					GetPageContents().GetProperties().MarkDirty();
				}
			}
		}
		// Runs whenever a source form bag was found, whether or not any fonts were merged.
		GetPageContents().SetIsInitialized(source.GetAcroForm().GetIsInitialized());
		GetPageContents().SetShouldRefresh(source.GetAcroForm().GetShouldRefresh());
	}
}
