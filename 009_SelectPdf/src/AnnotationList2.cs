/*
 * Keeps the optional content layers of one canvas, which is either a PdfPage4 or a PageElement.
 * Each layer is an Annotation2 held in three places at once: the base collection's item list, a
 * reference in the canvas's content container, and a group dictionary whose reference sits in the
 * shared lists on the page's root content or the element's host. The catalog entry that describes
 * the layers points at those same shared lists. Registration inserts into the lists and moves
 * their counters, and removal undoes both, so adds and removes must stay paired. The constructor
 * parses the existing content streams and wraps the container in two marker streams, and
 * WriteAnnotations relies on that layout when it writes the streams back.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Runtime.CompilerServices;
using System.Text;

/// <summary>
/// Has no layer state of its own beyond the fields below; the order of items comes from the base
/// collection's GetItems list.
/// </summary>
public sealed class AnnotationList2 : ObjectCollection2
{
	/// <summary>
	/// The owning canvas. Every annotation passed in must report this same object from GetSource,
	/// and the code casts it to PdfPage4 or PageElement to choose the page path or the document
	/// path.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private DocumentCanvas document;

	/// <summary>
	/// When set, new layers are collected into a nested array inside rowRefs instead of each
	/// getting its own entry; AddPageGroupReference and AddDocumentGroupReference read it.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	internal bool hideAnnotations;

	/// <summary>
	/// Container count recorded right after the last layer registered in non-hidden mode; the next
	/// non-hidden registration uses it to find the stream it replaces.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private int lastContainerCount;

	/// <summary>
	/// Set by AddDocumentGroupReference when the element's resources already hold a nested
	/// dictionary under the looked-up key; RegisterDocumentGroup then merges into the existing
	/// catalog entry instead of replacing it.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private bool hasMergedGroups;

	/// <summary>
	/// Set by LoadExisting when at least one layer was matched to a catalog group; it forces
	/// WriteAnnotations to write the whole container.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private bool hasExistingGroups;

	/// <summary>
	/// Configuration dictionary that BuildPageDefaultConfig and BuildDocumentDefaultConfig rewrite
	/// and return on every registration, so the catalog always ends up holding this one object.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	internal PropertyBag3 appearanceDictionary = new PropertyBag3();

	/// <summary>
	/// Resource names, with any leading slash removed, that LoadExisting has already turned into
	/// layers; checking it keeps a name used in several streams from producing duplicate layers.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private List<string> processedNames = new List<string>();

	/// <summary>
	/// Static, so CreateAnnotation, both AddAnnotation overloads and AppendAnnotation are
	/// serialized across every instance; the other public methods take no lock.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private static object syncRoot = new object();

	[IndexerName("Item")]
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public Annotation2 this[int index]
	{
		// Returns null when the item at index is not an Annotation2.
		get
		{
			return GetItems()[index] as Annotation2;
		}
		// Replacing an item detaches the old layer from the container and catalog lists first,
		// then stores the new one and moves its container reference to the same index.
		set
		{
			if (value == null)
			{
				throw new ArgumentNullException(StringResolver.Decode(-75594082));
			}
			// Compared by reference, so an annotation built for another canvas is rejected even if
			// that canvas is equal in content.
			if ((object)value.GetSource() != document)
			{
				throw new ArgumentException(StringResolver.Decode(-75595351));
			}
			Annotation2 annotation = this[index];
			if (annotation != null)
			{
				Detach(annotation);
			}
			GetItems()[index] = value;
			MoveToIndex(index, value);
		}
	}

	/// <summary>
	/// Leaves document null, so any method that reaches the canvas needs the other constructor.
	/// </summary>
	public AnnotationList2()
	{
	}

	/// <summary>
	/// Reading the existing layers happens here, so a list built this way already contains the
	/// layers found in the canvas's content streams, plus the two marker streams that LoadExisting
	/// adds to the container.
	/// </summary>
	public AnnotationList2(DocumentCanvas document)
	{
		if (document == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75595374));
		}
		this.document = document;
		DocumentCanvas canvas = document;
		if (canvas != null)
		{
			LoadExisting(canvas);
		}
	}

	/// <summary>
	/// Unlike AddAnnotation it sets no contents, and AppendAnnotation registers a layer only when
	/// the contents are non-null.
	/// </summary>
	public Annotation2 CreateAnnotation()
	{
		lock (syncRoot)
		{
			Annotation2 annotation = new Annotation2(document);
			annotation.SetFieldName(string.Empty);
			AppendAnnotation(annotation);
			return annotation;
		}
	}

	/// <summary>
	/// The contents become the resource name of the layer: a fixed prefix plus a new GUID, so two
	/// layers never share a resource key even when they share a display name.
	/// </summary>
	public Annotation2 AddAnnotation(string name, bool visible)
	{
		lock (syncRoot)
		{
			Annotation2 annotation = new Annotation2(document);
			annotation.SetFieldName(name);
			annotation.SetVisible(visible);
			annotation.SetContents(StringResolver.Decode(-75576306) + Guid.NewGuid().ToString());
			AppendAnnotation(annotation);
			return annotation;
		}
	}

	/// <summary>
	/// Same as the other overload but leaves the visibility at Annotation2's own default.
	/// </summary>
	public Annotation2 AddAnnotation(string name)
	{
		lock (syncRoot)
		{
			Annotation2 annotation = new Annotation2(document);
			annotation.SetFieldName(name);
			annotation.SetContents(StringResolver.Decode(-75576306) + Guid.NewGuid().ToString());
			AppendAnnotation(annotation);
			return annotation;
		}
	}

	/// <summary>
	/// Returns the index of the new item, which is the old count; with two items already in the
	/// list the result is 2.
	/// </summary>
	public int AppendAnnotation(Annotation2 annotation)
	{
		lock (syncRoot)
		{
			if (annotation == null)
			{
				throw new ArgumentNullException(StringResolver.Decode(-75595455));
			}
			if ((object)annotation.GetSource() != document)
			{
				throw new ArgumentException(StringResolver.Decode(-75595351));
			}
			GetItems().Add(annotation);
			// The container reference is appended before registration so that a later MoveToIndex
			// finds it.
			int num = GetItems().Count - 1;
			AddToContainer(num, annotation);
			// An annotation without contents is only listed and added to the container; it gets no
			// group dictionary, resource entry or catalog entry.
			if (annotation.GetContents() != null)
			{
				if (document is PdfPage4)
				{
					RegisterPageGroup(annotation);
				}
				else
				{
					RegisterDocumentGroup(annotation);
				}
			}
			return num;
		}
	}

	/// <summary>
	/// Rebuilds the catalog entry on each call. Because the groups value is the shared orderedRefs
	/// list and the config is the shared appearanceDictionary, replacing the entry still carries
	/// every earlier layer.
	/// </summary>
	private void RegisterPageGroup(Annotation2 annotation)
	{
		PdfPage4 page = document as PdfPage4;
		PropertyBag3 properties = new PropertyBag3();
		// Must run before BuildPageDefaultConfig, since it inserts this layer into the lists that
		// the config points at.
		PdfObject2 groups = AddPageGroupReference(annotation);
		properties[StringResolver.Decode(-75593269)] = groups;
		properties[StringResolver.Decode(-75684883)] = BuildPageDefaultConfig(annotation);
		page.GetRootContent().GetCatalog().SetEntry(StringResolver.Decode(-75567524), properties);
	}

	/// <summary>
	/// Builds the usage dictionary that is stored as the group's usage entry: a reference to a new
	/// print dictionary kept in annotation.annotationDictionary. NeverPrint writes the state name
	/// that is also used as the config's off-list key, AlwaysPrint writes the on-list key, and
	/// PrintWhenVisible writes no state entry.
	/// </summary>
	private PropertyBag3 BuildUsageDictionary(Annotation2 annotation)
	{
		PrintMode printMode;
		PropertyBag3 result = new PropertyBag3();
		// Replaced on every call, so an earlier print dictionary of this annotation is dropped.
		annotation.annotationDictionary = new PropertyBag3();
		annotation.annotationDictionary.SetEntry(StringResolver.Decode(-75527467), new PdfName(StringResolver.Decode(-75683468)));
		printMode = annotation.GetPrintPolicy();
		if (printMode.Equals(PrintMode.NeverPrint))
		{
			annotation.annotationDictionary.SetEntry(StringResolver.Decode(-75593991), new PdfName(StringResolver.Decode(-75593667)));
		}
		else
		{
			printMode = annotation.GetPrintPolicy();
			if (printMode.Equals(PrintMode.AlwaysPrint))
			{
				annotation.annotationDictionary.SetEntry(StringResolver.Decode(-75593991), new PdfName(StringResolver.Decode(-75593692)));
			}
		}
		result.SetEntry(StringResolver.Decode(-75683468), new ValueReference(annotation.annotationDictionary));
		return result;
	}

	/// <summary>
	/// Document version of RegisterPageGroup. When hasMergedGroups is set and the host catalog
	/// already holds a layer entry, it adds this layer to the existing arrays; otherwise it writes
	/// a new entry built from the host's shared lists.
	/// </summary>
	private void RegisterDocumentGroup(Annotation2 annotation)
	{
		PageElement element = document as PageElement;
		PropertyBag3 properties = new PropertyBag3();
		// Runs first because it is the call that may set hasMergedGroups, so even the first layer
		// added can take the merge path.
		PdfObject2 groups = AddDocumentGroupReference(annotation, isInternalLink: true);
		bool merged = false;
		// Merging happens only if the host, its catalog and a layer entry all exist and the
		// resources held a nested dictionary when this layer was registered.
		if (element.GetHost() != null && element.GetHost().GetCatalog() != null && element.GetHost().GetCatalog().ContainsKey2(StringResolver.Decode(-75567524)) && hasMergedGroups)
		{
			// UnwrapIndirect is used because the entry may be stored as a reference rather than as
			// the dictionary itself.
			PropertyBag3 existing = DocumentWriter2.UnwrapIndirect(element.GetHost().GetCatalog().GetValue(StringResolver.Decode(-75567524))) as PropertyBag3;
			if (existing != null && existing.ContainsKey2(StringResolver.Decode(-75593269)))
			{
				ObjectArray2 existingGroups = DocumentWriter2.UnwrapIndirect(existing.GetValue(StringResolver.Decode(-75593269))) as ObjectArray2;
				ObjectArray2 newGroups = groups as ObjectArray2;
				if (existingGroups != null && newGroups != null)
				{
					// merged is set only when both the existing and the new groups are arrays; if
					// either is missing, the whole catalog entry is replaced further down even
					// though the config arrays may already have been changed.
					merged = true;
					foreach (PdfObject2 item in newGroups)
					{
						if (!existingGroups.Contains(item))
						{
							existingGroups.Add(item);
						}
					}
				}
				// Each new group is added only if it is not already present, so repeated
				// registration against the same arrays adds no duplicates.
				if (existing.ContainsKey2(StringResolver.Decode(-75684883)))
				{
					PropertyBag3 config = existing.GetValue(StringResolver.Decode(-75684883)) as PropertyBag3;
					if (config != null)
					{
						ObjectArray2 onGroups = DocumentWriter2.UnwrapIndirect(config.GetValue(StringResolver.Decode(-75593692))) as ObjectArray2;
						ObjectArray2 orderGroups = DocumentWriter2.UnwrapIndirect(config.GetValue(StringResolver.Decode(-75593688))) as ObjectArray2;
						ObjectArray2 offGroups = DocumentWriter2.UnwrapIndirect(config.GetValue(StringResolver.Decode(-75593667))) as ObjectArray2;
						ObjectArray2 autoStates = DocumentWriter2.UnwrapIndirect(config.GetValue(StringResolver.Decode(-75564402))) as ObjectArray2;
						if (orderGroups != null && newGroups != null)
						{
							foreach (PdfObject2 item2 in newGroups)
							{
								if (!orderGroups.Contains(item2))
								{
									orderGroups.Add(item2);
								}
							}
						}
						// Visible layers add every new group to the on list; hidden ones add only
						// this layer's own reference to the off list.
						if (annotation.GetVisible())
						{
							if (onGroups != null && newGroups != null)
							{
								foreach (PdfObject2 item3 in newGroups)
								{
									if (!onGroups.Contains(item3))
									{
										onGroups.Add(item3);
									}
								}
							}
						}
						else if (offGroups != null && newGroups != null && !offGroups.Contains(annotation.GetAction()))
						{
							offGroups.Add(annotation.GetAction());
						}
						// This layer's reference is also added to the groups of each auto-state
						// entry, so the print event applies to it.
						if (autoStates != null && newGroups != null)
						{
							for (int i = 0; i < autoStates.GetCount(); i++)
							{
								PropertyBag3 autoState = DocumentWriter2.UnwrapIndirect(autoStates[i]) as PropertyBag3;
								if (autoState != null && autoState.ContainsKey2(StringResolver.Decode(-75593269)))
								{
									ObjectArray2 stateGroups = DocumentWriter2.UnwrapIndirect(autoState.GetValue(StringResolver.Decode(-75593269))) as ObjectArray2;
									if (stateGroups != null && newGroups != null && !stateGroups.Contains(annotation.GetAction()))
									{
										stateGroups.Add(annotation.GetAction());
									}
								}
							}
						}
					}
				}
			}
		}
		// Falls back to the same shape that RegisterPageGroup writes, pointing at the host's
		// shared lists.
		if (!merged)
		{
			properties[StringResolver.Decode(-75593269)] = groups;
			properties[StringResolver.Decode(-75684883)] = BuildDocumentDefaultConfig(annotation, isInternalLink: true);
			element.GetHost().GetCatalog().SetEntry(StringResolver.Decode(-75567524), properties);
		}
	}

	/// <summary>
	/// Inserts rather than replaces. A layer not yet in the list that has contents is registered
	/// through AppendAnnotation first, and its list entry is removed at once so that the Insert
	/// below leaves it listed only once.
	/// </summary>
	public void SetAnnotationAt(int index, Annotation2 annotation)
	{
		if (index < 0)
		{
			throw new ArgumentOutOfRangeException(StringResolver.Decode(-75595428), StringResolver.Decode(-75602487));
		}
		if (annotation == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75595413));
		}
		if ((object)annotation.GetSource() != document)
		{
			throw new ArgumentException(StringResolver.Decode(-75595351));
		}
		// After that call the container already holds the annotation's reference, so MoveToIndex
		// moves it instead of adding a second one.
		if (!GetItems().Contains(annotation) && annotation.GetContents() != null)
		{
			int index2 = AppendAnnotation(annotation);
			GetItems().RemoveAt(index2);
		}
		// A negative index throws above; an index past the end is left to the list's own Insert
		// check.
		GetItems().Insert(index, annotation);
		MoveToIndex(index, annotation);
	}

	/// <summary>
	/// Builds the group dictionary for a new page layer and adds its reference to the root content
	/// lists, moving each list's insertion counter. It returns the shared orderedRefs list, which
	/// RegisterPageGroup stores as the catalog groups.
	/// </summary>
	private PdfObject2 AddPageGroupReference(Annotation2 annotation)
	{
		PdfPage4 page = document as PdfPage4;
		PropertyBag3 group = new PropertyBag3();
		group[StringResolver.Decode(-75528125)] = new TextValue(annotation.GetFieldName());
		group[StringResolver.Decode(-75527449)] = new PdfName(StringResolver.Decode(-75593710));
		group[StringResolver.Decode(-75594044)] = new PdfName(annotation.GetContents());
		group[StringResolver.Decode(-75594165)] = new AnnotationItem(annotation.GetVisible());
		// Only these three print policies get a usage dictionary and a place in printRefs; any
		// other value leaves the group without one.
		if (annotation.GetPrintPolicy().Equals(PrintMode.AlwaysPrint) || annotation.GetPrintPolicy().Equals(PrintMode.NeverPrint) || annotation.GetPrintPolicy().Equals(PrintMode.PrintWhenVisible))
		{
			annotation.appearanceDictionary = BuildUsageDictionary(annotation);
			group[StringResolver.Decode(-75594026)] = new ValueReference(annotation.appearanceDictionary);
			page.GetRootContent().printRefs.Add(new ValueReference(group));
		}
		// This one reference is reused for orderedRefs, rowRefs or nameRefs, visibleRefs or
		// sheetRefs and the resource cache, so later Contains and Remove calls in Detach and
		// MoveToIndex all match the same object.
		ValueReference reference = new ValueReference(group);
		page.GetRootContent().orderedRefs.Insert(page.GetRootContent().tokenCount, reference);
		annotation.SetDictionary(group);
		annotation.SetAction(reference);
		// In hidden mode consecutive layers share one nested array in rowRefs; the non-hidden path
		// ends any such run.
		if (!hideAnnotations)
		{
			annotation.isHidden = false;
			// lastIndex above zero means a hidden run has just ended. The container entry recorded
			// by lastContainerCount is removed and a new stream is inserted two places before the
			// old end; with num 6 the removal leaves 5 entries and the stream goes in at index 4.
			if (page.GetRootContent().lastIndex > 0)
			{
				int num = document.GetOrCreateContainer().GetCount();
				document.GetOrCreateContainer().RemoveAt(lastContainerCount - 1);
				PdfStream2 stream = new PdfStream2();
				byte[] bytes = Encoding.ASCII.GetBytes(StringResolver.Decode(-75595385));
				stream.AppendBytes(bytes);
				document.GetOrCreateContainer().Insert(num - 2, new ValueReference(stream));
			}
			// A fresh nameRefs array makes sure the next hidden run does not append to the array
			// already placed in rowRefs.
			page.GetRootContent().lastIndex = 0;
			page.GetRootContent().nameRefs = new ObjectArray2();
			page.GetRootContent().rowRefs.Insert(page.GetRootContent().tokenIndex, reference);
			page.GetRootContent().tokenIndex++;
			lastContainerCount = document.GetOrCreateContainer().GetCount();
		}
		else
		{
			// Example: with tokenIndex 2, the first hidden layer puts nameRefs at rowRefs[2] and
			// ends with lastIndex 1 and tokenIndex 3. The second adds to nameRefs, removes
			// rowRefs[2], inserts nameRefs again at 2 and ends with lastIndex 2 and tokenIndex 3,
			// so rowRefs keeps one entry for the run.
			annotation.isHidden = true;
			page.GetRootContent().nameRefs.Insert(page.GetRootContent().lastIndex, reference);
			if (page.GetRootContent().lastIndex != 0)
			{
				page.GetRootContent().rowRefs.RemoveAt(page.GetRootContent().tokenIndex - 1);
				page.GetRootContent().tokenIndex--;
			}
			page.GetRootContent().rowRefs.Insert(page.GetRootContent().tokenIndex, page.GetRootContent().nameRefs);
			page.GetRootContent().lastIndex++;
			page.GetRootContent().tokenIndex++;
		}
		// visibleRefs and sheetRefs feed the config's on and off lists through
		// BuildPageDefaultConfig, so visibility chosen here decides the initial state the catalog
		// reports.
		if (annotation.GetVisible())
		{
			page.GetRootContent().visibleRefs.Insert(page.GetRootContent().depthLimit, reference);
			page.GetRootContent().depthLimit++;
		}
		else
		{
			page.GetRootContent().sheetRefs.Insert(page.GetRootContent().pageCount, reference);
			page.GetRootContent().pageCount++;
		}
		// tokenCount is the insert position into orderedRefs, so it must grow after every insert
		// or the next layer would go in front of this one.
		page.GetRootContent().tokenCount++;
		// The resource key is the layer's contents name, which Detach later matches after trimming
		// a leading slash.
		page.GetResourceCache().SetEntry(annotation.GetContents(), reference);
		return page.GetRootContent().orderedRefs;
	}

	/// <summary>
	/// Same steps as AddPageGroupReference, applied to the element's host lists; only the resource
	/// registration at the end differs.
	/// </summary>
	private PdfObject2 AddDocumentGroupReference(Annotation2 annotation, bool isInternalLink)
	{
		PageElement element = document as PageElement;
		PropertyBag3 group = new PropertyBag3();
		group[StringResolver.Decode(-75528125)] = new TextValue(annotation.GetFieldName());
		group[StringResolver.Decode(-75527449)] = new PdfName(StringResolver.Decode(-75593710));
		group[StringResolver.Decode(-75594044)] = new PdfName(annotation.GetContents());
		group[StringResolver.Decode(-75594165)] = new AnnotationItem(annotation.GetVisible());
		if (annotation.GetPrintPolicy().Equals(PrintMode.AlwaysPrint) || annotation.GetPrintPolicy().Equals(PrintMode.NeverPrint) || annotation.GetPrintPolicy().Equals(PrintMode.PrintWhenVisible))
		{
			annotation.appearanceDictionary = BuildUsageDictionary(annotation);
			group[StringResolver.Decode(-75594026)] = new ValueReference(annotation.appearanceDictionary);
			element.GetHost().printRefs.Add(new ValueReference(group));
		}
		ValueReference reference = new ValueReference(group);
		element.GetHost().orderedRefs.Insert(element.GetHost().tokenCount, reference);
		annotation.SetDictionary(group);
		annotation.SetAction(reference);
		if (!hideAnnotations)
		{
			annotation.isHidden = false;
			if (element.GetHost().lastIndex > 0)
			{
				int num = document.GetOrCreateContainer().GetCount();
				document.GetOrCreateContainer().RemoveAt(lastContainerCount - 1);
				PdfStream2 stream = new PdfStream2();
				byte[] bytes = Encoding.ASCII.GetBytes(StringResolver.Decode(-75595385));
				stream.AppendBytes(bytes);
				document.GetOrCreateContainer().Insert(num - 2, new ValueReference(stream));
			}
			element.GetHost().lastIndex = 0;
			element.GetHost().nameRefs = new ObjectArray2();
			element.GetHost().rowRefs.Insert(element.GetHost().tokenIndex, reference);
			element.GetHost().tokenIndex++;
			lastContainerCount = document.GetOrCreateContainer().GetCount();
		}
		else
		{
			annotation.isHidden = true;
			element.GetHost().nameRefs.Insert(element.GetHost().lastIndex, reference);
			if (element.GetHost().lastIndex != 0)
			{
				element.GetHost().rowRefs.RemoveAt(element.GetHost().tokenIndex - 1);
				element.GetHost().tokenIndex--;
			}
			element.GetHost().rowRefs.Insert(element.GetHost().tokenIndex, element.GetHost().nameRefs);
			element.GetHost().lastIndex++;
			element.GetHost().tokenIndex++;
		}
		if (annotation.GetVisible())
		{
			element.GetHost().visibleRefs.Insert(element.GetHost().depthLimit, reference);
			element.GetHost().depthLimit++;
		}
		else
		{
			element.GetHost().sheetRefs.Insert(element.GetHost().pageCount, reference);
			element.GetHost().pageCount++;
		}
		element.GetHost().tokenCount++;
		// If the resources hold a nested dictionary under this key, the layer goes there and
		// hasMergedGroups is set; otherwise it is stored at the top level of the resources.
		ImageResourceCache resources = element.GetResourceCache();
		if (resources != null && resources.ContainsKey2(StringResolver.Decode(-75593715)))
		{
			PropertyBag3 properties = resources.GetValue(StringResolver.Decode(-75593715)) as PropertyBag3;
			if (properties != null)
			{
				hasMergedGroups = true;
				properties[annotation.GetContents()] = reference;
			}
			else
			{
				resources.SetEntry(annotation.GetContents(), reference);
			}
		}
		else
		{
			resources.SetEntry(annotation.GetContents(), reference);
		}
		return element.GetHost().orderedRefs;
	}

	private void AppendEmptyStream()
	{
		PdfStream2 stream = new PdfStream2();
		byte[] bytes = Encoding.ASCII.GetBytes(StringResolver.Decode(-75595385));
		stream.AppendBytes(bytes);
		document.GetOrCreateContainer().Add(new ValueReference(stream));
	}

	/// <summary>
	/// Points the config at the live rowRefs, visibleRefs and sheetRefs lists rather than copies,
	/// so later inserts and removals show up in the catalog without rebuilding it. The auto-state
	/// entry ties the print event to printRefs.
	/// </summary>
	private PdfObject2 BuildPageDefaultConfig(Annotation2 annotation)
	{
		PdfPage4 page = document as PdfPage4;
		ObjectArray2 autoStates = new ObjectArray2();
		appearanceDictionary[StringResolver.Decode(-75528125)] = new TextValue(StringResolver.Decode(-75593631));
		appearanceDictionary[StringResolver.Decode(-75593688)] = page.GetRootContent().rowRefs;
		appearanceDictionary[StringResolver.Decode(-75593692)] = page.GetRootContent().visibleRefs;
		appearanceDictionary[StringResolver.Decode(-75593667)] = page.GetRootContent().sheetRefs;
		ObjectArray2 events = new ObjectArray2();
		events.Add(new PdfName(StringResolver.Decode(-75683468)));
		PropertyBag3 autoState = new PropertyBag3();
		autoState.SetEntry(StringResolver.Decode(-75593614), events);
		autoState.SetEntry(StringResolver.Decode(-75593269), page.GetRootContent().printRefs);
		autoState.SetEntry(StringResolver.Decode(-75593643), new PdfName(StringResolver.Decode(-75683468)));
		autoStates.Add(new ValueReference(autoState));
		// The auto-state array is attached only when the document conformance is none of the
		// listed PDF/A-2 and PDF/A-3 levels; the document variant below always attaches it.
		if (PdfDocument2.conformance != PdfConformance.Pdf_A3B && PdfDocument2.conformance != PdfConformance.Pdf_A3A && PdfDocument2.conformance != PdfConformance.Pdf_A3U && PdfDocument2.conformance != PdfConformance.Pdf_A2B && PdfDocument2.conformance != PdfConformance.Pdf_A2A && PdfDocument2.conformance != PdfConformance.Pdf_A2U)
		{
			appearanceDictionary[StringResolver.Decode(-75564402)] = autoStates;
		}
		return appearanceDictionary;
	}

	/// <summary>
	/// Document counterpart of BuildPageDefaultConfig, reading the lists from the element's host.
	/// </summary>
	private PdfObject2 BuildDocumentDefaultConfig(Annotation2 annotation, bool isInternalLink)
	{
		PageElement element = document as PageElement;
		ObjectArray2 autoStates = new ObjectArray2();
		appearanceDictionary[StringResolver.Decode(-75528125)] = new TextValue(StringResolver.Decode(-75593631));
		appearanceDictionary[StringResolver.Decode(-75593688)] = element.GetHost().rowRefs;
		appearanceDictionary[StringResolver.Decode(-75593692)] = element.GetHost().visibleRefs;
		appearanceDictionary[StringResolver.Decode(-75593667)] = element.GetHost().sheetRefs;
		ObjectArray2 events = new ObjectArray2();
		events.Add(new PdfName(StringResolver.Decode(-75683468)));
		PropertyBag3 autoState = new PropertyBag3();
		autoState.SetEntry(StringResolver.Decode(-75593614), events);
		autoState.SetEntry(StringResolver.Decode(-75593269), element.GetHost().printRefs);
		autoState.SetEntry(StringResolver.Decode(-75593643), new PdfName(StringResolver.Decode(-75683468)));
		autoStates.Add(new ValueReference(autoState));
		appearanceDictionary[StringResolver.Decode(-75564402)] = autoStates;
		return appearanceDictionary;
	}

	/// <summary>
	/// Throws on null; an annotation not in the list is still passed to Detach, which removes
	/// whatever container and catalog entries match it.
	/// </summary>
	public void Remove7(Annotation2 annotation)
	{
		if (annotation == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75595418));
		}
		GetItems().Remove(annotation);
		Detach(annotation);
	}

	/// <summary>
	/// Compares GetFieldName with value and removes only the first match; no match leaves the list
	/// unchanged.
	/// </summary>
	public void RemoveByName(string value)
	{
		for (int i = 0; i < GetItems().Count; i++)
		{
			Annotation2 annotation = GetItems()[i] as Annotation2;
			if (!(annotation.GetFieldName() == value))
			{
				continue;
			}
			Detach(annotation);
			GetItems().Remove(annotation);
			break;
		}
	}

	/// <summary>
	/// With an empty list every index is rejected, since the upper bound becomes -1.
	/// </summary>
	public void RemoveAt9(int index)
	{
		if (index < 0 || index > GetItems().Count - 1)
		{
			throw new ArgumentOutOfRangeException(StringResolver.Decode(-75595395), StringResolver.Decode(-75594113));
		}
		// Read before RemoveAt so the layer can still be detached after it leaves the list.
		Annotation2 annotation = this[index];
		GetItems().RemoveAt(index);
		if (annotation != null)
		{
			Detach(annotation);
		}
	}

	/// <summary>
	/// Throws on null instead of returning false.
	/// </summary>
	public bool Contains3(Annotation2 value)
	{
		if (value == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75595512));
		}
		return GetItems().Contains(value);
	}

	public int IndexOf(Annotation2 value)
	{
		if (value == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75595513));
		}
		return GetItems().IndexOf(value);
	}

	/// <summary>
	/// Detaches every layer from the container and catalog lists before emptying the item list.
	/// </summary>
	public void ClearAnnotations()
	{
		int num = 0;
		int num2 = GetItems().Count;
		while (num < num2)
		{
			Annotation2 annotation = this[num];
			Detach(annotation);
			num++;
		}
		GetItems().Clear();
	}

	/// <summary>
	/// Writes the content streams followed by a separator. Element streams and streams of a
	/// rendering page are passed through ApplyFilterChain first.
	/// </summary>
	internal void WriteAnnotations(Stream stream)
	{
		PageElement element = document as PageElement;
		bool applyFilters = false;
		bool shared = false;
		if (element != null)
		{
			applyFilters = true;
			if (element.GetHost() != null)
			{
				PdfDocument3 host = element.GetHost() as PdfDocument3;
				if (host != null)
				{
					// shared is true when the element is one of the host's page content streams;
					// its container is then written whole.
					shared = host.PageContentStreams.Contains(element);
				}
			}
		}
		else if ((document as PdfPage4).IsRendering2())
		{
			applyFilters = true;
		}
		byte[] bytes = TextValue.StringToBytes(StringResolver.Decode(-75751888));
		// The +2 stands for the start and end marker streams LoadExisting adds; with 3 items a
		// container of 5 entries uses the per-item path, any other count writes the container as
		// is. Page canvases always use the per-item path.
		if (element != null && (hasExistingGroups || element.GetOrCreateContainer().GetCount() != GetCount() + 2 || shared))
		{
			WriteContainerStreams(element, applyFilters, stream, bytes);
			return;
		}
		int num = 0;
		int num2 = GetCount();
		while (num < num2)
		{
			// Each layer writes the stream it provides, so item order in the list is the output
			// order.
			PdfStream2 content = ((ISource)this[num]).Provide() as PdfStream2;
			if (applyFilters)
			{
				content.ApplyFilterChain();
			}
			content.GetStream().WriteTo(stream);
			stream.Write(bytes, 0, bytes.Length);
			num++;
		}
	}

	/// <summary>
	/// Writes entries stored either as references to streams or as streams; other entries are
	/// skipped without output.
	/// </summary>
	private void WriteContainerStreams(PageElement element, bool applyFilters, Stream stream, byte[] separator)
	{
		for (int i = 0; i < element.GetOrCreateContainer().GetCount(); i++)
		{
			PdfStream2 content = null;
			PdfObject2 obj = element.GetOrCreateContainer()[i];
			if (obj is ValueReference)
			{
				content = (element.GetOrCreateContainer()[i] as ValueReference).GetValue() as PdfStream2;
			}
			else if (obj is PdfStream2)
			{
				content = obj as PdfStream2;
			}
			if (content != null)
			{
				if (applyFilters)
				{
					content.ApplyFilterChain();
				}
				content.GetStream().WriteTo(stream);
				stream.Write(separator, 0, separator.Length);
			}
		}
	}

	/// <summary>
	/// Always appends at the end of the container; the index argument is not used for placement.
	/// </summary>
	private void AddToContainer(int index, Annotation2 value)
	{
		if (value == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75595502));
		}
		ValueReference objectToInsert = new ValueReference(value);
		document.GetOrCreateContainer().Add(objectToInsert);
	}

	/// <summary>
	/// Undoes a layer's registration: container entries, resource entry, the page or host counters
	/// and lists, and the catalog groups and config arrays. A null document returns right after the
	/// argument check.
	/// </summary>
	private void Detach(Annotation2 value)
	{
		if (value == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75594171));
		}
		PropertyBag3 properties = null;
		// A new wrapper is built for the removal, so matching an existing container entry depends
		// on how ValueReference compares.
		ValueReference reference = new ValueReference(value);
		if (document == null)
		{
			return;
		}
		document.GetOrCreateContainer().Remove(reference);
		// The form stream of the annotation's content holder is also taken out of the container
		// when there is one.
		if (value.contentHolder != null && value.contentHolder.GetForm() != null)
		{
			PdfStream2 stream = value.contentHolder.GetForm().GetStream();
			if (stream != null)
			{
				document.GetOrCreateContainer().Remove(new ValueReference(stream));
			}
		}
		PropertyBag3 names = DocumentWriter2.UnwrapIndirect(document.GetDocumentNode().GetValue(StringResolver.Decode(-75517609))) as PropertyBag3;
		if (names != null)
		{
			PropertyBag3 resources = DocumentWriter2.UnwrapIndirect(names.GetValue(StringResolver.Decode(-75593715))) as PropertyBag3;
			if (resources != null)
			{
				foreach (PdfName item in resources.GetKeys())
				{
					// Resource keys are compared with the contents after a leading slash is
					// trimmed; the loop stops at the first match, so the dictionary is not
					// enumerated after it changes.
					if (value.GetContents() != null && item.GetName() == value.GetContents().TrimStart('/'))
					{
						resources.Remove(item);
						break;
					}
				}
			}
		}
		// Removes the reference from the shared lists and steps back the matching counters, so the
		// next insert positions stay in range.
		if (document is PdfPage4)
		{
			RemovePageReferences(document, value);
		}
		else
		{
			RemoveDocumentReferences(document, value, addToPageActions: true);
		}
		// For a page the catalog lists are the same objects already cleaned above; this pass also
		// handles catalogs loaded from an existing document.
		if (document is PageElement)
		{
			if ((document as PageElement).GetHost().GetCatalog().ContainsKey2(StringResolver.Decode(-75567524)))
			{
				properties = DocumentWriter2.UnwrapIndirect((document as PageElement).GetHost().GetCatalog().GetValue(StringResolver.Decode(-75567524))) as PropertyBag3;
			}
		}
		else if ((document as PdfPage4).GetRootContent().GetCatalog().ContainsKey2(StringResolver.Decode(-75567524)))
		{
			properties = DocumentWriter2.UnwrapIndirect((document as PdfPage4).GetRootContent().GetCatalog().GetValue(StringResolver.Decode(-75567524))) as PropertyBag3;
		}
		if (properties == null)
		{
			return;
		}
		ObjectArray2 groups = DocumentWriter2.UnwrapIndirect(properties.GetValue(StringResolver.Decode(-75593269))) as ObjectArray2;
		if (groups != null && groups.Contains(value.GetAction()))
		{
			groups.Remove(value.GetAction());
		}
		PropertyBag3 config = DocumentWriter2.UnwrapIndirect(properties.GetValue(StringResolver.Decode(-75684883))) as PropertyBag3;
		if (config == null)
		{
			return;
		}
		ObjectArray2 orderGroups = DocumentWriter2.UnwrapIndirect(config.GetValue(StringResolver.Decode(-75593688))) as ObjectArray2;
		ObjectArray2 offGroups = DocumentWriter2.UnwrapIndirect(config.GetValue(StringResolver.Decode(-75593667))) as ObjectArray2;
		ObjectArray2 onGroups = DocumentWriter2.UnwrapIndirect(config.GetValue(StringResolver.Decode(-75593692))) as ObjectArray2;
		ObjectArray2 autoStates = DocumentWriter2.UnwrapIndirect(config.GetValue(StringResolver.Decode(-75564402))) as ObjectArray2;
		// Each auto-state's groups loses this layer's reference, the counterpart of the addition
		// in RegisterDocumentGroup.
		if (autoStates != null)
		{
			for (int i = 0; i < autoStates.GetCount(); i++)
			{
				if (autoStates[i] is ValueReference)
				{
					PropertyBag3 autoState = (autoStates[i] as ValueReference).GetValue() as PropertyBag3;
					if (autoState != null)
					{
						ObjectArray2 stateGroups = autoState.GetValue(StringResolver.Decode(-75593269)) as ObjectArray2;
						if (stateGroups != null)
						{
							foreach (object item2 in stateGroups)
							{
								if (((PdfObject2)item2).Equals(value.GetAction()))
								{
									stateGroups.Remove(value.GetAction());
									break;
								}
							}
						}
					}
				}
			}
		}
		if (orderGroups != null)
		{
			foreach (object item3 in orderGroups)
			{
				if (((PdfObject2)item3).Equals(value.GetAction()))
				{
					orderGroups.Remove(value.GetAction());
					break;
				}
			}
		}
		// Whether the on or off list is cleaned follows GetVisible at the time of removal.
		if (value.GetVisible())
		{
			if (onGroups != null)
			{
				foreach (object item4 in onGroups)
				{
					if (((PdfObject2)item4).Equals(value.GetAction()))
					{
						onGroups.Remove(value.GetAction());
						break;
					}
				}
			}
		}
		else if (offGroups != null)
		{
			foreach (object item5 in offGroups)
			{
				if (((PdfObject2)item5).Equals(value.GetAction()))
				{
					offGroups.Remove(value.GetAction());
					break;
				}
			}
		}
	}

	/// <summary>
	/// Each list is touched only if it exists, the action is set and the list holds it, and every
	/// removal steps back its own counter (tokenCount, tokenIndex, depthLimit or pageCount).
	/// </summary>
	private void RemoveDocumentReferences(DocumentCanvas doc, Annotation2 annotation, bool addToPageActions)
	{
		if ((doc as PageElement).GetHost().orderedRefs != null && annotation.GetAction() != null && (doc as PageElement).GetHost().orderedRefs.Contains(annotation.GetAction()))
		{
			(doc as PageElement).GetHost().orderedRefs.Remove(annotation.GetAction());
			(doc as PageElement).GetHost().tokenCount--;
		}
		if ((doc as PageElement).GetHost().rowRefs != null && annotation.GetAction() != null && (doc as PageElement).GetHost().rowRefs.Contains(annotation.GetAction()))
		{
			(doc as PageElement).GetHost().rowRefs.Remove(annotation.GetAction());
			(doc as PageElement).GetHost().tokenIndex--;
		}
		else if ((doc as PageElement).GetHost().rowRefs != null && annotation.GetAction() != null)
		{
			RemoveHiddenLayerReference((doc as PageElement).GetHost(), annotation.GetAction());
		}
		if (annotation.GetVisible())
		{
			if ((doc as PageElement).GetHost().visibleRefs != null && annotation.GetAction() != null && (doc as PageElement).GetHost().visibleRefs.Contains(annotation.GetAction()))
			{
				(doc as PageElement).GetHost().visibleRefs.Remove(annotation.GetAction());
				(doc as PageElement).GetHost().depthLimit--;
			}
		}
		else if ((doc as PageElement).GetHost().sheetRefs != null && annotation.GetAction() != null && (doc as PageElement).GetHost().sheetRefs.Contains(annotation.GetAction()))
		{
			(doc as PageElement).GetHost().sheetRefs.Remove(annotation.GetAction());
			(doc as PageElement).GetHost().pageCount--;
		}
	}

	/// <summary>
	/// A layer added in hidden mode sits in a nested array inside rowRefs. The action is removed from
	/// that array, and an array left empty is removed from rowRefs.
	/// </summary>
	private static void RemoveHiddenLayerReference(Document3 host, ValueReference action)
	{
		foreach (PdfObject2 entry in host.rowRefs)
		{
			ObjectArray2 nested = entry as ObjectArray2;
			if (nested != null && nested.Contains(action))
			{
				nested.Remove(action);
				if ((object)nested == host.nameRefs)
				{
					host.lastIndex--;
				}
				if (nested.GetCount() == 0)
				{
					host.rowRefs.Remove(nested);
					host.tokenIndex--;
				}
				break;
			}
		}
	}

	/// <summary>
	/// Page version of RemoveDocumentReferences, working on the root content lists.
	/// </summary>
	private void RemovePageReferences(DocumentCanvas doc, Annotation2 annotation)
	{
		if ((doc as PdfPage4).GetRootContent().orderedRefs != null && annotation.GetAction() != null && (doc as PdfPage4).GetRootContent().orderedRefs.Contains(annotation.GetAction()))
		{
			(doc as PdfPage4).GetRootContent().orderedRefs.Remove(annotation.GetAction());
			(doc as PdfPage4).GetRootContent().tokenCount--;
		}
		if ((doc as PdfPage4).GetRootContent().rowRefs != null && annotation.GetAction() != null && (doc as PdfPage4).GetRootContent().rowRefs.Contains(annotation.GetAction()))
		{
			(doc as PdfPage4).GetRootContent().rowRefs.Remove(annotation.GetAction());
			(doc as PdfPage4).GetRootContent().tokenIndex--;
		}
		else if ((doc as PdfPage4).GetRootContent().rowRefs != null && annotation.GetAction() != null)
		{
			RemoveHiddenLayerReference((doc as PdfPage4).GetRootContent(), annotation.GetAction());
		}
		if (annotation.GetVisible())
		{
			if ((doc as PdfPage4).GetRootContent().visibleRefs != null && annotation.GetAction() != null && (doc as PdfPage4).GetRootContent().visibleRefs.Contains(annotation.GetAction()))
			{
				(doc as PdfPage4).GetRootContent().visibleRefs.Remove(annotation.GetAction());
				(doc as PdfPage4).GetRootContent().depthLimit--;
			}
		}
		else if ((doc as PdfPage4).GetRootContent().sheetRefs != null && annotation.GetAction() != null && (doc as PdfPage4).GetRootContent().sheetRefs.Contains(annotation.GetAction()))
		{
			(doc as PdfPage4).GetRootContent().sheetRefs.Remove(annotation.GetAction());
			(doc as PdfPage4).GetRootContent().pageCount--;
		}
	}

	/// <summary>
	/// Moves a layer to index in the container and in the order lists. For a page it moves the
	/// action within orderedRefs and rowRefs, which are also the catalog's groups and order, and
	/// for a document it moves it within the catalog arrays.
	/// </summary>
	private void MoveToIndex(int index, Annotation2 annotation)
	{
		if (annotation == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75595479));
		}
		ValueReference reference = new ValueReference(annotation);
		// A registered layer is only moved if its reference is already in the container; an
		// unregistered one is inserted at index, which adds a container entry.
		if (annotation.GetAction() != null && annotation.GetContents() != null)
		{
			if (document.GetOrCreateContainer().Contains(reference))
			{
				int num = document.GetOrCreateContainer().IndexOf(reference);
				document.GetOrCreateContainer().RemoveAt(num);
				document.GetOrCreateContainer().Insert(index, reference);
			}
		}
		else
		{
			document.GetOrCreateContainer().Insert(index, reference);
		}
		if (document is PdfPage4)
		{
			if ((document as PdfPage4).GetRootContent().orderedRefs != null && annotation.GetAction() != null && (document as PdfPage4).GetRootContent().orderedRefs.Contains(annotation.GetAction()))
			{
				int num2 = (document as PdfPage4).GetRootContent().orderedRefs.IndexOf(annotation.GetAction());
				(document as PdfPage4).GetRootContent().orderedRefs.RemoveAt(num2);
				(document as PdfPage4).GetRootContent().orderedRefs.Insert(index, annotation.GetAction());
			}
			if ((document as PdfPage4).GetRootContent().rowRefs != null && annotation.GetAction() != null && (document as PdfPage4).GetRootContent().rowRefs.Contains(annotation.GetAction()))
			{
				int num3 = (document as PdfPage4).GetRootContent().rowRefs.IndexOf(annotation.GetAction());
				(document as PdfPage4).GetRootContent().rowRefs.RemoveAt(num3);
				(document as PdfPage4).GetRootContent().rowRefs.Insert(index, annotation.GetAction());
			}
			return;
		}
		// Without a layer entry in the host catalog there is nothing to reorder beyond the
		// container.
		if (!(document as PageElement).GetHost().GetCatalog().ContainsKey2(StringResolver.Decode(-75567524)))
		{
			return;
		}
		PropertyBag3 properties = DocumentWriter2.UnwrapIndirect((document as PageElement).GetHost().GetCatalog().GetValue(StringResolver.Decode(-75567524))) as PropertyBag3;
		if (properties == null)
		{
			return;
		}
		ObjectArray2 groups = DocumentWriter2.UnwrapIndirect(properties.GetValue(StringResolver.Decode(-75593269))) as ObjectArray2;
		if (groups != null && groups.Contains(annotation.GetAction()))
		{
			groups.Remove(annotation.GetAction());
			groups.Insert(index, annotation.GetAction());
		}
		PropertyBag3 config = DocumentWriter2.UnwrapIndirect(properties.GetValue(StringResolver.Decode(-75684883))) as PropertyBag3;
		if (config != null)
		{
			ObjectArray2 orderGroups = DocumentWriter2.UnwrapIndirect(config.GetValue(StringResolver.Decode(-75593688))) as ObjectArray2;
			if (orderGroups != null && orderGroups.Contains(annotation.GetAction()))
			{
				orderGroups.Remove(annotation.GetAction());
				orderGroups.Insert(index, annotation.GetAction());
			}
		}
	}

	/// <summary>
	/// Reads existing content: every container item is resolved to a stream, and each stream
	/// becomes a layer when its text names a known group resource, or a plain Annotation2
	/// otherwise. Catalog off state and order are then applied, and the container is wrapped in
	/// start and end marker streams.
	/// </summary>
	private void LoadExisting(DocumentCanvas canvas)
	{
		if (canvas == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75595484));
		}
		ObjectArray2 container = document.GetOrCreateContainer();
		PropertyBag3 resources = document.GetResourceCache();
		DocumentWriter2 writer = null;
		PropertyBag3 properties = null;
		PropertyBag3 groupResources = null;
		bool found = false;
		Dictionary<ValueReference, Annotation2> dictionary = new Dictionary<ValueReference, Annotation2>();
		// Group resources and the catalog layer entry are read only for PageElement canvases, so a
		// page gets layers only through LoadFromProperties.
		if (canvas is PdfPage4)
		{
			writer = (canvas as PdfPage4).GetPageRoot();
		}
		else
		{
			writer = (canvas as PageElement).GetDocument();
			groupResources = DocumentWriter2.UnwrapIndirect(resources.GetValue(StringResolver.Decode(-75593715))) as PropertyBag3;
			properties = DocumentWriter2.UnwrapIndirect((canvas as PageElement).GetHost().GetCatalog().GetValue(StringResolver.Decode(-75567524))) as PropertyBag3;
		}
		PdfStream2 startStream = new PdfStream2();
		PdfStream2 endStream = new PdfStream2();
		// Marker bytes used both to wrap a single stream and for the start and end streams added
		// at the end.
		byte saveByte = 113;
		byte newLineByte = 10;
		byte restoreByte = 81;
		foreach (PdfObject2 item in container)
		{
			try
			{
				// Anything that does not resolve to a stream raises LayoutException, which the
				// catch below throws again; other exceptions are swallowed and that item is
				// skipped.
				PdfStream2 stream = writer.WriteObject(item) as PdfStream2;
				if (stream == null)
				{
					throw new LayoutException(StringResolver.Decode(-75595469));
				}
				// Filters are applied only when the canvas is not rendering, so text is searched
				// in decoded form.
				if (!canvas.IsRendering2())
				{
					stream.ApplyFilterChain();
				}
				string text = TextValue.BytesToString(stream.GetBytes());
				// Only when the container holds exactly one non-empty stream that ends in
				// restoreByte in either of its last two bytes is that stream wrapped.
				if (stream.GetBytes().Length != 0 && !canvas.IsRendering2() && container.GetCount() == 1)
				{
					if (stream.GetBytes()[stream.GetBytes().Length - 2] == restoreByte || stream.GetBytes()[stream.GetBytes().Length - 1] == restoreByte)
					{
						byte[] original = stream.GetBytes();
						// A 10-byte stream becomes 14 bytes: saveByte and newline at 0 and 1, the
						// original at 2 to 11, newline and restoreByte at 12 and 13.
						byte[] wrapped = new byte[original.Length + 4];
						wrapped[0] = saveByte;
						wrapped[1] = newLineByte;
						original.CopyTo(wrapped, 2);
						wrapped[wrapped.Length - 2] = newLineByte;
						wrapped[wrapped.Length - 1] = restoreByte;
						stream.SetBytes(wrapped);
					}
				}
				// group and objectReference keep their last values after the scan and are passed
				// on to LoadFromProperties and to the plain fallback.
				PropertyBag3 group = null;
				ValueReference objectReference = null;
				if (properties != null && groupResources != null)
				{
					foreach (KeyValuePair<PdfName, PdfObject2> item2 in groupResources.GetEntries())
					{
						string name = item2.Key.ToString();
						objectReference = item2.Value as ValueReference;
						if (objectReference != null)
						{
							group = objectReference.GetValue() as PropertyBag3;
						}
						else
						{
							group = item2.Value as PropertyBag3;
						}
						// Groups that carry a usage dictionary are read here; those without one
						// fall through to the title and nested-group checks below.
						PropertyBag3 usage = DocumentWriter2.UnwrapIndirect(group.GetValue(StringResolver.Decode(-75594026))) as PropertyBag3;
						if (usage != null)
						{
							// The resource name must appear in the stream text and must not have
							// been used already.
							if (!text.Contains(name) || processedNames.Contains(name.TrimStart('/')))
							{
								continue;
							}
							processedNames.Add(name.TrimStart('/'));
							Annotation2 annotation = new Annotation2(canvas, stream);
							// A print state equal to the on-list name means AlwaysPrint and any
							// other state means NeverPrint; a view state equal to the off-list
							// name marks the layer invisible.
							PropertyBag3 print = DocumentWriter2.UnwrapIndirect(usage.GetValue(StringResolver.Decode(-75683468))) as PropertyBag3;
							PropertyBag3 view = DocumentWriter2.UnwrapIndirect(usage.GetValue(StringResolver.Decode(-75594014))) as PropertyBag3;
							if (print != null)
							{
								annotation.annotationDictionary = print;
								foreach (KeyValuePair<PdfName, PdfObject2> item3 in print.GetEntries())
								{
									if (item3.Key.GetName().Equals(StringResolver.Decode(-75593991)))
									{
										if ((item3.Value as PdfName).GetName().Equals(StringResolver.Decode(-75593692)))
										{
											annotation.SetPrintPolicy(PrintMode.AlwaysPrint);
										}
										else
										{
											annotation.SetPrintPolicy(PrintMode.NeverPrint);
										}
										break;
									}
								}
							}
							if (view != null)
							{
								foreach (KeyValuePair<PdfName, PdfObject2> item4 in view.GetEntries())
								{
									if (item4.Key.GetName().Equals(StringResolver.Decode(-75594098)) && (item4.Value as PdfName).GetName().Equals(StringResolver.Decode(-75593667)))
									{
										annotation.isVisible = false;
										break;
									}
								}
							}
							TextValue title = DocumentWriter2.UnwrapIndirect(group.GetValue(StringResolver.Decode(-75528125))) as TextValue;
							annotation.SetFieldName(title.GetText());
							annotation.SetDictionary(group);
							annotation.SetAction(objectReference);
							annotation.SetContents(name.TrimStart('/'));
							// The stream is mapped to the group reference only once, so a later
							// match of the same reference does not overwrite it.
							if (!GetItems().Contains(annotation))
							{
								GetItems().Add(annotation);
							}
							if (!dictionary.ContainsKey(objectReference))
							{
								dictionary.Add(objectReference, annotation);
							}
							found = true;
							// The scan continues over further resources only if the stream text
							// contains the looked-up marker; otherwise the first match ends it.
							if (text.Contains(StringResolver.Decode(-75526080)))
							{
								continue;
							}
							break;
						}
						// Without a usage dictionary the same name checks apply before a layer is
						// built.
						if (!text.Contains(name) || processedNames.Contains(name.TrimStart('/')))
						{
							continue;
						}
						Annotation2 annotation2 = new Annotation2(canvas, stream);
						annotation2.SetDictionary(group);
						annotation2.SetAction(objectReference);
						found = true;
						// A group with a title is taken directly; note that Dictionary.Add throws
						// if objectReference is already mapped or null, and that exception ends
						// this item's processing in the catch.
						if (group.ContainsKey2(StringResolver.Decode(-75528125)))
						{
							TextValue title2 = DocumentWriter2.UnwrapIndirect(group.GetValue(StringResolver.Decode(-75528125))) as TextValue;
							annotation2.SetFieldName(title2.GetText());
							annotation2.SetContents(name.TrimStart('/'));
							processedNames.Add(name.TrimStart('/'));
							dictionary.Add(objectReference, annotation2);
							GetItems().Add(annotation2);
						}
						else if (group.ContainsKey2(StringResolver.Decode(-75593269)))
						{
							// The nested-groups entry may be a single dictionary or an array of
							// references; each is passed to TryAddGroup, which keeps found true
							// once any succeeds.
							ObjectArray2 members = DocumentWriter2.UnwrapIndirect(group.GetValue(StringResolver.Decode(-75593269))) as ObjectArray2;
							if (members == null)
							{
								group = DocumentWriter2.UnwrapIndirect(group.GetValue(StringResolver.Decode(-75593269))) as PropertyBag3;
								if (group != null)
								{
									objectReference = group.GetValue(StringResolver.Decode(-75593269)) as ValueReference;
									found = TryAddGroup(text, name, canvas, stream, group, dictionary, objectReference, found);
								}
							}
							else
							{
								for (int j = 0; j < members.GetCount(); j++)
								{
									if (members[j] is ValueReference)
									{
										objectReference = members[j] as ValueReference;
										group = (members[j] as ValueReference).GetValue() as PropertyBag3;
										found = TryAddGroup(text, name, canvas, stream, group, dictionary, objectReference, found);
									}
								}
							}
						}
					}
				}
				// Runs for every stream, whatever the scan above found, and may also add layers.
				found = LoadFromProperties(resources, group, objectReference, text, canvas, stream, found, dictionary);
				// A stream that matched no layer is still listed, so every content stream stays in
				// the item list.
				if (!found)
				{
					Annotation2 plain = new Annotation2(canvas, stream);
					GetItems().Add(plain);
					plain.SetDictionary(group);
					plain.SetAction(objectReference);
				}
				else
				{
					// Reset so the next stream starts unmatched.
					found = false;
				}
			}
			catch (Exception e)
			{
				if (e is LayoutException)
				{
					throw new LayoutException(StringResolver.Decode(-75595469));
				}
			}
		}
		// Off state and order are applied only for document canvases, where the catalog entry was
		// read.
		if (properties != null)
		{
			ApplyOffState(properties, dictionary);
			ApplyOrder(properties, dictionary);
			if (dictionary != null && dictionary.Count > 0)
			{
				// Makes WriteAnnotations write the full container instead of only the layer
				// streams.
				hasExistingGroups = true;
			}
		}
		// Start marker at index 0 and end marker after the last entry; WriteAnnotations counts on
		// these two extra entries.
		byte[] marker = new byte[1];
		marker[0] = saveByte;
		startStream.SetBytes(marker);
		container.Insert(0, new ValueReference(startStream));
		marker[0] = restoreByte;
		endStream.SetBytes(marker);
		container.Insert(container.GetCount(), new ValueReference(endStream));
	}

	/// <summary>
	/// Adds one layer for group when the trimmed name occurs in text and was not used before, and
	/// returns true in that case; otherwise it returns found unchanged. Print and view state are
	/// read as in LoadExisting.
	/// </summary>
	private bool TryAddGroup(string text, string groupName, DocumentCanvas canvas, PdfStream2 stream, PropertyBag3 group, Dictionary<ValueReference, Annotation2> groups, ValueReference objectReference, bool found)
	{
		if (text.Contains(groupName.TrimStart('/')) && !processedNames.Contains(groupName.TrimStart('/')))
		{
			Annotation2 annotation = new Annotation2(canvas, stream);
			PropertyBag3 usage = DocumentWriter2.UnwrapIndirect(group.GetValue(StringResolver.Decode(-75594026))) as PropertyBag3;
			if (usage != null)
			{
				PropertyBag3 print = DocumentWriter2.UnwrapIndirect(usage.GetValue(StringResolver.Decode(-75683468))) as PropertyBag3;
				PropertyBag3 view = DocumentWriter2.UnwrapIndirect(usage.GetValue(StringResolver.Decode(-75594014))) as PropertyBag3;
				if (print != null)
				{
					annotation.annotationDictionary = print;
					foreach (KeyValuePair<PdfName, PdfObject2> item in print.GetEntries())
					{
						if (item.Key.GetName().Equals(StringResolver.Decode(-75593991)))
						{
							if ((item.Value as PdfName).GetName().Equals(StringResolver.Decode(-75593692)))
							{
								annotation.SetPrintPolicy(PrintMode.AlwaysPrint);
							}
							else
							{
								annotation.SetPrintPolicy(PrintMode.NeverPrint);
							}
							break;
						}
					}
				}
				if (view != null)
				{
					foreach (KeyValuePair<PdfName, PdfObject2> item2 in view.GetEntries())
					{
						if (item2.Key.GetName().Equals(StringResolver.Decode(-75594098)) && (item2.Value as PdfName).GetName().Equals(StringResolver.Decode(-75593667)))
						{
							annotation.isVisible = false;
							break;
						}
					}
				}
			}
			GetItems().Add(annotation);
			// Dictionary.Add throws for a reference already mapped or a null one.
			groups.Add(objectReference, annotation);
			annotation.SetDictionary(group);
			annotation.SetAction(objectReference);
			processedNames.Add(groupName.TrimStart('/'));
			// The field name and contents are set only when the group has a title; without one the
			// layer keeps Annotation2's defaults.
			if (group.ContainsKey2(StringResolver.Decode(-75528125)))
			{
				TextValue title = DocumentWriter2.UnwrapIndirect(group.GetValue(StringResolver.Decode(-75528125))) as TextValue;
				annotation.SetFieldName(title.GetText());
				annotation.SetContents(groupName.TrimStart('/'));
			}
			found = true;
		}
		return found;
	}

	/// <summary>
	/// For each off-list reference that maps to a loaded layer, marks the layer invisible and, if
	/// its group dictionary has the entry AddPageGroupReference writes from GetVisible, sets that
	/// entry to false.
	/// </summary>
	private void ApplyOffState(PropertyBag3 properties, Dictionary<ValueReference, Annotation2> groups)
	{
		if (properties == null)
		{
			return;
		}
		PropertyBag3 config = DocumentWriter2.UnwrapIndirect(properties.GetValue(StringResolver.Decode(-75684883))) as PropertyBag3;
		if (config == null)
		{
			return;
		}
		// Nothing changes when there is no off list or no layer was mapped.
		ObjectArray2 offGroups = DocumentWriter2.UnwrapIndirect(config.GetValue(StringResolver.Decode(-75593667))) as ObjectArray2;
		if (offGroups == null || groups.Count <= 0)
		{
			return;
		}
		for (int i = 0; i < offGroups.GetCount(); i++)
		{
			if (groups.ContainsKey(offGroups[i] as ValueReference))
			{
				Annotation2 annotation = groups[offGroups[i] as ValueReference];
				if (annotation != null)
				{
					annotation.isVisible = false;
					if (annotation.GetDictionary() != null && annotation.GetDictionary().ContainsKey2(StringResolver.Decode(-75594165)))
					{
						annotation.GetDictionary().SetEntry(StringResolver.Decode(-75594165), new AnnotationItem(false));
					}
				}
			}
		}
	}

	/// <summary>
	/// Second source of layers: entries under another resources key that reference a dictionary
	/// holding a group. Each group, a nested dictionary or each member of an array, goes through
	/// TryAddGroup; found is passed through and returned.
	/// </summary>
	private bool LoadFromProperties(PropertyBag3 resources, PropertyBag3 group, ValueReference objectReference, string text, DocumentCanvas canvas, PdfStream2 stream, bool found, Dictionary<ValueReference, Annotation2> groups)
	{
		if (!resources.ContainsKey2(StringResolver.Decode(-75517593)))
		{
			return found;
		}
		PropertyBag3 entries = DocumentWriter2.UnwrapIndirect(resources.GetValue(StringResolver.Decode(-75517593))) as PropertyBag3;
		if (entries == null)
		{
			return found;
		}
		foreach (KeyValuePair<PdfName, PdfObject2> item in entries.GetEntries())
		{
			if (!(item.Value is ValueReference))
			{
				continue;
			}
			string name = item.Key.ToString();
			PropertyBag3 target = (item.Value as ValueReference).GetValue() as PropertyBag3;
			if (target == null)
			{
				continue;
			}
			// Entries without the group key, or whose group has neither a title nor a groups
			// entry, are skipped.
			if (!target.ContainsKey2(StringResolver.Decode(-75575330)))
			{
				continue;
			}
			group = DocumentWriter2.UnwrapIndirect(target.GetValue(StringResolver.Decode(-75575330))) as PropertyBag3;
			if (!group.ContainsKey2(StringResolver.Decode(-75528125)) && !group.ContainsKey2(StringResolver.Decode(-75593269)))
			{
				continue;
			}
			ObjectArray2 members = DocumentWriter2.UnwrapIndirect(group.GetValue(StringResolver.Decode(-75593269))) as ObjectArray2;
			// When the groups entry is not an array it is either a nested dictionary, used with
			// its own reference, or absent, in which case the group itself is used.
			if (members == null)
			{
				PropertyBag3 nested = DocumentWriter2.UnwrapIndirect(group.GetValue(StringResolver.Decode(-75593269))) as PropertyBag3;
				if (nested != null)
				{
					objectReference = group.GetValue(StringResolver.Decode(-75593269)) as ValueReference;
					group = nested;
					found = TryAddGroup(text, name, canvas, stream, group, groups, objectReference, found);
				}
				else
				{
					group = DocumentWriter2.UnwrapIndirect(target.GetValue(StringResolver.Decode(-75575330))) as PropertyBag3;
					objectReference = target.GetValue(StringResolver.Decode(-75575330)) as ValueReference;
					found = TryAddGroup(text, name, canvas, stream, group, groups, objectReference, found);
				}
			}
			else
			{
				for (int i = 0; i < members.GetCount(); i++)
				{
					group = DocumentWriter2.UnwrapIndirect(members[i]) as PropertyBag3;
					objectReference = members[i] as ValueReference;
					found = TryAddGroup(text, name, canvas, stream, group, groups, objectReference, found);
				}
			}
		}
		return found;
	}

	/// <summary>
	/// Rebuilds the item list in the order of the catalog groups array, taking only references
	/// mapped to a loaded layer. It stops once the list is back to its former count, so items with
	/// no mapping, such as plain streams, are not added back.
	/// </summary>
	private void ApplyOrder(PropertyBag3 properties, Dictionary<ValueReference, Annotation2> groups)
	{
		if (properties == null)
		{
			return;
		}
		ObjectArray2 order = DocumentWriter2.UnwrapIndirect(properties.GetValue(StringResolver.Decode(-75593269))) as ObjectArray2;
		if (order == null)
		{
			return;
		}
		// Example: 3 items (layers A and B plus a plain stream) and groups [B, A] give [B, A]; the
		// count of 3 is never reached, and the plain stream is not in the list afterwards.
		int count = GetItems().Count;
		GetItems().Clear();
		for (int i = 0; i < order.GetCount(); i++)
		{
			if (count <= GetItems().Count)
			{
				break;
			}
			if (groups.ContainsKey(order[i] as ValueReference))
			{
				GetItems().Add(groups[order[i] as ValueReference]);
			}
		}
	}
}
