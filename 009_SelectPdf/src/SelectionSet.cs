/// <summary>
/// Collects the annotations on a page that lead back to one root annotation through a shared
/// reference entry. In threaded mode the items form a chain, each referring to the one before it;
/// otherwise they are a flat set of direct replies to the root. The constructor picks the mode and
/// fills the list by scanning the page's renderer once. AppendItem links a new item to the root or
/// to the last item, stamps it, and registers it and its anchors in the parent's annotation array.
/// ReconnectAt relinks the following item to the preceding one, then removes the item, its anchors
/// and its array entry.
/// </summary>
internal sealed class SelectionSet : ObjectCollection2 {
	/// <summary>
	/// Property bag of the root that loaded items lead back to; flat items and the first chain item
	/// refer to it, and its parent entry locates the annotation array.
	/// </summary>
	internal PropertyBag3 rootElement;

	/// <summary>
	/// Selects chain mode; it also decides which entries AppendItem writes and whether ReconnectAt
	/// relinks neighbours.
	/// </summary>
	private bool threaded;

	/// <summary>
	/// May be null; then anchors are not registered or detached, the renderer is left alone, and
	/// only the root's parent entry can locate the annotation array.
	/// </summary>
	private PageElement page;

	internal SelectionSet(PageElement owner, PropertyBag3 root, bool isThreaded)
	{
		threaded = isThreaded;
		page = owner;
		rootElement = root;
		if (isThreaded)
		{
			LoadThread(owner, root);
		}
		else
		{
			LoadReplies(owner, root);
		}
	}

	public StyledParagraph this[int index]
	{
		get
		{
			if (index >= 0 && GetItems().Count > 0 && index < GetItems().Count)
			{
				// An item that is not a StyledParagraph comes back as null through the cast
				// instead of throwing.
				return GetItems()[index] as StyledParagraph;
			}
			throw new System.IndexOutOfRangeException(StringResolver.Decode(-75564224));
		}
	}

	/// <summary>
	/// Makes a single pass in renderer order and accepts a paragraph whose reference entry targets
	/// an item already accepted, matched by key or by bag identity. Because the pass runs only
	/// once, a reply that appears before its parent is skipped. Only paragraphs carrying a state
	/// entry are considered, and nothing loads if the root carries one.
	/// </summary>
	private void LoadThread(PageElement owner, PropertyBag3 root)
	{
		if (HasStateKeys(root))
		{
			return;
		}
		System.Collections.Generic.List<IKey> keys = new System.Collections.Generic.List<IKey>();
		System.Collections.Generic.List<PropertyBag3> parents = new System.Collections.Generic.List<PropertyBag3>();
		parents.Add(root);
		IKey rootKey = owner.GetDocument().GetReference(root);
		keys.Add(rootKey);
		foreach (SerializableNode node in owner.GetRenderer())
		{
			if (!node.GetProperties().ContainsKey2(StringResolver.Decode(-75578735)) || !(node is StyledParagraph))
			{
				continue;
			}
			StyledParagraph paragraph = node as StyledParagraph;
			if (!HasStateKeys(paragraph.GetProperties()))
			{
				continue;
			}
			PdfObject2 value = paragraph.GetProperties().GetValue(StringResolver.Decode(-75578735));
			if (value == null)
			{
				continue;
			}
			ValueReference reference = value as ValueReference;
			if (reference == null)
			{
				continue;
			}
			IKey key = reference.GetKey();
			// Example: root R, A refers to R, B refers to A; accepting A adds A's key, so B is
			// accepted later in the same pass.
			if (keys != null && key != null && keys.Contains(key))
			{
				GetItems().Add(paragraph);
				IKey paragraphKey = owner.GetDocument().GetReference(paragraph.GetProperties());
				keys.Add(paragraphKey);
			}
			else if (reference.GetValue() as PropertyBag3 is PropertyBag3 parent && parents.Contains(parent))
			{
				GetItems().Add(paragraph);
				parents.Add(paragraph.GetProperties());
			}
		}
		keys.Clear();
		parents.Clear();
	}

	/// <summary>
	/// Accepts only direct replies to the root, not replies to replies, and only paragraphs without
	/// state entries. IKey is an interface, so == compares the keys by reference.
	/// </summary>
	private void LoadReplies(PageElement owner, PropertyBag3 root)
	{
		if (HasStateKeys(root))
		{
			return;
		}
		IKey rootKey = owner.GetDocument().GetReference(root);
		foreach (SerializableNode node in owner.GetRenderer())
		{
			if (!node.GetProperties().ContainsKey2(StringResolver.Decode(-75578735)) || !(node is StyledParagraph))
			{
				continue;
			}
			StyledParagraph paragraph = node as StyledParagraph;
			// The reverse of LoadThread's filter: paragraphs with state entries belong to chains
			// and are excluded here.
			if (HasStateKeys(paragraph.GetProperties()))
			{
				continue;
			}
			PdfObject2 value = paragraph.GetProperties().GetValue(StringResolver.Decode(-75578735));
			if (value == null)
			{
				continue;
			}
			ValueReference reference = value as ValueReference;
			if (reference == null)
			{
				continue;
			}
			IKey key = reference.GetKey();
			if (rootKey != null && key != null && rootKey == key)
			{
				GetItems().Add(paragraph);
				continue;
			}
			PropertyBag3 parent = reference.GetValue() as PropertyBag3;
			if (parent != null && root == parent)
			{
				GetItems().Add(paragraph);
			}
		}
	}

	/// <summary>
	/// True when either of the two entries that AppendItem writes on threaded items is present.
	/// </summary>
	private bool HasStateKeys(PropertyBag3 properties)
	{
		if (properties.ContainsKey2(StringResolver.Decode(-75579202)))
		{
			return true;
		}
		if (properties.ContainsKey2(StringResolver.Decode(-75579318)))
		{
			return true;
		}
		return false;
	}

	public void AppendItem(SelectionOverlay item)
	{
		// Rejects the append when the root's kind entry is 30, the same number AppendItem writes
		// into threaded items.
		if (IsRootThreadItem())
		{
			throw new FontException(StringResolver.Decode(-75564196));
		}
		// The first chain item and every flat item refer to the root; later chain items refer to
		// the current last item. Example: threaded items [A, B] make the new item refer to B.
		if (GetItems().Count <= 0 || !threaded)
		{
			item.GetProperties().SetEntry(StringResolver.Decode(-75578735), new ValueReference(rootElement));
		}
		else
		{
			item.GetProperties().SetEntry(StringResolver.Decode(-75578735), new ValueReference(GetItems()[GetItems().Count - 1] as ContentElement));
		}
		// IsRootThreadItem reads this number back.
		item.GetProperties().SetEntry(StringResolver.Decode(-75684969), threaded ? new NumericValue(30) : new NumericValue(28));
		if (threaded)
		{
			// These two entries are what HasStateKeys looks for, which is how LoadThread
			// recognises chain items; flat items get a timestamp instead.
			item.GetProperties().SetEntry(StringResolver.Decode(-75579202), new TextValue(item.Fill().ToString()));
			item.GetProperties().SetEntry(StringResolver.Decode(-75579318), new TextValue(item.Stroke().ToString()));
		}
		else
		{
			item.GetProperties().SetDate(StringResolver.Decode(-75526475), System.DateTime.Now);
		}
		GetItems().Add(item);
		AttachItem(page, item);
	}

	/// <summary>
	/// Anchors are registered only when a page is known; the item itself is always passed on to
	/// RegisterItem.
	/// </summary>
	private void AttachItem(PageElement owner, SelectionOverlay item)
	{
		if (owner != null)
		{
			RegisterEndAnchors(item);
			RegisterStartAnchors(item);
		}
		RegisterItem(rootElement, item);
	}

	/// <summary>
	/// Takes the parent from the owner's parent entry, resolving indirection, or else from the
	/// page's document node. It creates the annotation array when missing, points the item back at
	/// the parent, writes its rectangle and appends a reference. With no parent, nothing is
	/// written. The array is not checked, so repeated calls append duplicate references.
	/// </summary>
	private void RegisterItem(PropertyBag3 owner, SelectionOverlay item)
	{
		PropertyBag3 parent = null;
		if (owner.ContainsKey2(StringResolver.Decode(-75685735)))
		{
			parent = DocumentWriter2.UnwrapIndirect(owner.GetValue(StringResolver.Decode(-75685735))) as PropertyBag3;
		}
		else if (page != null)
		{
			parent = page.GetDocumentNode();
		}
		if (parent != null)
		{
			ObjectArray2 annotations = DocumentWriter2.UnwrapIndirect(parent.GetValue(StringResolver.Decode(-75575491))) as ObjectArray2;
			if (annotations == null)
			{
				annotations = new ObjectArray2();
				parent.SetEntry(StringResolver.Decode(-75575491), annotations);
			}
			item.GetProperties().SetEntry(StringResolver.Decode(-75685735), new ValueReference(parent));
			item.GetProperties().SetEntry(StringResolver.Decode(-75575781), ObjectArray2.FromRectangle(item.GetRectangle()));
			annotations.Add(new ValueReference(item));
		}
	}

	/// <summary>
	/// Removes the item; IndexOf gives -1 for an item not in the list, and ReconnectAt then throws.
	/// </summary>
	public void RefreshItem(ContentElement item)
	{
		ReconnectAt(GetItems().IndexOf(item));
	}

	/// <summary>
	/// In chain mode the next item is relinked to the previous one, or to the root at index 0,
	/// before removal. Example: removing B from [A, B, C] points C at A's bag; removing the last
	/// item relinks nothing.
	/// </summary>
	public void ReconnectAt(int index)
	{
		if (index < 0 || index >= GetItems().Count)
		{
			throw new FontException(StringResolver.Decode(-75618360), new System.IndexOutOfRangeException());
		}
		ContentElement item = GetItems()[index] as ContentElement;
		if (threaded)
		{
			PropertyBag3 next = null;
			PropertyBag3 previous = null;
			if (index == 0)
			{
				previous = rootElement;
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
				next.SetEntry(StringResolver.Decode(-75578735), new ValueReference(previous));
			}
		}
		DetachItem(rootElement, item);
	}

	/// <summary>
	/// Mirrors RegisterItem: it drops the item from the renderer along with its anchors, finds the
	/// same parent, removes a reference to the item from the annotation array, then removes it from
	/// this list.
	/// </summary>
	private void DetachItem(PropertyBag3 owner, ContentElement item)
	{
		if (page != null)
		{
			page.GetRenderer().Remove(item);
			DetachAnchors(page, item);
		}
		PropertyBag3 parent = null;
		if (owner.ContainsKey2(StringResolver.Decode(-75685735)))
		{
			parent = DocumentWriter2.UnwrapIndirect(owner.GetValue(StringResolver.Decode(-75685735))) as PropertyBag3;
		}
		else if (page != null)
		{
			parent = page.GetDocumentNode();
		}
		if (parent != null)
		{
			ObjectArray2 annotations = DocumentWriter2.UnwrapIndirect(parent.GetValue(StringResolver.Decode(-75575491))) as ObjectArray2;
			if (annotations != null)
			{
				annotations.Remove(new ValueReference(item));
			}
		}
		GetItems().Remove(item);
	}

	/// <summary>
	/// Both collections are fetched before any removal. Each anchor goes through a full DetachItem,
	/// which detaches that anchor's own anchors in turn.
	/// </summary>
	private void DetachAnchors(PageElement owner, ContentElement item)
	{
		NodeCollection endAnchors = GetAnchors(item, false);
		NodeCollection startAnchors = GetAnchors(item, true);
		if (startAnchors != null)
		{
			foreach (ContentElement anchor in startAnchors)
			{
				DetachItem(rootElement, anchor);
			}
		}
		if (endAnchors == null)
		{
			return;
		}
		foreach (ContentElement anchor in endAnchors)
		{
			DetachItem(rootElement, anchor);
		}
	}

	private bool IsRootThreadItem()
	{
		NumericValue kind = rootElement.GetValue(StringResolver.Decode(-75684969)) as NumericValue;
		if (kind != null && kind.IntValue() == 30)
		{
			return true;
		}
		return false;
	}

	/// <summary>
	/// Registers each end anchor, then recurses into that anchor's end anchors and registers its
	/// start anchors. The end side is therefore followed to any depth, while start sides go one
	/// level.
	/// </summary>
	private void RegisterEndAnchors(ContentElement element)
	{
		NodeCollection anchors = GetAnchors(element, false);
		if (anchors == null)
		{
			return;
		}
		for (int i = 0; i < anchors.GetCount(); i++)
		{
			SelectionOverlay overlay = anchors[i];
			RegisterItem(rootElement, overlay);
			if (overlay != null)
			{
				if (overlay.EndAnchor().GetCount() != 0)
				{
					RegisterEndAnchors(overlay);
				}
				if (overlay.StartAnchor().GetCount() != 0)
				{
					for (int j = 0; j < overlay.StartAnchor().GetCount(); j++)
					{
						RegisterItem(rootElement, overlay.StartAnchor()[j]);
					}
				}
			}
		}
	}

	/// <summary>
	/// Registers start anchors one level deep, without following their own anchors.
	/// </summary>
	private void RegisterStartAnchors(ContentElement element)
	{
		NodeCollection anchors = GetAnchors(element, true);
		if (anchors == null)
		{
			return;
		}
		int index = 0;
		while (index < anchors.GetCount())
		{
			RegisterItem(rootElement, anchors[index]);
			index++;
		}
	}

	/// <summary>
	/// Maps each element type to its pair of linked collections, the start one for true and the end
	/// one for false. The first matching type test wins. Any other type yields null, which callers
	/// treat as having no anchors.
	/// </summary>
	private NodeCollection GetAnchors(ContentElement element, bool start)
	{
		if (element is SelectionOverlay)
		{
			SelectionOverlay overlay = element as SelectionOverlay;
			if (start)
			{
				return overlay.StartAnchor();
			}
			return overlay.EndAnchor();
		}
		if (element is AxisPair)
		{
			AxisPair axisPair = element as AxisPair;
			if (start)
			{
				return axisPair.GetHorizontalAxis();
			}
			return axisPair.GetVerticalAxis();
		}
		if (element is BorderedShape)
		{
			BorderedShape borderedShape = element as BorderedShape;
			if (start)
			{
				return borderedShape.GetStartHandle();
			}
			return borderedShape.GetEndHandle();
		}
		if (element is ConnectorShape)
		{
			ConnectorShape connector = element as ConnectorShape;
			if (start)
			{
				return connector.StartHandle();
			}
			return connector.EndHandle();
		}
		if (element is ShapeElement3)
		{
			ShapeElement3 shape = element as ShapeElement3;
			if (start)
			{
				return shape.GetStartAnchor();
			}
			return shape.GetEndAnchor();
		}
		if (element is CursorHost)
		{
			CursorHost cursorHost = element as CursorHost;
			if (start)
			{
				return cursorHost.GetStartCursor();
			}
			return cursorHost.GetEndCursor();
		}
		if (element is ArrowShape)
		{
			ArrowShape arrow = element as ArrowShape;
			if (start)
			{
				return arrow.GetStartMarker();
			}
			return arrow.GetEndMarker();
		}
		if (element is TextMarkup)
		{
			TextMarkup markup = element as TextMarkup;
			if (start)
			{
				return markup.EnterAction();
			}
			return markup.ExitAction();
		}
		if (element is TextElement)
		{
			TextElement text = element as TextElement;
			if (start)
			{
				return text.LeadingChildren();
			}
			return text.TrailingChildren();
		}
		if (element is StatusStamp)
		{
			StatusStamp stamp = element as StatusStamp;
			if (start)
			{
				return stamp.GetPrimaryCounterpart();
			}
			return stamp.GetSecondaryCounterpart();
		}
		if (element is CurveShape)
		{
			CurveShape curve = element as CurveShape;
			if (start)
			{
				return curve.GetStartMarker();
			}
			return curve.GetEndMarker();
		}
		if (element is TextShape2)
		{
			TextShape2 textShape = element as TextShape2;
			if (start)
			{
				return textShape.GetStartAnchor();
			}
			return textShape.GetEndAnchor();
		}
		if (element is PolygonShape)
		{
			PolygonShape polygon = element as PolygonShape;
			if (start)
			{
				return polygon.GetInnerPath();
			}
			return polygon.GetOuterPath();
		}
		if (element is ParameterGroup)
		{
			ParameterGroup group = element as ParameterGroup;
			if (start)
			{
				return group.GetPositiveNode();
			}
			return group.GetNegativeNode();
		}
		return null;
	}
}
