/*
 * Keeps a document's list of layers and the catalog's layer properties dictionary in step with
 * each other. The constructor that takes a PdfDocument3 reads the existing layer dictionaries into
 * layersByReference, then applies the locked and off states and rebuilds the parent and child
 * links from the order array. AddLayer goes through RegisterLayer, which either writes a new
 * properties dictionary or merges into the existing one; both paths build the layer dictionary and
 * append its reference to the document's running arrays apms, apmy, sheetRefs, rowRefs and apnc.
 * The removal methods drop the item from the list, then delete its reference from every array
 * under the properties dictionary, and can also rewrite page content streams so the layer's marked
 * content is gone. The static lock covers only the add paths.
 */
using System.Collections.Generic;

public sealed class LayerCollection : ObjectCollection2
{
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	internal bool UseLegacyOrder;
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private bool layersBuilt;
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private Document3 document;
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private PrintableElement parentLayer;
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private int skippedContentDepth;
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	internal PropertyBag3 Resources = new PropertyBag3();
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private Dictionary<ValueReference, PrintableElement> layersByReference = new Dictionary<ValueReference, PrintableElement>();

	/// <summary>
	/// Starts with no document, so RemoveLayerReferences skips all catalog edits and removal only
	/// changes the item list, plus content stripping when asked.
	/// </summary>
	internal LayerCollection() {}

	/// <summary>
	/// Builds a child collection whose new layers are nested under parent in the ordering when
	/// UseLegacyOrder is set.
	/// </summary>
	internal LayerCollection(Document3 document, PrintableElement parent)
	{
		this.document = document;
		parentLayer = parent;
	}

	internal LayerCollection(Document3 document)
	{
		if (document == null)
		{
			throw new System.ArgumentNullException(StringResolver.Decode(-75593414));
		}
		this.document = document;
		// Only a PdfDocument3 has its existing layers loaded; for any other document type the
		// collection starts empty.
		if (document is PdfDocument3)
		{
			PdfDocument3 pdfDocument = document as PdfDocument3;
			// With no properties entry in the catalog there are no layers, and the constructor
			// returns before the locked, off and hierarchy passes run.
			if (!pdfDocument.apoe().ContainsKey2(StringResolver.Decode(-75567524)))
			{
				return;
			}
			PropertyBag3 properties = DocumentWriter2.UnwrapIndirect(pdfDocument.apoe().GetValue(StringResolver.Decode(-75567524))) as PropertyBag3;
			if (properties == null)
			{
				return;
			}
			if (properties.ContainsKey2(StringResolver.Decode(-75593269)))
			{
				ObjectArray2 groups = DocumentWriter2.UnwrapIndirect(properties.GetValue(StringResolver.Decode(-75593269))) as ObjectArray2;
				for (int i = 0; i < groups.GetCount(); i++)
				{
					// Only indirect references are read, because those are the keys of
					// layersByReference and the entries the locked, off and order arrays list;
					// direct entries are skipped.
					if (groups[i] is ValueReference)
					{
						ValueReference reference = groups[i] as ValueReference;
						PropertyBag3 attributes = reference.GetValue() as PropertyBag3;
						PrintableElement layer = new PrintableElement();
						// A dictionary without the title key still yields a layer, but that layer
						// gets only its container and parent set, with no attributes, path or
						// print settings.
						if (attributes != null && attributes.ContainsKey2(StringResolver.Decode(-75528125)))
						{
							TextValue title = DocumentWriter2.UnwrapIndirect(attributes.GetValue(StringResolver.Decode(-75528125))) as TextValue;
							layer.ApplyTitle(title.acky());
							layer.Attributes(attributes);
							layer.Content(reference);
							PdfObject2 path = DocumentWriter2.UnwrapIndirect(attributes.GetValue(StringResolver.Decode(-75594044)));
							if (path != null) layer.Path(path.ToString());
							PropertyBag3 usage = DocumentWriter2.UnwrapIndirect(attributes.GetValue(StringResolver.Decode(-75594026))) as PropertyBag3;
							if (usage != null)
							{
								PropertyBag3 print = DocumentWriter2.UnwrapIndirect(usage.GetValue(StringResolver.Decode(-75683468))) as PropertyBag3;
								PropertyBag3 view = DocumentWriter2.UnwrapIndirect(usage.GetValue(StringResolver.Decode(-75594014))) as PropertyBag3;
								if (print != null)
								{
									layer.PrintSettings = print;
									// Only the first entry with the matching key decides the
									// policy: a name equal to the one compared gives AlwaysPrint,
									// and any other name gives NeverPrint. With no such entry the
									// policy keeps the element's default.
									foreach (KeyValuePair<PdfName, PdfObject2> entry in print.GetEntries())
									{
										if (entry.Key.GetName().Equals(StringResolver.Decode(-75593991)))
										{
											if ((entry.Value as PdfName).GetName().Equals(StringResolver.Decode(-75593692)))
											{
												layer.PrintPolicy(PrintMode.AlwaysPrint);
												break;
											}
											layer.PrintPolicy(PrintMode.NeverPrint);
											break;
										}
									}
								}
								if (view != null)
								{
									foreach (KeyValuePair<PdfName, PdfObject2> entry in view.GetEntries())
									{
										// The view dictionary can only turn visibility off; any
										// other entry leaves visible at the element's default.
										if (entry.Key.GetName().Equals(StringResolver.Decode(-75594098)) && (entry.Value as PdfName).GetName().Equals(StringResolver.Decode(-75593667)))
										{
											layer.visible = false;
											break;
										}
									}
								}
							}
						}
						layer.Container(document);
						// Each layer is set as its own parent page, the same as on every add path.
						layer.ParentPage(layer);
						// Dictionary.Add throws when a reference equal to an earlier one appears,
						// so a group array that lists the same layer twice makes construction
						// fail.
						layersByReference.Add(reference, layer);
						GetItems().Add(layer);
					}
				}
			}
			// These calls must come after the loop, because each one looks layers up in
			// layersByReference; locked and off flags go on before the hierarchy is linked.
			ApplyLockedState(properties);
			ApplyOffState(properties);
			BuildHierarchy(properties);
		}
	}

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private static object syncRoot = new object();

	[System.Runtime.CompilerServices.IndexerName("auxi")]
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	public PrintableElement this[int index]
	{
		// The getter returns null for an item that is not a PrintableElement. The setter strips
		// the replaced layer's references and content, stores the new layer, then moves its
		// reference to the same index.
		get { return GetItems()[index] as PrintableElement; }
		set
		{
			if (value == null)
			{
				throw new System.ArgumentNullException(StringResolver.Decode(-75594082));
			}
			PrintableElement previous = this[index];
			if (previous != null)
			{
				RemoveLayerReferences(previous, true);
			}
			GetItems()[index] = value;
			MoveLayerReference(index, value);
		}
	}

	private bool IsInsideSkippedContent()
	{
		return skippedContentDepth > 0;
	}

	/// <summary>
	/// The path is a fixed prefix plus a new GUID, so every added layer gets a distinct path.
	/// Visibility is set before RegisterLayer, so CreateLayerDictionary files the reference under
	/// apmy or sheetRefs to match.
	/// </summary>
	public PrintableElement AddLayer(string title, bool visible)
	{
		PrintableElement layer;
		lock (syncRoot)
		{
			layer = new PrintableElement();
			layer.ApplyTitle(title);
			layer.Container(document);
			layer.Visible(visible);
			layer.Path(StringResolver.Decode(-75576306) + System.Guid.NewGuid().ToString());
			layer.Depth = 0;
			layer.ParentPage(layer);
			RegisterLayer(layer);
		}
		return layer;
	}

	/// <summary>
	/// Same as the other overload but leaves visibility at the element's default, which then
	/// decides whether the reference lands in apmy or sheetRefs.
	/// </summary>
	public PrintableElement AddLayer(string title)
	{
		PrintableElement layer;
		lock (syncRoot)
		{
			layer = new PrintableElement();
			layer.Container(document);
			layer.ApplyTitle(title);
			layer.Path(StringResolver.Decode(-75576306) + System.Guid.NewGuid().ToString());
			layer.Depth = 0;
			layer.ParentPage(layer);
			RegisterLayer(layer);
		}
		return layer;
	}

	/// <summary>
	/// Appends to the list, then writes the layer into the catalog. A PdfDocument2 goes through
	/// PublishLayer, which replaces the properties entry; other documents go through
	/// SyncLayerOrder, which merges when it can. Returns the new item's index, for example 2 when
	/// two layers were already present. The lock is reentrant, so calling from AddLayer while its
	/// lock is held does not block.
	/// </summary>
	private int RegisterLayer(PrintableElement layer)
	{
		lock (syncRoot)
		{
			if (layer == null)
			{
				throw new System.ArgumentNullException(StringResolver.Decode(-75594070));
			}
			GetItems().Add(layer);
			int index = GetItems().Count - 1;
			if (document is PdfDocument2)
			{
				PublishLayer(layer);
			}
			else
			{
				SyncLayerOrder(layer);
			}
			layer.ParentPage(layer);
			return index;
		}
	}

	/// <summary>
	/// The group array stored here is document.apms as returned by CreateLayerDictionary, which
	/// already holds every earlier layer, and the configuration is the shared Resources dictionary.
	/// The catalog entry is replaced on every call.
	/// </summary>
	internal void PublishLayer(PrintableElement layer)
	{
		PropertyBag3 properties = new PropertyBag3();
		PdfObject2 groups = CreateLayerDictionary(layer);
		properties[StringResolver.Decode(-75593269)] = groups;
		properties[StringResolver.Decode(-75684883)] = BuildDefaultConfig(layer);
		document.apoe().SetEntry(StringResolver.Decode(-75567524), (PdfObject2)properties);
	}

	/// <summary>
	/// Gives the layer a fresh print dictionary with a fixed first entry and adds a policy name
	/// only for NeverPrint and AlwaysPrint, so PrintWhenVisible produces a dictionary without that
	/// entry. The returned usage dictionary refers to the print dictionary through a new reference.
	/// </summary>
	private PropertyBag3 BuildUsage(PrintableElement layer)
	{
		PrintMode mode;
		PropertyBag3 usage = new PropertyBag3();
		layer.PrintSettings = new PropertyBag3();
		layer.PrintSettings.SetEntry(StringResolver.Decode(-75527467), (PdfObject2)new PdfName(StringResolver.Decode(-75683468)));
		mode = layer.PrintPolicy();
		if (mode.Equals(PrintMode.NeverPrint))
		{
			layer.PrintSettings.SetEntry(StringResolver.Decode(-75593991), (PdfObject2)new PdfName(StringResolver.Decode(-75593667)));
		}
		else
		{
			mode = layer.PrintPolicy();
			if (mode.Equals(PrintMode.AlwaysPrint))
			{
				layer.PrintSettings.SetEntry(StringResolver.Decode(-75593991), (PdfObject2)new PdfName(StringResolver.Decode(-75593692)));
			}
		}
		usage.SetEntry(StringResolver.Decode(-75683468), (PdfObject2)new ValueReference((PdfObject2)layer.PrintSettings));
		return usage;
	}

	/// <summary>
	/// CreateLayerDictionary runs first and always appends the layer to the document's arrays. If
	/// layersBuilt was already set and the catalog has a properties dictionary with a group array,
	/// missing groups are appended to that array, and the layer's reference is added to every usage
	/// group list and to onArray or offArray by visibility. Otherwise a new properties dictionary
	/// is written.
	/// </summary>
	internal void SyncLayerOrder(PrintableElement layer)
	{
		PropertyBag3 properties = new PropertyBag3();
		PdfObject2 groups = CreateLayerDictionary(layer, true);
		bool merged = false;
		ObjectArray2 newGroups = null;
		if (document != null)
		{
			if (document.apoe() != null && document.apoe().ContainsKey2(StringResolver.Decode(-75567524)) && layersBuilt)
			{
				PropertyBag3 existing = DocumentWriter2.UnwrapIndirect(document.apoe().GetValue(StringResolver.Decode(-75567524))) as PropertyBag3;
				if (existing != null && existing.ContainsKey2(StringResolver.Decode(-75593269)))
				{
					ObjectArray2 existingGroups = DocumentWriter2.UnwrapIndirect(existing.GetValue(StringResolver.Decode(-75593269))) as ObjectArray2;
					newGroups = groups as ObjectArray2;
					if (existingGroups != null && newGroups != null)
					{
						merged = true;
						// newGroups is the whole apms list, which also holds earlier layers; the
						// Contains check keeps them from being listed twice in the existing array.
						foreach (PdfObject2 group in newGroups)
						{
							if (!existingGroups.Contains(group))
							{
								existingGroups.Add(group);
							}
						}
					}
					if (existing.ContainsKey2(StringResolver.Decode(-75684883)))
					{
						PropertyBag3 config = DocumentWriter2.UnwrapIndirect(existing.GetValue(StringResolver.Decode(-75684883))) as PropertyBag3;
						if (config != null)
						{
							ObjectArray2 onArray = null;
							ObjectArray2 offArray = null;
							ObjectArray2 usageArray = null;
							if (config.ContainsKey2(StringResolver.Decode(-75593667)))
								offArray = DocumentWriter2.UnwrapIndirect(config.GetValue(StringResolver.Decode(-75593667))) as ObjectArray2;
							if (config.ContainsKey2(StringResolver.Decode(-75593692)))
								onArray = DocumentWriter2.UnwrapIndirect(config.GetValue(StringResolver.Decode(-75593692))) as ObjectArray2;
							if (config.ContainsKey2(StringResolver.Decode(-75564402)))
								usageArray = DocumentWriter2.UnwrapIndirect(config.GetValue(StringResolver.Decode(-75564402))) as ObjectArray2;
							if (usageArray != null)
							{
								for (int i = 0; i < usageArray.GetCount(); i++)
								{
									if (usageArray[i] is ValueReference || usageArray[i] is PropertyBag3)
									{
										PropertyBag3 usageEntry = null;
										if (usageArray[i] is ValueReference)
											usageEntry = (usageArray[i] as ValueReference).GetValue() as PropertyBag3;
										else
											usageEntry = usageArray[i] as PropertyBag3;
										if (usageEntry != null)
										{
											ObjectArray2 usageGroups = usageEntry.GetValue(StringResolver.Decode(-75593269)) as ObjectArray2;
											if (usageGroups != null && newGroups != null && !usageGroups.Contains((PdfObject2)layer.Content()))
											{
												usageGroups.Add((PdfObject2)layer.Content());
											}
										}
									}
								}
							}
							// A visible layer goes only into onArray and a hidden one only into
							// offArray, each added once thanks to the Contains check.
							if (layer.Visible())
							{
								if (onArray != null && newGroups != null && !onArray.Contains((PdfObject2)layer.Content()))
								{
									onArray.Add((PdfObject2)layer.Content());
								}
							}
							else
							{
								if (offArray != null && newGroups != null && !offArray.Contains((PdfObject2)layer.Content()))
								{
									offArray.Add((PdfObject2)layer.Content());
								}
							}
						}
					}
				}
			}
		}
		// Without a merge the whole entry is replaced by a dictionary built from apms and
		// Resources, so earlier layers stay listed because those running arrays keep them.
		if (!merged)
		{
			properties[StringResolver.Decode(-75593269)] = groups;
			properties[StringResolver.Decode(-75684883)] = BuildDefaultConfig(layer, true);
			document.apoe().SetEntry(StringResolver.Decode(-75567524), (PdfObject2)properties);
		}
	}

	/// <summary>
	/// Rejects a negative index, takes out any existing occurrence of the layer, inserts it at
	/// index, then moves its reference in the source container and the catalog arrays.
	/// </summary>
	public void InsertLayerAt(int index, PrintableElement layer)
	{
		if (index < 0)
		{
			throw new System.ArgumentOutOfRangeException(StringResolver.Decode(-75594079), StringResolver.Decode(-75602487));
		}
		if (layer == null)
		{
			throw new System.ArgumentNullException(StringResolver.Decode(-75594052));
		}
		for (int i = 0; i < GetItems().Count; i++)
		{
			if (GetItems()[i].Equals(layer))
			{
				int position = IndexOfLayer(GetItems()[i] as PrintableElement);
				GetItems().RemoveAt(position);
			}
		}
		GetItems().Insert(index, layer);
		MoveLayerReference(index, layer);
	}

	/// <summary>
	/// Builds the attributes dictionary with title, a fixed name, path and visibility, then wraps
	/// it in a reference. The reference is appended to apms, stored on the layer, placed in the
	/// ordering by AppendToOrder, and listed in apmy if visible or sheetRefs if hidden. Returns
	/// apms, the running list of all layer references.
	/// </summary>
	private PdfObject2 CreateLayerDictionary(PrintableElement layer)
	{
		PropertyBag3 attributes = new PropertyBag3();
		attributes[StringResolver.Decode(-75528125)] = (PdfObject2)new TextValue(layer.Title());
		attributes[StringResolver.Decode(-75527449)] = (PdfObject2)new PdfName(StringResolver.Decode(-75593710));
		attributes[StringResolver.Decode(-75594044)] = (PdfObject2)new PdfName(layer.Path());
		attributes[StringResolver.Decode(-75594165)] = (PdfObject2)new AnnotationItem(layer.Visible());
		// For any of the three print modes the layer gets a usage dictionary, and a reference to
		// the attributes also goes into apnc, which BuildDefaultConfig installs as the usage group
		// list.
		if (layer.PrintPolicy().Equals(PrintMode.AlwaysPrint) || layer.PrintPolicy().Equals(PrintMode.NeverPrint) || layer.PrintPolicy().Equals(PrintMode.PrintWhenVisible))
		{
			layer.PrintDictionary = BuildUsage(layer);
			attributes[StringResolver.Decode(-75594026)] = (PdfObject2)new ValueReference((PdfObject2)layer.PrintDictionary);
			document.apnc.Add((PdfObject2)new ValueReference((PdfObject2)attributes));
		}
		ValueReference reference = new ValueReference((PdfObject2)attributes);
		document.apms.Add((PdfObject2)reference);
		layer.Content(reference);
		layer.Attributes(attributes);
		// This is the properties dictionary as it stood before this layer's entry is written, and
		// it is null for the first layer in a document that has none.
		PropertyBag3 properties = DocumentWriter2.UnwrapIndirect(document.apoe().GetValue(StringResolver.Decode(-75567524))) as PropertyBag3;
		AppendToOrder(properties, reference, layer);
		if (layer.Visible())
		{
			document.apmy.Add((PdfObject2)reference);
		}
		else
		{
			document.sheetRefs.Add((PdfObject2)reference);
		}
		return document.apms;
	}

	/// <summary>
	/// Same steps as the one-argument overload, and it also sets layersBuilt so later
	/// SyncLayerOrder calls merge. The mark argument only selects this overload.
	/// </summary>
	private PdfObject2 CreateLayerDictionary(PrintableElement layer, bool mark)
	{
		PropertyBag3 attributes = new PropertyBag3();
		attributes[StringResolver.Decode(-75528125)] = (PdfObject2)new TextValue(layer.Title());
		attributes[StringResolver.Decode(-75527449)] = (PdfObject2)new PdfName(StringResolver.Decode(-75593710));
		attributes[StringResolver.Decode(-75594044)] = (PdfObject2)new PdfName(layer.Path());
		attributes[StringResolver.Decode(-75594165)] = (PdfObject2)new AnnotationItem(layer.Visible());
		if (layer.PrintPolicy().Equals(PrintMode.AlwaysPrint) || layer.PrintPolicy().Equals(PrintMode.NeverPrint) || layer.PrintPolicy().Equals(PrintMode.PrintWhenVisible))
		{
			layer.PrintDictionary = BuildUsage(layer);
			attributes[StringResolver.Decode(-75594026)] = (PdfObject2)new ValueReference((PdfObject2)layer.PrintDictionary);
			document.apnc.Add((PdfObject2)new ValueReference((PdfObject2)attributes));
		}
		ValueReference reference = new ValueReference((PdfObject2)attributes);
		document.apms.Add((PdfObject2)reference);
		layer.Attributes(attributes);
		layer.Content(reference);
		PropertyBag3 properties = DocumentWriter2.UnwrapIndirect(document.apoe().GetValue(StringResolver.Decode(-75567524))) as PropertyBag3;
		AppendToOrder(properties, reference, layer);
		if (layer.Visible())
		{
			document.apmy.Add((PdfObject2)reference);
		}
		else
		{
			document.sheetRefs.Add((PdfObject2)reference);
		}
		layersBuilt = true;
		return document.apms;
	}

	/// <summary>
	/// Without UseLegacyOrder, rowRefs is first swapped for the order array of the existing
	/// configuration when one exists, so appending edits the catalog's array, and the reference
	/// goes to its end. With UseLegacyOrder the layer is nested under parentLayer, and its ancestor
	/// list is built.
	/// </summary>
	private void AppendToOrder(PropertyBag3 properties, ValueReference reference, PrintableElement layer)
	{
		if (!UseLegacyOrder)
		{
			if (properties != null)
			{
				ObjectArray2 order = null;
				PropertyBag3 config = DocumentWriter2.UnwrapIndirect(properties.GetValue(StringResolver.Decode(-75684883))) as PropertyBag3;
				if (config != null)
				{
					order = DocumentWriter2.UnwrapIndirect(config.GetValue(StringResolver.Decode(-75593688))) as ObjectArray2;
				}
				if (document.rowRefs != null && order != null)
				{
					document.rowRefs = order;
				}
				document.rowRefs.Add((PdfObject2)reference);
				return;
			}
			document.rowRefs.Add((PdfObject2)reference);
			return;
		}
		layer.NestedPage = parentLayer;
		if (properties != null)
		{
			ObjectArray2 order = null;
			PropertyBag3 config = DocumentWriter2.UnwrapIndirect(properties.GetValue(StringResolver.Decode(-75684883))) as PropertyBag3;
			if (config != null)
			{
				order = DocumentWriter2.UnwrapIndirect(config.GetValue(StringResolver.Decode(-75593688))) as ObjectArray2;
			}
			if (document.rowRefs != null && order != null)
			{
				document.rowRefs = order;
			}
		}
		// The first child is simply added to parentLayer.MarkupTable. For later children, the
		// element right after the parent in rowRefs, which is the old child array, is removed so
		// the step below can insert the grown array. For example [P, [A]] becomes [P, [A, B]] when
		// B is added.
		if (parentLayer.SiblingPages.Count == 0)
		{
			parentLayer.MarkupTable.Add((PdfObject2)reference);
		}
		else if (document.rowRefs.Contains((PdfObject2)parentLayer.Content()))
		{
			int position = document.rowRefs.IndexOf((PdfObject2)parentLayer.Content());
			document.rowRefs.RemoveAt(position + 1);
			parentLayer.MarkupTable.Add((PdfObject2)reference);
		}
		else
		{
			parentLayer.MarkupTable.Add((PdfObject2)reference);
		}
		if (document.rowRefs.Contains((PdfObject2)parentLayer.Content()))
		{
			int position = document.rowRefs.IndexOf((PdfObject2)parentLayer.Content());
			document.rowRefs.Insert(position + 1, (PdfObject2)parentLayer.MarkupTable);
		}
		else if (parentLayer.NestedPage != null)
		{
			int position = parentLayer.NestedPage.MarkupTable.IndexOf((PdfObject2)parentLayer.Content());
			if (parentLayer.MarkupTable.GetCount() == 1)
			{
				parentLayer.NestedPage.MarkupTable.Insert(position + 1, (PdfObject2)parentLayer.MarkupTable);
			}
			if (document.rowRefs.Contains((PdfObject2)parentLayer.NestedPage.Content()))
			{
				position = document.rowRefs.IndexOf((PdfObject2)parentLayer.NestedPage.Content());
				document.rowRefs.RemoveAt(position + 1);
				document.rowRefs.Insert(position + 1, (PdfObject2)parentLayer.NestedPage.MarkupTable);
			}
		}
		else if (document is PdfDocument3)
		{
			// Fallback for a PdfDocument3: searches the nested arrays of rowRefs for the parent
			// and inserts the child array after it, only on the first child.
			for (int i = 0; i < document.rowRefs.GetCount(); i++)
			{
				if (document.rowRefs[i] is ObjectArray2 && (document.rowRefs[i] as ObjectArray2).Contains((PdfObject2)parentLayer.Content()))
				{
					int position = (document.rowRefs[i] as ObjectArray2).IndexOf((PdfObject2)parentLayer.Content());
					if (parentLayer.MarkupTable.GetCount() == 1)
					{
						(document.rowRefs[i] as ObjectArray2).Insert(position + 1, (PdfObject2)parentLayer.MarkupTable);
						break;
					}
				}
			}
		}
		// ChildPages lists ancestors from outermost to the immediate parent. For example, if the
		// parent P has ChildPages [G], the new layer gets [G, P]; under a parent with none it gets
		// just [P].
		parentLayer.SiblingPages.Add(layer);
		if (parentLayer.ChildPages.Count == 0)
		{
			layer.ChildPages.Add(parentLayer);
			return;
		}
		for (int i = 0; i < parentLayer.ChildPages.Count; i++)
		{
			if (!layer.ChildPages.Contains(parentLayer.ChildPages[i]))
			{
				layer.ChildPages.Add(parentLayer.ChildPages[i]);
			}
		}
		layer.ChildPages.Add(parentLayer);
	}

	/// <summary>
	/// Refills Resources with a fixed title, the document's rowRefs, apmy and sheetRefs arrays, and
	/// a usage array holding one dictionary whose group list is apnc and whose category list has a
	/// single fixed name.
	/// </summary>
	private PdfObject2 BuildDefaultConfig(PrintableElement layer)
	{
		ObjectArray2 usageArray = new ObjectArray2();
		Resources[StringResolver.Decode(-75528125)] = (PdfObject2)new TextValue(StringResolver.Decode(-75593631));
		Resources[StringResolver.Decode(-75593688)] = (PdfObject2)document.rowRefs;
		Resources[StringResolver.Decode(-75593692)] = (PdfObject2)document.apmy;
		Resources[StringResolver.Decode(-75593667)] = (PdfObject2)document.sheetRefs;
		ObjectArray2 categories = new ObjectArray2();
		categories.Add((PdfObject2)new PdfName(StringResolver.Decode(-75683468)));
		PropertyBag3 usageEntry = new PropertyBag3();
		usageEntry.SetEntry(StringResolver.Decode(-75593614), (PdfObject2)categories);
		usageEntry.SetEntry(StringResolver.Decode(-75593269), (PdfObject2)document.apnc);
		usageEntry.SetEntry(StringResolver.Decode(-75593643), (PdfObject2)new PdfName(StringResolver.Decode(-75683468)));
		usageArray.Add((PdfObject2)new ValueReference((PdfObject2)usageEntry));
		Resources[StringResolver.Decode(-75564402)] = (PdfObject2)usageArray;
		return Resources;
	}

	/// <summary>
	/// Same content as the other overload; the mark argument only selects it.
	/// </summary>
	private PdfObject2 BuildDefaultConfig(PrintableElement layer, bool mark)
	{
		ObjectArray2 usageArray = new ObjectArray2();
		Resources[StringResolver.Decode(-75528125)] = (PdfObject2)new TextValue(StringResolver.Decode(-75593631));
		Resources[StringResolver.Decode(-75593688)] = (PdfObject2)document.rowRefs;
		Resources[StringResolver.Decode(-75593692)] = (PdfObject2)document.apmy;
		Resources[StringResolver.Decode(-75593667)] = (PdfObject2)document.sheetRefs;
		ObjectArray2 categories = new ObjectArray2();
		categories.Add((PdfObject2)new PdfName(StringResolver.Decode(-75683468)));
		PropertyBag3 usageEntry = new PropertyBag3();
		usageEntry.SetEntry(StringResolver.Decode(-75593614), (PdfObject2)categories);
		usageEntry.SetEntry(StringResolver.Decode(-75593269), (PdfObject2)document.apnc);
		usageEntry.SetEntry(StringResolver.Decode(-75593643), (PdfObject2)new PdfName(StringResolver.Decode(-75683468)));
		usageArray.Add((PdfObject2)new ValueReference((PdfObject2)usageEntry));
		Resources[StringResolver.Decode(-75564402)] = (PdfObject2)usageArray;
		return Resources;
	}

	/// <summary>
	/// Removes the layer from the list and from the catalog arrays without touching page content.
	/// </summary>
	public void RemoveLayer(PrintableElement layer)
	{
		if (layer == null)
		{
			throw new System.ArgumentNullException(StringResolver.Decode(-75594171));
		}
		GetItems().Remove(layer);
		RemoveLayerReferences(layer, false);
	}

	/// <summary>
	/// Same as RemoveLayer, but the caller decides whether page content marked for the layer is
	/// stripped as well.
	/// </summary>
	public void DetachLayer(PrintableElement layer, bool stripContent)
	{
		if (layer == null)
		{
			throw new System.ArgumentNullException(StringResolver.Decode(-75594171));
		}
		GetItems().Remove(layer);
		RemoveLayerReferences(layer, stripContent);
	}

	/// <summary>
	/// Titles are compared with ==, an exact ordinal match. The i-- after a removal makes the item
	/// that moves into slot i the next one checked, so two adjacent layers with the same title are
	/// both removed.
	/// </summary>
	public void RemoveLayersNamed(string title)
	{
		for (int i = 0; i < GetItems().Count; i++)
		{
			PrintableElement layer = GetItems()[i] as PrintableElement;
			if (layer.Title() == title)
			{
				RemoveLayerReferences(layer, false);
				GetItems().Remove(layer);
				i--;
			}
		}
	}

	/// <summary>
	/// Same loop as the other overload, with content stripping chosen by stripContent.
	/// </summary>
	public void RemoveLayersNamed(string title, bool stripContent)
	{
		for (int i = 0; i < GetItems().Count; i++)
		{
			PrintableElement layer = GetItems()[i] as PrintableElement;
			if (layer.Title() == title)
			{
				RemoveLayerReferences(layer, stripContent);
				GetItems().Remove(layer);
				i--;
			}
		}
	}

	/// <summary>
	/// The valid range is 0 to Count-1. The item is taken out of the list before its references are
	/// cleared, and its content is not stripped.
	/// </summary>
	public void RemoveLayerAt(int index)
	{
		if (index < 0 || index > GetItems().Count - 1)
		{
			throw new System.ArgumentOutOfRangeException(StringResolver.Decode(-75594144), StringResolver.Decode(-75594113));
		}
		PrintableElement layer = this[index];
		GetItems().RemoveAt(index);
		if (layer != null)
		{
			RemoveLayerReferences(layer, false);
		}
	}

	/// <summary>
	/// Same as the other overload, but strips the layer's page content when stripContent is true.
	/// </summary>
	public void RemoveLayerAt(int index, bool stripContent)
	{
		if (index < 0 || index > GetItems().Count - 1)
		{
			throw new System.ArgumentOutOfRangeException(StringResolver.Decode(-75594204), StringResolver.Decode(-75594113));
		}
		PrintableElement layer = this[index];
		GetItems().RemoveAt(index);
		if (layer != null)
		{
			RemoveLayerReferences(layer, stripContent);
		}
	}

	public bool ContainsLayer(PrintableElement layer)
	{
		if (layer == null)
		{
			throw new System.ArgumentNullException(StringResolver.Decode(-75594171));
		}
		return GetItems().Contains(layer);
	}

	/// <summary>
	/// Returns true at the first layer whose title matches exactly, and false when none does or the
	/// list is empty.
	/// </summary>
	public bool ContainsLayerNamed(string title)
	{
		if (title == null)
		{
			throw new System.ArgumentNullException(StringResolver.Decode(-75594189));
		}
		bool result = false;
		for (int i = 0; i < GetItems().Count; i++)
		{
			PrintableElement layer = GetItems()[i] as PrintableElement;
			if (layer.Title() == title)
			{
				result = GetItems().Contains(layer);
				break;
			}
		}
		return result;
	}

	public int IndexOfLayer(PrintableElement layer)
	{
		if (layer == null)
		{
			throw new System.ArgumentNullException(StringResolver.Decode(-75594171));
		}
		return GetItems().IndexOf(layer);
	}

	/// <summary>
	/// Each layer's references and content are removed while the list is still intact, so indexing
	/// stays valid; the list is cleared only after the loop.
	/// </summary>
	public void RemoveAllLayers()
	{
		for (int i = 0; i < GetItems().Count; i++)
		{
			PrintableElement layer = this[i];
			RemoveLayerReferences(layer, true);
		}
		GetItems().Clear();
	}

	/// <summary>
	/// Takes the layer's Content reference out of the group array, the order array (searching
	/// nested arrays), the locked array, the usage group lists, and onArray or offArray, then
	/// strips page content if asked. Each step removes one occurrence.
	/// </summary>
	private void RemoveLayerReferences(PrintableElement layer, bool stripContent)
	{
		if (layer == null)
		{
			throw new System.ArgumentNullException(StringResolver.Decode(-75594171));
		}
		PropertyBag3 catalog = null;
		if (layer != null || document != null)
		{
			if (document != null)
			{
				catalog = document.apoe();
				if (catalog.ContainsKey2(StringResolver.Decode(-75567524)))
				{
					PropertyBag3 properties = DocumentWriter2.UnwrapIndirect(catalog.GetValue(StringResolver.Decode(-75567524))) as PropertyBag3;
					if (properties != null)
					{
						ObjectArray2 groups = DocumentWriter2.UnwrapIndirect(properties.GetValue(StringResolver.Decode(-75593269))) as ObjectArray2;
						if (groups != null)
							RemoveFromArray(layer, groups);
						if (properties.ContainsKey2(StringResolver.Decode(-75684883)))
						{
							PropertyBag3 config = DocumentWriter2.UnwrapIndirect(properties.GetValue(StringResolver.Decode(-75684883))) as PropertyBag3;
							if (config != null)
							{
								ObjectArray2 onArray = null;
								ObjectArray2 offArray = null;
								if (config.ContainsKey2(StringResolver.Decode(-75593688)))
								{
									ObjectArray2 order = DocumentWriter2.UnwrapIndirect(config.GetValue(StringResolver.Decode(-75593688))) as ObjectArray2;
									if (order != null)
										RemoveFromOrder(layer, order, new List<ObjectArray2>());
								}
								if (config.ContainsKey2(StringResolver.Decode(-75682659)))
								{
									ObjectArray2 locked = DocumentWriter2.UnwrapIndirect(config.GetValue(StringResolver.Decode(-75682659))) as ObjectArray2;
									if (locked != null)
									{
										RemoveFromLockedArray(layer, locked);
									}
								}
								if (config.ContainsKey2(StringResolver.Decode(-75593667)))
									offArray = DocumentWriter2.UnwrapIndirect(config.GetValue(StringResolver.Decode(-75593667))) as ObjectArray2;
								if (config.ContainsKey2(StringResolver.Decode(-75593692)))
									onArray = DocumentWriter2.UnwrapIndirect(config.GetValue(StringResolver.Decode(-75593692))) as ObjectArray2;
								if (config.ContainsKey2(StringResolver.Decode(-75564402)))
								{
									ObjectArray2 usageArray = DocumentWriter2.UnwrapIndirect(config.GetValue(StringResolver.Decode(-75564402))) as ObjectArray2;
									if (usageArray != null)
									{
										RemoveFromUsageGroups(layer, usageArray);
									}
								}
								// Only the array that matches the layer's current Visible state is
								// edited.
								RemoveFromStateArrays(layer, onArray, offArray);
							}
						}
					}
				}
			}
			if (stripContent)
			{
				StripLayerContent(layer);
			}
		}
	}

	/// <summary>
	/// First reorders the layer's reference inside its source node container. Then, in the catalog,
	/// it moves Content to index in both the order and group arrays, but only when order[index],
	/// order[index+1] and order[index+2] are all references, so index must be at most the order
	/// count minus three.
	/// </summary>
	private void MoveLayerReference(int index, PrintableElement layer)
	{
		if (layer == null)
		{
			throw new System.ArgumentNullException(StringResolver.Decode(-75594171));
		}
		ValueReference reference = new ValueReference((ISource)layer);
		// A layer that has no Content or Path gets its reference inserted at index in the source
		// container, rather than moved there.
		if (layer.Content() != null && layer.Path() != null)
		{
			if (layer.SourceNode() != null && layer.SourceNode().GetOrCreateContainer().Contains((PdfObject2)reference))
			{
				int position = layer.SourceNode().GetOrCreateContainer().IndexOf((PdfObject2)reference);
				layer.SourceNode().GetOrCreateContainer().RemoveAt(position);
				layer.SourceNode().GetOrCreateContainer().Insert(index, (PdfObject2)reference);
			}
		}
		else if (layer.SourceNode() != null)
		{
			layer.SourceNode().GetOrCreateContainer().Insert(index, (PdfObject2)reference);
		}
		if (document != null && document.apoe().ContainsKey2(StringResolver.Decode(-75567524)))
		{
			PropertyBag3 properties = DocumentWriter2.UnwrapIndirect(document.apoe().GetValue(StringResolver.Decode(-75567524))) as PropertyBag3;
			if (properties != null)
			{
				ObjectArray2 groups = DocumentWriter2.UnwrapIndirect(properties.GetValue(StringResolver.Decode(-75593269))) as ObjectArray2;
				if (properties.ContainsKey2(StringResolver.Decode(-75684883)))
				{
					PropertyBag3 config = DocumentWriter2.UnwrapIndirect(properties.GetValue(StringResolver.Decode(-75684883))) as PropertyBag3;
					if (config != null)
					{
						ObjectArray2 order = DocumentWriter2.UnwrapIndirect(config.GetValue(StringResolver.Decode(-75593688))) as ObjectArray2;
						if (order != null && groups != null && order.Contains((PdfObject2)layer.Content())
							&& index < order.GetCount() && order[index] is ValueReference && index + 1 < order.GetCount()
							&& index + 2 < order.GetCount() && order[index + 1] is ValueReference && order[index + 2] is ValueReference)
						{
							order.Remove((PdfObject2)layer.Content());
							order.Insert(index, (PdfObject2)layer.Content());
							if (groups.Contains((PdfObject2)layer.Content()))
							{
								groups.Remove((PdfObject2)layer.Content());
								groups.Insert(index, (PdfObject2)layer.Content());
							}
						}
					}
				}
			}
		}
	}

	/// <summary>
	/// For each reference in offArray that belongs to a loaded layer, sets visible to false and
	/// rewrites the attributes' visibility entry to false when that entry exists. Non-reference
	/// entries and unknown references are skipped.
	/// </summary>
	private void ApplyOffState(PropertyBag3 properties)
	{
		ObjectArray2 offArray = null;
		PdfDocument3 pdfDocument = document as PdfDocument3;
		if (pdfDocument != null && pdfDocument.apoe().ContainsKey2(StringResolver.Decode(-75567524)))
		{
			PropertyBag3 config = DocumentWriter2.UnwrapIndirect(properties.GetValue(StringResolver.Decode(-75684883))) as PropertyBag3;
			if (config != null && config.ContainsKey2(StringResolver.Decode(-75593667)))
			{
				offArray = DocumentWriter2.UnwrapIndirect(config.GetValue(StringResolver.Decode(-75593667))) as ObjectArray2;
			}
			if (offArray != null)
			{
				for (int i = 0; i < offArray.GetCount(); i++)
				{
					ValueReference key = offArray[i] as ValueReference;
					PrintableElement layer = (key != null && layersByReference.ContainsKey(key)) ? layersByReference[key] : null;
					if (layer != null)
					{
						layer.visible = false;
						if (layer.Attributes() != null && layer.Attributes().ContainsKey2(StringResolver.Decode(-75594165)))
						{
							layer.Attributes().SetEntry(StringResolver.Decode(-75594165), (PdfObject2)new AnnotationItem(false));
						}
					}
				}
			}
		}
	}

	/// <summary>
	/// Sets HiddenFlag on every loaded layer whose reference is listed in the locked array; other
	/// entries are skipped.
	/// </summary>
	private void ApplyLockedState(PropertyBag3 properties)
	{
		ObjectArray2 lockedArray = null;
		PropertyBag3 config = DocumentWriter2.UnwrapIndirect(properties.GetValue(StringResolver.Decode(-75684883))) as PropertyBag3;
		if (config != null && config.ContainsKey2(StringResolver.Decode(-75682659)))
		{
			lockedArray = DocumentWriter2.UnwrapIndirect(config.GetValue(StringResolver.Decode(-75682659))) as ObjectArray2;
		}
		if (lockedArray != null)
		{
			for (int i = 0; i < lockedArray.GetCount(); i++)
			{
				ValueReference key = lockedArray[i] as ValueReference;
				PrintableElement layer = (key != null && layersByReference.ContainsKey(key)) ? layersByReference[key] : null;
				if (layer != null)
				{
					layer.HiddenFlag = true;
				}
			}
		}
	}

	private void RemoveFromArray(PrintableElement layer, ObjectArray2 array)
	{
		if (array != null && array.Contains((PdfObject2)layer.Content()))
		{
			array.Remove((PdfObject2)layer.Content());
		}
	}

	/// <summary>
	/// Entries may be direct dictionaries or references. The layer is removed from the first group
	/// list that contains it, and the loop stops there.
	/// </summary>
	private void RemoveFromUsageGroups(PrintableElement layer, ObjectArray2 usageArray)
	{
		if (usageArray != null)
		{
			bool removed = false;
			for (int i = 0; i < usageArray.GetCount(); i++)
			{
				if (usageArray[i] is ValueReference || usageArray[i] is PropertyBag3)
				{
					PropertyBag3 usageEntry = null;
					if (usageArray[i] is ValueReference)
					{
						usageEntry = (usageArray[i] as ValueReference).GetValue() as PropertyBag3;
					}
					else
					{
						usageEntry = usageArray[i] as PropertyBag3;
					}
					if (usageEntry != null)
					{
						ObjectArray2 groups = usageEntry.GetValue(StringResolver.Decode(-75593269)) as ObjectArray2;
						if (groups != null)
						{
							if (groups.Contains((PdfObject2)layer.Content()))
							{
								groups.Remove((PdfObject2)layer.Content());
								removed = true;
							}
							if (removed)
								break;
						}
					}
				}
			}
		}
	}

	/// <summary>
	/// Finds the layer's reference at this level, removes it, and also removes a nested array that
	/// directly follows, which holds its children. Nested arrays met before a match are kept in
	/// pending and searched only if this level had no match. For example, removing A from [A, [B,
	/// C], D] leaves [D], while removing C leaves [A, [B], D].
	/// </summary>
	private void RemoveFromOrder(PrintableElement layer, ObjectArray2 order, List<ObjectArray2> pending)
	{
		bool removed = false;
		if (order != null)
		{
			for (int i = 0; i < order.GetCount(); i++)
			{
				if (order[i] is ValueReference)
				{
					if (order[i].Equals(layer.Content()))
					{
						if (i != order.GetCount() - 1)
						{
							if (order[i + 1] is ObjectArray2)
							{
								order.RemoveAt(i);
								order.RemoveAt(i);
								removed = true;
								break;
							}
							order.RemoveAt(i);
							removed = true;
							break;
						}
						else
						{
							order.RemoveAt(i);
							removed = true;
							break;
						}
					}
				}
				else if (order[i] is ObjectArray2)
				{
					pending.Add(order[i] as ObjectArray2);
				}
			}
		}
		if (!removed && pending != null)
		{
			for (int i = 0; i < pending.Count; i++)
			{
				ObjectArray2 nested = pending[i];
				pending.RemoveAt(i);
				i--;
				RemoveFromOrder(layer, nested, pending);
			}
		}
	}

	private void RemoveFromStateArrays(PrintableElement layer, ObjectArray2 onArray, ObjectArray2 offArray)
	{
		if (layer.Visible())
		{
			if (onArray != null && onArray.Contains((PdfObject2)layer.Content()))
			{
				onArray.Remove((PdfObject2)layer.Content());
				return;
			}
		}
		else if (offArray != null && offArray.Contains((PdfObject2)layer.Content()))
		{
			offArray.Remove((PdfObject2)layer.Content());
			return;
		}
	}

	private void RemoveFromLockedArray(PrintableElement layer, ObjectArray2 lockedArray)
	{
		if (lockedArray != null && lockedArray.Contains((PdfObject2)layer.Content()))
		{
			lockedArray.Remove((PdfObject2)layer.Content());
		}
	}

	/// <summary>
	/// For each node the layer was rendered on, removes the layer's resource properties entry and
	/// the first XObject named in SourcePaths, then parses each content stream and rebuilds it
	/// without the layer's marked section.
	/// </summary>
	private void StripLayerContent(PrintableElement layer)
	{
		if (layer.SourceNode() != null)
		{
			for (int i = 0; i < layer.RenderedNodes.Count; i++)
			{
				PropertyBag3 resources = DocumentWriter2.UnwrapIndirect(layer.RenderedNodes[i].GetDocumentNode().GetValue(StringResolver.Decode(-75517609))) as PropertyBag3;
				if (resources != null)
				{
					PropertyBag3 properties = DocumentWriter2.UnwrapIndirect(resources.GetValue(StringResolver.Decode(-75593715))) as PropertyBag3;
					PropertyBag3 xObjects = DocumentWriter2.UnwrapIndirect(resources.GetValue(StringResolver.Decode(-75517593))) as PropertyBag3;
					if (properties != null)
					{
						// The layer's path is trimmed of a leading slash because resource keys are
						// looked up without it.
						if (properties.ContainsKey2(layer.Path().TrimStart(new char[] { '/' })))
						{
							properties.Remove(layer.Path().TrimStart(new char[] { '/' }));
						}
					}
					if (xObjects != null && layer.SourcePaths.Count > 0)
					{
						foreach (KeyValuePair<PdfName, PdfObject2> entry in xObjects.GetEntries())
						{
							if (layer.SourcePaths.Contains(entry.Key.GetName().TrimStart('/')))
							{
								xObjects.Remove(entry.Key);
								break;
							}
						}
					}
				}
				ObjectArray2 contents = layer.RenderedNodes[i].GetOrCreateContainer();
				for (int j = 0; j < contents.GetCount(); j++)
				{
					using (System.IO.MemoryStream memoryStream = new System.IO.MemoryStream())
					{
						PdfStream2 output = new PdfStream2();
						// Streams of a PageElement have ApplyFilterChain run before their bytes
						// are copied out; streams of other node types are read as stored.
						if (layer.RenderedNodes[i] is PageElement)
						{
							(DocumentWriter2.UnwrapIndirect(contents[j]) as PdfStream2).ApplyFilterChain();
						}
						(DocumentWriter2.UnwrapIndirect(contents[j]) as PdfStream2).GetStream().WriteTo(memoryStream);
						ContentParser parser = new ContentParser(memoryStream.ToArray());
						ChildList2 operations = parser.Parse();
						// isFound means the current operator was already written by
						// WriteMarkedContentOperator, or is an XObject use named in SourcePaths
						// and must be dropped. It is cleared at the end of every iteration, so it
						// never affects the next operator.
						bool isFound = false;
						for (int k = 0; k < operations.GetChildren().Count; k++)
						{
							string key = operations.GetChildren()[k].zlc();
							if (key == StringResolver.Decode(-75525915) || key == StringResolver.Decode(-75526080)
								|| key == StringResolver.Decode(-75525930))
							{
								WriteMarkedContentOperator(layer, key, operations.GetChildren()[k].zld(), output);
								isFound = true;
							}
							if (key == StringResolver.Decode(-75525979) && layer.SourcePaths.Contains(operations.GetChildren()[k].zld()[0].TrimStart(new char[] { '/' })))
							{
								isFound = true;
							}
							// Operators in this list are written as not skippable, so they survive
							// even inside the removed section; every other operator is written
							// only when skippedContentDepth is zero.
							if (key == StringResolver.Decode(-75685716) || key == StringResolver.Decode(-75685724) || key == StringResolver.Decode(-75685438)
								|| key == StringResolver.Decode(-75661744) || key == StringResolver.Decode(-75661736) || key == StringResolver.Decode(-75685696)
								|| key == StringResolver.Decode(-75684907) || key == StringResolver.Decode(-75526097) || key == StringResolver.Decode(-75685012)
								|| key == StringResolver.Decode(-75526043) || key == StringResolver.Decode(-75684934) || key == StringResolver.Decode(-75668017)
								|| key == StringResolver.Decode(-75684942)
								|| key == StringResolver.Decode(-75526122) || key == StringResolver.Decode(-75526119) || key == StringResolver.Decode(-75685114)
								|| key == StringResolver.Decode(-75685090) || key == StringResolver.Decode(-75525986) || key == StringResolver.Decode(-75526015)
								|| key == StringResolver.Decode(-75525696) || key == StringResolver.Decode(-75525686) || key == StringResolver.Decode(-75526083)
								|| key == StringResolver.Decode(-75526108))
							{
								if (!isFound)
									WriteOperator(operations.GetChildren()[k].zld(), key, false, output);
								isFound = false;
							}
							else
							{
								if (!isFound)
									WriteOperator(operations.GetChildren()[k].zld(), key, true, output);
								isFound = false;
							}
						}
						// A stream is replaced when the rebuilt output is non-empty or any
						// operator was parsed, so a stream whose operators were all dropped ends up
						// empty.
						if (output.GetBytes().Length != 0 || operations.GetChildren().Count != 0)
						{
							(DocumentWriter2.UnwrapIndirect(layer.RenderedNodes[i].GetOrCreateContainer()[j]) as PdfStream2).ClearContent();
							(DocumentWriter2.UnwrapIndirect(layer.RenderedNodes[i].GetOrCreateContainer()[j]) as PdfStream2).AppendBytes(output.GetBytes());
						}
					}
				}
			}
		}
	}

	/// <summary>
	/// Rebuilds parent and child links from the configuration's order array, starting at the top
	/// level with no parent.
	/// </summary>
	private void BuildHierarchy(PropertyBag3 properties)
	{
		PropertyBag3 config = DocumentWriter2.UnwrapIndirect(properties.GetValue(StringResolver.Decode(-75684883))) as PropertyBag3;
		if (config != null)
		{
			ObjectArray2 order = DocumentWriter2.UnwrapIndirect(config.GetValue(StringResolver.Decode(-75593688))) as ObjectArray2;
			if (order != null)
			{
				BuildHierarchy((PrintableElement)null, order, layersByReference);
			}
		}
	}

	/// <summary>
	/// A reference followed by a nested array owns that array: it becomes the layer's MarkupTable,
	/// and the array is walked with the layer as parent. Each child gets its parent's ChildPages
	/// plus the parent, and NestedPage set to the parent. For example, [A, [B, [C]]] links B under
	/// A and gives C the list [A, B].
	/// </summary>
	private void BuildHierarchy(PrintableElement parent, ObjectArray2 order, Dictionary<ValueReference, PrintableElement> layers)
	{
		for (int i = 0; i < order.GetCount(); i++)
		{
			if (order[i] is ValueReference)
			{
				ValueReference reference = order[i] as ValueReference;
				PrintableElement current = null;
				if (layers.ContainsKey(reference))
				{
					current = layers[reference];
				}
				// A reference with no loaded layer is skipped, so a nested array after it is
				// reached on the next pass and walked with no parent.
				if (current == null)
				{
					continue;
				}
				if (parent != null)
				{
					parent.SiblingPages.Add(current);
					if (parent.ChildPages.Count == 0)
					{
						current.ChildPages.Add(parent);
						current.NestedPage = parent;
					}
					else
					{
						for (int j = 0; j < parent.ChildPages.Count; j++)
						{
							if (!current.ChildPages.Contains(parent.ChildPages[j]))
							{
								current.ChildPages.Add(parent.ChildPages[j]);
							}
						}
						current.ChildPages.Add(parent);
						current.NestedPage = parent;
					}
				}
				if (order.GetCount() > i + 1 && order[i + 1] is ObjectArray2)
				{
					i++;
					current.MarkupTable = (ObjectArray2)order[i];
					BuildHierarchy(current, order[i] as ObjectArray2, layers);
				}
			}
			else if (order[i] is ObjectArray2)
			{
				ObjectArray2 nested = order[i] as ObjectArray2;
				if (nested == null)
				{
					return;
				}
				// An array not directly after a reference is walked with parent cleared in both
				// branches, so its layers stay top-level, and parent stays null for the rest of
				// this level.
				if (nested[0] != null && nested[0] is TextValue)
				{
					parent = null;
					BuildHierarchy(parent, nested, layers);
				}
				else
				{
					parent = null;
					BuildHierarchy(parent, order[i] as ObjectArray2, layers);
				}
			}
		}
	}

	/// <summary>
	/// Writes each operand followed by a separator string, then the operator and a terminator.
	/// Skippable operators are dropped while inside the removed section.
	/// </summary>
	private void WriteOperator(string[] operands, string op, bool skippable, PdfStream2 output)
	{
		if (skippable && IsInsideSkippedContent())
		{
			return;
		}
		if (operands != null)
		{
			foreach (string operand in operands)
			{
				output.AppendString(operand);
				output.AppendString(StringResolver.Decode(-75665965));
			}
		}
		output.AppendString(op);
		output.AppendString(StringResolver.Decode(-75751888));
	}

	/// <summary>
	/// For the operator that raises the depth, the path is the second operand when the first
	/// matches a fixed name. Inside a skipped section the depth rises and the operator is dropped.
	/// A matching path starts the section at depth 1, so the operator is dropped too. The operator
	/// that lowers the depth is written first, and so dropped while inside, and then decrements.
	/// For example, a layer start, a nested start, then two ends go 1, 2, 1, 0, and all four are
	/// dropped.
	/// </summary>
	private void WriteMarkedContentOperator(PrintableElement layer, string op, string[] operands, PdfStream2 output)
	{
		if (StringResolver.Decode(-75525930).Equals(op.ToString()))
		{
			string path = null;
			if (operands.Length > 1)
			{
				if (operands[0].TrimStart(new char[] { '/' }).Equals(StringResolver.Decode(-75575330)))
				{
					path = operands[1].ToString().TrimStart(new char[] { '/' });
				}
			}
			if (skippedContentDepth > 0)
			{
				skippedContentDepth++;
				return;
			}
			if (path != null && path.Equals(layer.Path()))
			{
				skippedContentDepth++;
			}
		}
		WriteOperator(operands, op, true, output);
		if (StringResolver.Decode(-75526080).Equals(op.ToString()))
		{
			if (skippedContentDepth > 0)
			{
				skippedContentDepth--;
			}
		}
	}
}
