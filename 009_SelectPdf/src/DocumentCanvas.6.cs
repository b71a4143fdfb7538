/*
 * Normalizes a page's dictionary, copies child entries from another canvas into this one, reads
 * the page's rotation and orientation, and draws each child's appearance stream onto a canvas.
 * NormalizeNode rewrites several sub-dictionaries so their members are stored as indirect
 * references, using CloneProperties and the resolver helpers. ApplyChildren and ApplyChildrenOnly
 * fill this node's child list from a source canvas, and they set isDirty when they change it.
 * PlaceAllBlocks reads that same list through GetChildList, builds forms with ResolveBlock, and
 * places them with ComputeOrigin and OffsetBlockY.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;

public abstract partial class DocumentCanvas : ISource
{
	/// <summary>
	/// Builds a new dictionary in which each entry of source is resolved to a dictionary and stored
	/// as a fresh reference. Within each entry, one decoded key and every child that resolves to a
	/// stream are re-wrapped in new ValueReference objects. Entries that resolve to something other
	/// than a dictionary are not handled.
	/// </summary>
	internal PropertyBag3 CloneProperties(PropertyBag3 source)
	{
		PropertyBag3 result = new PropertyBag3();
		foreach (PdfName key in source.GetKeys())
		{
			PropertyBag3 entry;
			if (source[key] is ValueReference)
				entry = DocumentWriter2.UnwrapIndirect(source[key]) as PropertyBag3;
			else
				entry = source[key] as PropertyBag3;

			// The value is re-wrapped only when it is stored as a reference, so a value stored
			// directly stays as it is.
			if (entry.ContainsKey2(StringResolver.Decode(-75601721)) && entry.GetValue(StringResolver.Decode(-75601721)) is ValueReference)
			{
				entry.SetValue(StringResolver.Decode(-75601721), new ValueReference((PdfObject2)(DocumentWriter2.UnwrapIndirect(entry.GetValue(StringResolver.Decode(-75601721))) as PropertyBag3)));
			}

			// Stream references are collected first and written back in a second loop, so entry is
			// not modified while its keys are being enumerated.
			PropertyBag3 references = new PropertyBag3();
			foreach (PdfName childKey in entry.GetKeys())
			{
				if (entry[childKey] is ValueReference)
				{
					PdfStream2 stream = DocumentWriter2.UnwrapIndirect(entry[childKey]) as PdfStream2;
					if (stream != null)
						references.GetEntries().Add(childKey, new ValueReference((PdfObject2)stream));
				}
			}
			foreach (PdfName childKey in references.GetKeys())
			{
				entry[childKey] = references[childKey];
			}
			result.GetEntries().Add(key, new ValueReference((PdfObject2)entry));
		}
		return result;
	}

	/// <summary>
	/// Each block runs only when its decoded key is present, and the blocks run in a fixed order,
	/// so one node can go through several of these rewrites.
	/// </summary>
	internal void NormalizeNode(PropertyBag3 node)
	{
		if (node.ContainsKey2(StringResolver.Decode(-75596960)))
		{
			PropertyBag3 container = null;
			// The container may be stored directly or through a reference, and it is unwrapped
			// either way.
			if (node.GetValue(StringResolver.Decode(-75596960)) is ValueReference)
				container = DocumentWriter2.UnwrapIndirect(node.GetValue(StringResolver.Decode(-75596960))) as PropertyBag3;
			else
				container = node.GetValue(StringResolver.Decode(-75596960)) as PropertyBag3;

			PropertyBag3 resolved = new PropertyBag3();
			foreach (PdfName key in container.GetKeys())
			{
				PropertyBag3 child = DocumentWriter2.UnwrapIndirect(container[key]) as PropertyBag3;
				ResolveNodeRefs(child);
				resolved.GetEntries().Add(key, child);
			}
			// Only keys that are still present in container are overwritten with new references to
			// the resolved children.
			foreach (PdfName key in resolved.GetKeys())
			{
				if (container.ContainsKey3(key))
					container[key] = new ValueReference(resolved[key]);
			}

			// Writes the container back in the same form it was read in: a reference if it was
			// read as one, otherwise a direct value.
			if (node.GetValue(StringResolver.Decode(-75596960)) is ValueReference)
				node.SetValue(StringResolver.Decode(-75596960), new ValueReference((PdfObject2)container));
			else
				node.SetValue(StringResolver.Decode(-75596960), container);
		}

		if (node.ContainsKey2(StringResolver.Decode(-75622588)))
		{
			PropertyBag3 fields = node.GetValue(StringResolver.Decode(-75622588)) as PropertyBag3;
			PropertyBag3 clonedFields = CloneProperties(fields);
			node.SetValue(StringResolver.Decode(-75622588), clonedFields);
		}

		if (node.ContainsKey2(StringResolver.Decode(-75593715)))
		{
			PropertyBag3 entries = node.GetValue(StringResolver.Decode(-75593715)) as PropertyBag3;
			PropertyBag3 wrapped = new PropertyBag3();
			foreach (PdfName key in entries.GetKeys())
			{
				PropertyBag3 value = DocumentWriter2.UnwrapIndirect(entries[key]) as PropertyBag3;
				wrapped.GetEntries().Add(key, new ValueReference((PdfObject2)value));
			}
			node.SetValue(StringResolver.Decode(-75593715), wrapped);
		}

		if (node.ContainsKey2(StringResolver.Decode(-75517593)))
		{
			PropertyBag3 resources = node.GetValue(StringResolver.Decode(-75517593)) as PropertyBag3;
			resources = FilterPageResources(resources);
			node.SetValue(StringResolver.Decode(-75517593), resources);
		}

		// ResolveFolderRefs is called only when the value is a direct dictionary, so a reference
		// stored under this key is skipped.
		if (node.ContainsKey2(StringResolver.Decode(-75622437)))
		{
			PdfObject2 value = node.GetValue(StringResolver.Decode(-75622437));
			if (value is PropertyBag3)
				ResolveFolderRefs(value as PropertyBag3);
		}

		if (node.ContainsKey2(StringResolver.Decode(-75522340)))
		{
			PropertyBag3 arrays = node.GetValue(StringResolver.Decode(-75522340)) as PropertyBag3;
			PropertyBag3 flattened = new PropertyBag3();
			// Only entries stored as references are carried into flattened, and the new dictionary
			// then replaces the old one, so entries stored directly are not kept.
			foreach (PdfName key in arrays.GetKeys())
			{
				if (arrays[key] is ValueReference)
				{
					ObjectArray2 array = DocumentWriter2.UnwrapIndirect(arrays[key]) as ObjectArray2;
					FlattenArrayRefs(array);
					flattened[key] = new ValueReference((PdfObject2)array);
				}
			}
			node.SetValue(StringResolver.Decode(-75522340), flattened);
		}
	}

	/// <summary>
	/// Returns Landscape only when the width is strictly greater than the height. A square page is
	/// Portrait.
	/// </summary>
	private Orientation GetOrientation()
	{
		SizeF size = __n2233a72ebfd72adeb1235ea9();
		float width = size.Width;
		size = __n2233a72ebfd72adeb1235ea9();
		if (width > size.Height)
			return Orientation.Landscape;
		return Orientation.Portrait;
	}

	/// <summary>
	/// LayoutInfo's entries are cleared before the field is set to null, and pageList's annotations
	/// are cleared before it is released.
	/// </summary>
	internal virtual void ReleaseResources()
	{
		if (LayoutInfo != null)
		{
			LayoutInfo.GetEntries().Clear();
			LayoutInfo = null;
		}
		graphicsStateStack = null;
		if (pageList != null)
		{
			pageList.ClearAnnotations();
		}
		pageList = null;
		layoutEngine = null;
		pageDictionary = null;
		elements = null;
		entryKeys = null;
		EntryValues = null;
		if (cachedBuffer != null)
		{
			cachedBuffer = null;
		}
	}

	public void ApplyChildren(PdfDocument3 document, DocumentCanvas source, List<ObjectArray2> resolvedDestinations)
	{
		if (document.GetSettings().IsEnabled())
		{
			source.GetSelectionModel();
		}

		// A source with no child list leaves this canvas unchanged.
		ObjectArray2 children = source.GetChildList();
		if (children == null)
			return;

		// Appends to the existing child list when there is one. Otherwise the new array is stored
		// on the node first, so the items added to it later are part of the node.
		ObjectArray2 target = new ObjectArray2();
		if (GetDocumentNode().ContainsKey2(StringResolver.Decode(-75575491)))
			target = DocumentWriter2.UnwrapIndirect(GetDocumentNode().GetValue(StringResolver.Decode(-75575491))) as ObjectArray2;
		else
			GetDocumentNode()[StringResolver.Decode(-75575491)] = target;

		foreach (PdfObject2 child in children)
		{
			// ParameterSlot entries are skipped. The non-copy branch below puts these slots in
			// place of entries it removes.
			if (child is ParameterSlot)
				continue;

			PropertyBag3 item = DocumentWriter2.UnwrapIndirect(child) as PropertyBag3;
			bool requiresCopy;
			if (this is PdfPage4)
				requiresCopy = (this as PdfPage4).GetDocument().GetHost().RequiresCopy();
			else
				requiresCopy = (this as PageElement).GetHost().RequiresCopy();

			// The host decides whether items are imported into the writer, which is the copy path,
			// or linked as new dictionaries built from the source items.
			if (requiresCopy)
			{
				// When the document's form already has fields, an item whose decoded type key
				// names the decoded value is not imported. It only increments nestingDepth.
				if (document.GetAcroForm() != null && item.ContainsKey2(StringResolver.Decode(-75527467)) &&
					(item.GetValue(StringResolver.Decode(-75527467)) as PdfName).GetName() == StringResolver.Decode(-75578022) &&
					document.GetAcroForm().GetFields().GetCount() > 0)
				{
					nestingDepth++;
					continue;
				}

				isDirty = true;
				PropertyBag3 copy = new PropertyBag3(item);
				ObjectArray2 destination = null;
				// The link target is resolved before its key is removed, and it is attached again
				// only after CreateCopy, so it is copied with CopyFor on its own.
				if (copy.ContainsKey2(StringResolver.Decode(-75576531)))
				{
					destination = ResolveChildLinks(document, copy);
				}
				copy.Remove(StringResolver.Decode(-75576531));
				if (copy.ContainsKey2(StringResolver.Decode(-75685348)) && copy.GetValue(StringResolver.Decode(-75685348)) is ValueReference)
				{
					((copy.GetValue(StringResolver.Decode(-75685348)) as ValueReference).GetValue() as PropertyBag3).Remove(StringResolver.Decode(-75594932));
				}
				copy.Remove(StringResolver.Decode(-75575358));
				copy.Remove(StringResolver.Decode(-75685735));
				copy.Remove(StringResolver.Decode(-75609455));

				DocumentWriter2 writer = null;
				if (this is PdfPage4)
					writer = (this as PdfPage4).GetDocument().GetHost().GetWriter();
				else
					writer = (this as PageElement).GetHost().GetWriter();

				PropertyBag3 imported = copy.CreateCopy(writer) as PropertyBag3;
				// Each imported item is given an owner reference to this canvas.
				ValueReference owner = new ValueReference((ISource)this);
				imported.SetEntry(StringResolver.Decode(-75685735), owner);
				target.Add(new ValueReference((PdfObject2)imported));
				if (destination != null)
				{
					imported[StringResolver.Decode(-75576531)] = destination.CopyFor(writer);
				}
			}
			else
			{
				PropertyBag3 link = new PropertyBag3(item);
				link.SetEntry(StringResolver.Decode(-75685735), new ValueReference((ISource)this));
				target.Add(new ValueReference((PdfObject2)link));

				if (link.ContainsKey2(StringResolver.Decode(-75685348)))
				{
					// Handles a sub-dictionary stored either as a reference or directly. It
					// removes one key and then scans the sub-dictionary's list for a matching
					// entry.
					if (link.GetValue(StringResolver.Decode(-75685348)) is ValueReference || link.GetValue(StringResolver.Decode(-75685348)) is PropertyBag3)
					{
						PropertyBag3 popup = null;
						if (link.GetValue(StringResolver.Decode(-75685348)) is ValueReference)
							popup = (link.GetValue(StringResolver.Decode(-75685348)) as ValueReference).GetValue() as PropertyBag3;
						else if (link.GetValue(StringResolver.Decode(-75685348)) is PropertyBag3)
							popup = link.GetValue(StringResolver.Decode(-75685348)) as PropertyBag3;

						popup.Remove(StringResolver.Decode(-75594932));
						ObjectArray2 list = popup.GetValue(StringResolver.Decode(-75684883)) as ObjectArray2;
						if (list != null)
						{
							for (int index = 0; index < list.GetCount(); index++)
							{
								PdfObject2 entry = list[index];
								if (entry is ValueReference)
								{
									PropertyBag3 value = (entry as ValueReference).GetValue() as PropertyBag3;
									// The match ignores case because it lowercases the value's
									// text. Only the first match is replaced, and a ParameterSlot
									// is put in its place, so later items keep their indexes.
									if (value != null && value.ContainsKey2(StringResolver.Decode(-75527449)) &&
										value.GetValue(StringResolver.Decode(-75527449)).ToString().ToLower().Contains(StringResolver.Decode(-75668731)))
									{
										list.Remove(entry);
										list.Insert(index, new ParameterSlot());
										break;
									}
								}
							}
						}
					}
				}

				if (link.ContainsKey2(StringResolver.Decode(-75576531)))
				{
					// A resolved target is reported to the caller through resolvedDestinations and
					// also replaces the item's own value.
					ObjectArray2 destination = ResolveChildLinks(document, link);
					if (destination != null)
					{
						resolvedDestinations.Add(destination);
						link[StringResolver.Decode(-75576531)] = destination;
					}
				}
				else if (link.ContainsKey2(StringResolver.Decode(-75575358)))
				{
					// When the item has no link target, its referenced dictionary loses the key
					// that GetRotation2 follows to the next node.
					PropertyBag3 parent = (link.GetEntries()[new PdfName(StringResolver.Decode(-75575358))] as ValueReference).GetValue() as PropertyBag3;
					if (parent.ContainsKey2(StringResolver.Decode(-75609455)))
					{
						parent.GetEntries().Remove(new PdfName(StringResolver.Decode(-75609455)));
					}
				}
			}
		}
	}

	/// <summary>
	/// Unlike ApplyChildren, this always replaces this node's child list with a new array and skips
	/// no entries. One owner reference is shared by every item.
	/// </summary>
	public void ApplyChildrenOnly(PdfDocument3 document, DocumentCanvas source)
	{
		ObjectArray2 children = source.GetChildList();
		if (children != null)
		{
			ObjectArray2 target = new ObjectArray2();
			ValueReference owner = new ValueReference((ISource)this);
			GetDocumentNode()[StringResolver.Decode(-75575491)] = target;
			isDirty = true;
			foreach (object child in children)
			{
				PropertyBag3 item = new PropertyBag3(DocumentWriter2.UnwrapIndirect((PdfObject2)child) as PropertyBag3);
				item.SetEntry(StringResolver.Decode(-75685735), owner);
				target.Add(new ValueReference((PdfObject2)item));
			}
		}
	}

	/// <summary>
	/// Returns the item's target value when that value is already an array. When the catalog has
	/// destinations, a name or text value is looked up through the document. When it has none, a
	/// name or text value gives null.
	/// </summary>
	private ObjectArray2 ResolveChildLinks(PdfDocument3 document, PropertyBag3 item)
	{
		PdfObject2 value = DocumentWriter2.UnwrapIndirect(item.GetValue(StringResolver.Decode(-75576531)));
		PdfName name = value as PdfName;
		TextValue text = value as TextValue;
		ObjectArray2 result = value as ObjectArray2;
		if (document.GetCatalog().GetDestinations() != null)
		{
			if (name != null)
				result = document.ResolveDestination(name);
			else if (text != null)
				result = document.ResolveDestination(text);
		}
		if (result != null)
		{
			// Any non-null result is wrapped in a new ObjectArray2 built from it, and that new
			// array is what callers store or pass on.
			result = new ObjectArray2(result);
		}
		return result;
	}

	/// <summary>
	/// The child list may be stored as a reference or as a direct array. Any other value type gives
	/// null.
	/// </summary>
	public ObjectArray2 GetChildList()
	{
		PdfObject2 value = GetDocumentNode().ResolveWithFallback(StringResolver.Decode(-75575491), StringResolver.Decode(-75609455));
		ValueReference reference = value as ValueReference;
		if (reference != null)
			return reference.GetValue() as ObjectArray2;
		return value as ObjectArray2;
	}

	/// <summary>
	/// Uses the same lookup and unwrapping as GetChildList and returns the same result.
	/// </summary>
	public ObjectArray2 GetChildListFallback()
	{
		PdfObject2 found = GetDocumentNode().ResolveWithFallback(StringResolver.Decode(-75575491), StringResolver.Decode(-75609455));
		ValueReference indirect = found as ValueReference;
		ObjectArray2 list;
		if (indirect != null)
			list = indirect.GetValue() as ObjectArray2;
		else
			list = found as ObjectArray2;
		return list;
	}

	private int CountElements()
	{
		if (elements == null)
			return 0;
		return elements.GetCount();
	}

	/// <summary>
	/// Walks from this node through each successive node reached by the decoded key, and stops at
	/// the first node that has a value. If no node has one, 0 is used. A negative value is shifted
	/// by 360, and the result is divided into quarter turns. For example, -90 becomes 270, and 270
	/// / 90 = 3.
	/// </summary>
	private RotationAngle GetRotation2()
	{
		int step = 90;
		PropertyBag3 node = GetDocumentNode();
		NumericValue rotation = null;
		for (; node != null && rotation == null; node = DocumentWriter2.UnwrapIndirect(node.GetValue(StringResolver.Decode(-75609455))) as PropertyBag3)
		{
			if (node.GetValue(StringResolver.Decode(-75609468)) is ValueReference)
				rotation = (NumericValue)(node.GetValue(StringResolver.Decode(-75609468)) as ValueReference).GetValue();
			else
				rotation = (NumericValue)node.GetValue(StringResolver.Decode(-75609468));
		}
		if (rotation == null)
		{
			rotation = new NumericValue(0);
		}
		if (rotation.IntValue() < 0)
		{
			rotation.SetIntValue(360 + rotation.IntValue());
		}
		return (RotationAngle)(rotation.IntValue() / step);
	}

	/// <summary>
	/// Children that have no drawable appearance are skipped. For each remaining child, the origin
	/// is computed in page space and then converted to the canvas's top-down Y axis before the form
	/// is drawn.
	/// </summary>
	private void PlaceAllBlocks(PageCanvas canvas)
	{
		ObjectArray2 children = GetChildList();
		if (children == null)
			return;

		foreach (PdfObject2 child in children)
		{
			PropertyBag3 item;
			ValueReference reference = child as ValueReference;
			if (reference != null)
				item = reference.GetValue() as PropertyBag3;
			else
				item = child as PropertyBag3;

			PdfPage3 block = ResolveBlock(item);
			if (block != null)
			{
				PointF origin = ComputeOrigin(item);
				origin = OffsetBlockY(origin, canvas, block);
				canvas.DrawForm(block, origin);
			}
		}
	}

	/// <summary>
	/// Converts a bottom-up Y value into a top-left position. For example, with a page height of
	/// 792, Y = 100 and a block height of 50, the result is 792 - 100 - 50 = 642.
	/// </summary>
	private PointF OffsetBlockY(PointF origin, PageCanvas canvas, PdfPage3 block)
	{
		SizeF pageSize = canvas.GetPageSize();
		origin.Y = pageSize.Height - origin.Y - block.GetHeight();
		return origin;
	}

	/// <summary>
	/// Takes the lower-left corner whatever order the corners are in. For example, [100, 200, 50,
	/// 300] gives (50, 200). A missing rectangle, or one with fewer than four values, throws
	/// LayoutException.
	/// </summary>
	private PointF ComputeOrigin(PropertyBag3 item)
	{
		ObjectArray2 rectangle = DocumentWriter2.UnwrapIndirect(item.GetValue(StringResolver.Decode(-75575781))) as ObjectArray2;
		if (rectangle == null)
		{
			throw new LayoutException(StringResolver.Decode(-75594939));
		}
		if (rectangle.GetCount() < 4)
		{
			throw new LayoutException(StringResolver.Decode(-75594986));
		}
		NumericValue left = rectangle[0] as NumericValue;
		NumericValue bottom = rectangle[1] as NumericValue;
		NumericValue right = rectangle[2] as NumericValue;
		NumericValue top = rectangle[3] as NumericValue;
		float x = Math.Min(left.FloatValue(), right.FloatValue());
		float y = Math.Min(bottom.FloatValue(), top.FloatValue());
		return new PointF(x, y);
	}

	private SizeF GetBoxSize(PropertyBag3 item)
	{
		return ReadSize(item, StringResolver.Decode(-75575781));
	}

	/// <summary>
	/// The corners may come in any order. For example, [100, 200, 50, 300] gives a width of |100 -
	/// 50| = 50 and a height of |200 - 300| = 100.
	/// </summary>
	private SizeF ReadSize(PropertyBag3 item, string key)
	{
		ObjectArray2 rectangle = DocumentWriter2.UnwrapIndirect(item.GetValue(key)) as ObjectArray2;
		if (rectangle == null)
		{
			throw new LayoutException(StringResolver.Decode(-75595538));
		}
		if (rectangle.GetCount() < 4)
		{
			throw new LayoutException(StringResolver.Decode(-75595604));
		}
		NumericValue left = rectangle[0] as NumericValue;
		NumericValue bottom = rectangle[1] as NumericValue;
		NumericValue right = rectangle[2] as NumericValue;
		NumericValue top = rectangle[3] as NumericValue;
		float width = Math.Abs(left.FloatValue() - right.FloatValue());
		float height = Math.Abs(bottom.FloatValue() - top.FloatValue());
		return new SizeF(width, height);
	}

	/// <summary>
	/// Returns null when either level of the appearance lookup is missing. When the inner value is
	/// a dictionary of states rather than a stream, the item's own state name picks the stream, and
	/// otherwise the dictionary's first key does.
	/// </summary>
	private PdfPage3 ResolveBlock(PropertyBag3 item)
	{
		PdfPage3 result = null;
		PropertyBag3 appearance = DocumentWriter2.UnwrapIndirect(item.GetValue(StringResolver.Decode(-75574937))) as PropertyBag3;
		if (appearance == null)
			return result;

		appearance = DocumentWriter2.UnwrapIndirect(appearance.GetValue(StringResolver.Decode(-75685673))) as PropertyBag3;
		if (appearance == null)
			return result;

		PdfStream2 stream = appearance as PdfStream2;
		if (stream == null)
		{
			PdfName state = null;
			if (item.ContainsKey2(StringResolver.Decode(-75564402)))
			{
				state = DocumentWriter2.UnwrapIndirect(item.GetValue(StringResolver.Decode(-75564402))) as PdfName;
			}
			else
			{
				IEnumerator keys = appearance.GetKeys().GetEnumerator();
				if (keys.MoveNext())
					state = keys.Current as PdfName;
			}
			if (state != null)
			{
				stream = DocumentWriter2.UnwrapIndirect(appearance[state]) as PdfStream2;
			}
		}

		if (stream != null)
		{
			PropertyBag3 resources = DocumentWriter2.UnwrapIndirect(stream.GetValue(StringResolver.Decode(-75517609))) as PropertyBag3;
			// The form's size comes from a rectangle stored in the stream itself, so a stream
			// without that rectangle makes ReadSize throw.
			result = new PdfPage3(ReadSize((PropertyBag3)stream, StringResolver.Decode(-75622485)), stream.GetStream(), resources);
		}
		return result;
	}
}
