/*
 * Keeps an ordered list of overlay annotations for one owning element and keeps the document
 * structure in step with it. Adding writes each item's link entry, which points at the owner's
 * store or, in chained mode, at the previous item. It then registers the item and its linked
 * collections with a container's children array. Removal reverses this: it relinks the next item
 * in chained mode, then removes the element from the page, its linked collections, the container
 * array and this list.
 */
using System;

internal sealed class NodeCollection : ObjectCollection2
{
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	internal PropertyBag3 RootStore;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private bool chained;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	internal DocumentCanvas Parent;

	internal NodeCollection(ContentElement owner, bool isChained)
	{
		RootStore = owner.GetProperties();
		chained = isChained;
		if (owner.ParentDocument() != null)
		{
			Parent = owner.ParentDocument();
		}
		else if (owner.ParentLayout() != null)
		{
			Parent = owner.ParentLayout();
		}
	}

	[System.Runtime.CompilerServices.IndexerName("Item")]
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	public SelectionOverlay this[int index]
	{
		get
		{
			// Out-of-range indexes throw; an entry that is not a SelectionOverlay comes back as
			// null through the as cast.
			if (index < 0 || GetItems().Count <= 0 || index >= GetItems().Count)
			{
				throw new IndexOutOfRangeException(StringResolver.Decode(-75564224));
			}
			return GetItems()[index] as SelectionOverlay;
		}
	}

	public void AddChild(SelectionOverlay item)
	{
		// A collection whose RootStore has kind 30 (see IsChainRoot) accepts no children and
		// reaches the FontException below.
		if (!IsChainRoot())
		{
			// First item, or any item when unchained, links to RootStore; otherwise it links to
			// the current last item, so with A and B present a new C points at B.
			if (GetItems().Count <= 0 || !chained)
			{
				item.GetProperties().SetEntry(StringResolver.Decode(-75578735), new ValueReference((PdfObject2)RootStore));
			}
			else
			{
				item.GetProperties().SetEntry(StringResolver.Decode(-75578735), new ValueReference((ISource)(GetItems()[GetItems().Count - 1] as ContentElement)));
			}
			// Kind is 30 for chained items and 28 otherwise; IsChainRoot tests a RootStore for 30.
			item.GetProperties().SetEntry(StringResolver.Decode(-75684969), (PdfObject2)(chained ? new NumericValue(30) : new NumericValue(28)));
			if (chained)
			{
				item.GetProperties().SetEntry(StringResolver.Decode(-75579202), new TextValue(item.Fill().ToString()));
				item.GetProperties().SetEntry(StringResolver.Decode(-75579318), new TextValue(item.Stroke().ToString()));
			}
			else
			{
				item.GetProperties().SetDate(StringResolver.Decode(-75526475), DateTime.Now);
			}
			GetItems().Add(item);
			AttachLinked(Parent, item);
			return;
		}
		throw new FontException(StringResolver.Decode(-75564196));
	}

	/// <summary>
	/// Container is the indirect object under store's container key, else Parent's document node.
	/// If found, the children array is created when missing, the item gets a back-reference and its
	/// rectangle as an array, and a reference to it is appended; with no container nothing is
	/// written.
	/// </summary>
	private void AttachToContainer(PropertyBag3 store, SelectionOverlay item)
	{
		PropertyBag3 container = null;
		if (store.ContainsKey2(StringResolver.Decode(-75685735)))
		{
			container = (DocumentWriter2.UnwrapIndirect(store.GetValue(StringResolver.Decode(-75685735))) as PropertyBag3);
		}
		else if (Parent != null)
		{
			container = Parent.GetDocumentNode();
		}
		if (container != null)
		{
			ObjectArray2 children = (DocumentWriter2.UnwrapIndirect(container.GetValue(StringResolver.Decode(-75575491))) as ObjectArray2);
			if (children == null)
			{
				children = new ObjectArray2();
				container.SetEntry(StringResolver.Decode(-75575491), children);
			}
			item.GetProperties().SetEntry(StringResolver.Decode(-75685735), new ValueReference((PdfObject2)container));
			item.GetProperties().SetEntry(StringResolver.Decode(-75575781), ObjectArray2.FromRectangle(item.GetRectangle()));
			children.Add(new ValueReference((ISource)item));
		}
	}

	/// <summary>
	/// Without a canvas only the item registers; with one, its trailing and leading items register
	/// first, all against RootStore's container.
	/// </summary>
	private void AttachLinked(DocumentCanvas canvas, SelectionOverlay item)
	{
		if (canvas != null)
		{
			AttachTrailing(item);
			AttachLeading(item);
		}
		AttachToContainer(RootStore, item);
	}

	/// <summary>
	/// Type checks run in this order and the first match wins, so a subtype of an earlier type
	/// takes that earlier branch; unknown types give null, meaning nothing is linked.
	/// </summary>
	private NodeCollection GetLinkedCollection(ContentElement element, bool leading)
	{
		if (element is SelectionOverlay)
		{
			SelectionOverlay overlay = element as SelectionOverlay;
			if (leading)
			{
				return overlay.StartAnchor();
			}
			return overlay.EndAnchor();
		}
		if (element is AxisPair)
		{
			AxisPair axisPair = element as AxisPair;
			if (leading)
			{
				return axisPair.GetHorizontalAxis();
			}
			return axisPair.GetVerticalAxis();
		}
		if (element is BorderedShape)
		{
			BorderedShape borderedShape = element as BorderedShape;
			if (leading)
			{
				return borderedShape.GetStartHandle();
			}
			return borderedShape.GetEndHandle();
		}
		if (element is ConnectorShape)
		{
			ConnectorShape connector = element as ConnectorShape;
			if (leading)
			{
				return connector.StartHandle();
			}
			return connector.EndHandle();
		}
		if (element is ShapeElement3)
		{
			ShapeElement3 shape = element as ShapeElement3;
			if (leading)
			{
				return shape.GetStartAnchor();
			}
			return shape.GetEndAnchor();
		}
		if (element is CursorHost)
		{
			CursorHost cursorHost = element as CursorHost;
			if (leading)
			{
				return cursorHost.GetStartCursor();
			}
			return cursorHost.GetEndCursor();
		}
		if (element is ArrowShape)
		{
			ArrowShape arrow = element as ArrowShape;
			if (leading)
			{
				return arrow.GetStartMarker();
			}
			return arrow.GetEndMarker();
		}
		if (element is TextMarkup)
		{
			TextMarkup markup = element as TextMarkup;
			if (leading)
			{
				return markup.EnterAction();
			}
			return markup.ExitAction();
		}
		if (element is TextElement)
		{
			TextElement textElement = element as TextElement;
			if (leading)
			{
				return textElement.LeadingChildren();
			}
			return textElement.TrailingChildren();
		}
		if (element is StatusStamp)
		{
			StatusStamp stamp = element as StatusStamp;
			if (leading)
			{
				return stamp.GetPrimaryCounterpart();
			}
			return stamp.GetSecondaryCounterpart();
		}
		if (element is CurveShape)
		{
			CurveShape curve = element as CurveShape;
			if (leading)
			{
				return curve.GetStartMarker();
			}
			return curve.GetEndMarker();
		}
		if (element is TextShape2)
		{
			TextShape2 textShape = element as TextShape2;
			if (leading)
			{
				return textShape.GetStartAnchor();
			}
			return textShape.GetEndAnchor();
		}
		if (element is PolygonShape)
		{
			PolygonShape polygon = element as PolygonShape;
			if (leading)
			{
				return polygon.GetInnerPath();
			}
			return polygon.GetOuterPath();
		}
		if (element is ParameterGroup)
		{
			ParameterGroup group = element as ParameterGroup;
			if (leading)
			{
				return group.GetPositiveNode();
			}
			return group.GetNegativeNode();
		}
		return null;
	}

	/// <summary>
	/// Descends recursively through each overlay's EndAnchor chain but registers StartAnchor items
	/// one level only; null entries are skipped.
	/// </summary>
	private void AttachTrailing(ContentElement element)
	{
		NodeCollection linked = GetLinkedCollection(element, false);
		if (linked != null)
		{
			for (int i = 0; i < linked.GetCount(); i++)
			{
				SelectionOverlay overlay = linked[i];
				if (overlay != null)
				{
					AttachToContainer(RootStore, overlay);
					if (overlay.EndAnchor().GetCount() > 0)
					{
						AttachTrailing(overlay);
					}
					if (overlay.StartAnchor().GetCount() > 0)
					{
						for (int j = 0; j < overlay.StartAnchor().GetCount(); j++)
						{
							AttachToContainer(RootStore, overlay.StartAnchor()[j]);
						}
					}
				}
			}
		}
	}

	/// <summary>
	/// Leading items register one level deep, without following their own linked collections.
	/// </summary>
	private void AttachLeading(ContentElement element)
	{
		NodeCollection linked = GetLinkedCollection(element, true);
		if (linked != null)
		{
			for (int i = 0; i < linked.GetCount(); i++)
			{
				AttachToContainer(RootStore, linked[i]);
			}
		}
	}

	public void RemoveItem(SelectionOverlay item)
	{
		// An absent item gives index -1, which RemoveAtIndex rejects with a FontException.
		RemoveAtIndex(GetItems().IndexOf(item));
	}

	public void RemoveAtIndex(int index)
	{
		if (index < 0 || index >= GetItems().Count)
		{
			throw new FontException(StringResolver.Decode(-75618360), new IndexOutOfRangeException());
		}
		ContentElement element = GetItems()[index] as ContentElement;
		// Relinks the next item to whatever preceded the removed one: removing B from A,B,C points
		// C at A; removing A points B at RootStore; removing the last relinks nothing.
		if (chained)
		{
			PropertyBag3 next = null;
			PropertyBag3 previous = null;
			if (index == 0)
			{
				previous = RootStore;
			}
			if (index > 0 && index < GetItems().Count)
			{
				previous = (GetItems()[index - 1] as ContentElement).GetProperties();
			}
			if (index + 1 < GetItems().Count)
			{
				next = (GetItems()[index + 1] as ContentElement).GetProperties();
			}
			if (next != null && previous != null)
			{
				next.SetEntry(StringResolver.Decode(-75578735), new ValueReference((PdfObject2)previous));
			}
		}
		DetachItem(RootStore, element);
	}

	/// <summary>
	/// Removes element from a PageElement's renderer or else a PdfPage4's annotations, detaches its
	/// linked items, then drops it from the container array, found as in AttachToContainer, and
	/// from this list.
	/// </summary>
	private void DetachItem(PropertyBag3 store, ContentElement element)
	{
		if (Parent != null)
		{
			if (Parent is PageElement)
			{
				PageElement page = Parent as PageElement;
				if (page != null)
				{
					page.GetRenderer().RemoveElement(element);
					DetachLinked(page, element);
				}
			}
			else
			{
				PdfPage4 pdfPage = Parent as PdfPage4;
				pdfPage.EnsureAnnotations().RemoveElement(element);
				DetachLinked(pdfPage, element);
			}
		}
		PropertyBag3 container = null;
		if (store.ContainsKey2(StringResolver.Decode(-75685735)))
		{
			container = (DocumentWriter2.UnwrapIndirect(store.GetValue(StringResolver.Decode(-75685735))) as PropertyBag3);
		}
		else if (Parent != null)
		{
			container = Parent.GetDocumentNode();
		}
		if (container != null)
		{
			ObjectArray2 children = (DocumentWriter2.UnwrapIndirect(container.GetValue(StringResolver.Decode(-75575491))) as ObjectArray2);
			if (children != null)
			{
				children.Remove(new ValueReference((ISource)element));
			}
		}
		GetItems().Remove(element);
	}

	/// <summary>
	/// Leading items go first, then trailing; each passes through DetachItem, so their own linked
	/// collections are removed too.
	/// </summary>
	private void DetachLinked(DocumentCanvas canvas, ContentElement element)
	{
		NodeCollection trailing = GetLinkedCollection(element, false);
		NodeCollection leading = GetLinkedCollection(element, true);
		if (leading != null)
		{
			foreach (ContentElement item in leading)
			{
				DetachItem(RootStore, item);
			}
		}
		if (trailing == null)
		{
			return;
		}
		foreach (ContentElement item in trailing)
		{
			DetachItem(RootStore, item);
		}
	}

	private bool IsChainRoot()
	{
		// A missing entry or a non-NumericValue gives false.
		NumericValue kind = RootStore.GetValue(StringResolver.Decode(-75684969)) as NumericValue;
		if (kind != null && kind.IntValue() == 30)
		{
			return true;
		}
		return false;
	}
}
