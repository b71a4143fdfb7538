/*
 * Keeps one level of an outline tree: a list of child nodes plus a property bag that mirrors them
 * with a signed child count and references to the first and last child, and ISource.Provide hands
 * that bag out. AddItem and InsertItem link each new node to its neighbours and then refresh the
 * bag through UpdateProperties. RemoveItem and RemoveItemAt work on a flat list, _allItems, built
 * from the children, their children or the owning document's object index. They then rewrite the
 * link entries of the removed node's owner and neighbours. LinkAncestors goes the other way,
 * loading children by following the stored first-child entry and each node's next sibling.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;

/// <summary>
/// Collection of outline items.
/// </summary>
public class TreeItemCollection : ISource, IEnumerable
{
    /// <summary>
    /// Flat list used only by the two remove methods. It is rebuilt when null or shorter than the
    /// child list, and may hold nodes that are not direct children.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private List<ControlNode> _allItems;

    /// <summary>
    /// Kept the same length and order as _allItems once built there, because RemoveItemAt removes
    /// the same index from both. CountChildren fills it from the children on first use when the
    /// document is a PdfDocument3.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private List<TreeItemCollection> _itemsCache;

    /// <summary>
    /// Open state that HasChildIndex uses only while the bag has no signed count entry.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool _expanded;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private List<TreeItemCollection> _children = new List<TreeItemCollection>();

    /// <summary>
    /// The bag written for this collection; UpdateProperties, SetExpanded and the remove methods
    /// edit it directly.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private PropertyBag3 _properties = new PropertyBag3();

    /// <summary>
    /// Replaced by the constructor's context unless that is null, so GetContext never returns null.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private DocumentWriter2 _context = new DocumentWriter2();

    public TreeItemCollection()
    {
    }

    internal TreeItemCollection(PropertyBag3 properties, DocumentWriter2 context)
    {
        _properties = properties;
        if (context != null)
        {
            _context = context;
        }
    }

    /// <summary>
    /// Returns the number of child items.
    /// </summary>
    public int CountChildren()
    {
        // Both branches return the same count; the PdfDocument3 branch only seeds _itemsCache from
        // the children the first time it runs.
        object document = _context.GetDocument();
        if (document is PdfDocument3)
        {
            if (_itemsCache == null)
            {
                _itemsCache = new List<TreeItemCollection>();
                for (int i = 0; i < GetChildren().Count; i++)
                {
                    _itemsCache.Add(GetChildren()[i]);
                }
            }
            return GetChildren().Count;
        }
        return GetChildren().Count;
    }

    /// <summary>
    /// Children that are not ControlNode instances come back as null through the as cast.
    /// IndexerName sets the name other .NET languages see for this indexer.
    /// </summary>
    [System.Runtime.CompilerServices.IndexerName("ChildAttribute")]
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    public ControlNode this[int index] { get { return GetChildren()[index] as ControlNode; } }

    /// <summary>
    /// Gets the child items.
    /// </summary>
    public virtual List<TreeItemCollection> GetChildren()
    {
        return _children;
    }

    public PropertyBag3 GetProperties()
    {
        return _properties;
    }

    public DocumentWriter2 GetContext()
    {
        return _context;
    }

    internal bool HasChildIndex()
    {
        // Reports the open state from the sign of the stored count entry, so 3 means open, -3
        // closed and 0 counts as open. Without the entry it falls back to _expanded.
        if (GetProperties().ContainsKey2(StringResolver.Decode(-75619106)))
        {
            return (GetProperties().GetValue(StringResolver.Decode(-75619106)) as NumericValue).IntValue() >= 0;
        }
        return _expanded;
    }

    internal void SetExpanded(bool expanded)
    {
        // Records the flag and, only when there are children, stores the child count signed by it:
        // 4 children give 4 when expanded and -4 when not. With no children nothing is written to
        // the bag.
        _expanded = expanded;
        if (CountChildren() > 0)
        {
            int count;
            if (_expanded)
            {
                count = GetChildren().Count;
            }
            else
            {
                count = -GetChildren().Count;
            }
            _properties.SetInt(StringResolver.Decode(-75619106), count);
        }
    }

    /// <summary>
    /// Adds a new item at the end of the collection.
    /// </summary>
    public ControlNode AddItem(string title)
    {
        if (title == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75576521));
        }
        // The new node follows the current last child, or has no previous node when the collection
        // is empty. Its next link is null because it becomes the tail.
        ControlNode last = CountChildren() < 1 ? null : this[CountChildren() - 1];
        ControlNode item = new ControlNode(title, this, last, (ControlNode)null);
        if (last != null)
        {
            // Passing the node to the old tail's NextSibling keeps the forward chain intact before
            // the list and bag are updated.
            last.NextSibling(item);
        }
        GetChildren().Add(item);
        _allItems = null;
        // Refreshes the count and the first- and last-child references so they include the new
        // node.
        UpdateProperties();
        return item;
    }

    public bool ContainsItem(ControlNode item)
    {
        return GetChildren().Contains(item);
    }

    /// <summary>
    /// Removes the item with the specified title.
    /// </summary>
    public void RemoveItem(string title)
    {
        if (title == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75577150));
        }
        // Stays -1 when no title matches, which makes RemoveItemAt throw
        // ArgumentOutOfRangeException.
        int index = -1;
        // The flat list is reused while it is at least as long as the child list, so it is rebuilt
        // only on first use or after children were added.
        if (_allItems == null || _allItems.Count < GetChildren().Count)
        {
            _allItems = new List<ControlNode>();
            Dictionary<DocumentCanvas, object> objectIndex = null;
            object document = _context.GetDocument();
            if (document is PdfDocument3)
            {
                objectIndex = (document as PdfDocument3).BuildObjectIndex();
            }
            for (int i = 0; i < GetChildren().Count; i++)
            {
                if (!(GetChildren()[i] is ControlNode))
                {
                    throw new Exception(StringResolver.Decode(-75577127));
                }
                _allItems.Add(GetChildren()[i] as ControlNode);
                // Only one nested level is added here: each direct child is followed by its own
                // children, in child order.
                if (GetChildren()[i].GetChildren().Count != 0)
                {
                    for (int j = 0; j < GetChildren()[i].GetChildren().Count; j++)
                    {
                        _allItems.Add(GetChildren()[i].GetChildren()[j] as ControlNode);
                    }
                }
            }
            // For a PdfDocument3 the list built above is discarded and replaced by every node in
            // the document's object index, in the order its values enumerate. Each value must be a
            // List<object> of ControlNode.
            if (objectIndex != null)
            {
                _allItems = new List<ControlNode>();
                foreach (object entry in objectIndex.Values)
                {
                    foreach (ControlNode node in (List<object>)entry)
                    {
                        _allItems.Add(node);
                    }
                }
            }
            // Keeps the cache in step with _allItems so RemoveItemAt can remove the same index
            // from both.
            if (_itemsCache == null || _itemsCache.Count != _allItems.Count)
            {
                _itemsCache = new List<TreeItemCollection>();
                for (int i = 0; i < _allItems.Count; i++)
                {
                    _itemsCache.Add(_allItems[i]);
                }
            }
        }
        // Picks the first node whose title matches by case-sensitive ordinal comparison; null
        // entries are skipped.
        for (int i = 0; i < _allItems.Count; i++)
        {
            // A DestinationNode is matched through its own Title, reached by the cast.
            if (_allItems[i] is DestinationNode)
            {
                if (!(_allItems[i] as DestinationNode).Title().Equals(title))
                {
                    continue;
                }
                index = i;
                break;
            }
            if (_allItems[i] != null && _allItems[i].Title().Equals(title))
            {
                index = i;
                break;
            }
        }
        RemoveItemAt(index);
    }

    /// <summary>
    /// Removes the item at the specified index and relinks its neighbours.
    /// </summary>
    public void RemoveItemAt(int index)
    {
        // Builds the flat list differently from RemoveItem: direct children first, then object
        // index nodes not already present. An index below the child count is therefore a position
        // in the child list.
        if (_allItems == null || _allItems.Count < GetChildren().Count)
        {
            _allItems = new List<ControlNode>();
            Dictionary<DocumentCanvas, object> objectIndex = null;
            object document = _context.GetDocument();
            if (document is PdfDocument3)
            {
                objectIndex = (document as PdfDocument3).BuildObjectIndex();
            }
            for (int i = 0; i < GetChildren().Count; i++)
            {
                if (!(GetChildren()[i] is ControlNode))
                {
                    throw new Exception(StringResolver.Decode(-75577127));
                }
                _allItems.Add(GetChildren()[i] as ControlNode);
            }
            if (objectIndex != null)
            {
                foreach (object entry in objectIndex.Values)
                {
                    foreach (ControlNode node in (List<object>)entry)
                    {
                        if (_allItems.Contains(node))
                        {
                            continue;
                        }
                        _allItems.Add(node);
                    }
                }
            }
            if (_itemsCache == null || _itemsCache.Count != _allItems.Count)
            {
                _itemsCache = new List<TreeItemCollection>();
                for (int i = 0; i < _allItems.Count; i++)
                {
                    _itemsCache.Add(_allItems[i]);
                }
            }
        }
        // An index outside the flat list throws before any link entry is changed.
        if (index < 0 || index >= _allItems.Count)
        {
            throw new ArgumentOutOfRangeException();
        }
        if (index >= GetChildren().Count && index >= _allItems.Count)
        {
            throw new ArgumentOutOfRangeException();
        }
        // Rewrites the link entries around the node so the chain skips it; which entries change
        // depends on where the node sits.
        if (_allItems[index] != null)
        {
            ControlNode item = _allItems[index];
            // Position 0: the collection's first-child entry moves to the node's forward link when
            // it has one. A node with neither forward nor back link copies its own entry under
            // that key when other children exist. When it is the only child, the first- and
            // last-child entries are removed.
            if (index == 0)
            {
                if (item.GetProperties().ContainsKey2(StringResolver.Decode(-75574824)))
                {
                    _properties.SetEntry(StringResolver.Decode(-75618437), item.GetProperties().GetValue(StringResolver.Decode(-75574824)));
                    if (item.NextSibling() != null)
                    {
                        item.NextSibling().GetProperties().Remove(StringResolver.Decode(-75618658));
                    }
                }
                else if (!item.GetProperties().ContainsKey2(StringResolver.Decode(-75618658)))
                {
                    if (GetChildren().Count > 1)
                    {
                        _properties.SetEntry(StringResolver.Decode(-75618437), item.GetProperties().GetValue(StringResolver.Decode(-75618437)));
                    }
                    else
                    {
                        _properties.Remove(StringResolver.Decode(-75618437));
                        _properties.Remove(StringResolver.Decode(-75577112));
                    }
                }
                else
                {
                    _properties.SetEntry(StringResolver.Decode(-75618437), item.GetProperties().GetValue(StringResolver.Decode(-75574824)));
                }
            }
            else if (item.Owner() != null && item.PreviousSibling() == null && item.NextSibling() != null)
            {
                // First under its owner with a next sibling: the owner's first-child entry takes
                // the node's forward link, and the next sibling drops its back link, making it the
                // new head.
                item.Owner().GetProperties().SetEntry(StringResolver.Decode(-75618437), item.GetProperties().GetValue(StringResolver.Decode(-75574824)));
                item.NextSibling().GetProperties().Remove(StringResolver.Decode(-75618658));
            }
            else if (item.Owner() != null && item.PreviousSibling() != null && item.NextSibling() != null)
            {
                // Between two siblings: the previous one takes the node's forward link. When that
                // link is a ValueReference and a context is available, the object it resolves to
                // takes the node's back link, so both neighbours point past the node.
                item.PreviousSibling().GetProperties().SetEntry(StringResolver.Decode(-75574824), item.GetProperties().GetValue(StringResolver.Decode(-75574824)));
                ValueReference reference = item.GetProperties().GetValue(StringResolver.Decode(-75574824)) as ValueReference;
                if (reference != null && _context.GetContext() != null)
                {
                    (_context.WriteObject(reference) as PropertyBag3).SetEntry(StringResolver.Decode(-75618658), item.GetProperties().GetValue(StringResolver.Decode(-75618658)));
                }
            }
            else if (item.Owner() != null && item.PreviousSibling() != null && item.NextSibling() == null)
            {
                // Last with a previous sibling: that sibling loses its forward link, and the
                // owner's last-child entry takes the node's back link, making the previous sibling
                // the tail.
                item.PreviousSibling().GetProperties().Remove(StringResolver.Decode(-75574824));
                item.Owner().GetProperties().SetEntry(StringResolver.Decode(-75577112), item.GetProperties().GetValue(StringResolver.Decode(-75618658)));
            }
            else
            {
                // Any other position: the owner's first-child entry is removed.
                item.Owner().GetProperties().Remove(StringResolver.Decode(-75618437));
            }
        }
        // Nodes that are not direct children exist only in the flat list, so only the two lists
        // lose them.
        if (_children.Remove(_allItems[index]))
        {
            UpdateProperties();
        }
        _allItems.RemoveAt(index);
        // Removing the same index here relies on _itemsCache matching _allItems in order.
        _itemsCache.RemoveAt(index);
    }

    /// <summary>
    /// Removes all child items.
    /// </summary>
    public void ClearChildren()
    {
        // The child list and the cache are emptied, _allItems is dropped and the bag is refreshed.
        GetChildren().Clear();
        if (_itemsCache != null)
        {
            _itemsCache.Clear();
        }
        _allItems = null;
        UpdateProperties();
    }

    /// <summary>
    /// Inserts a new item at the specified position.
    /// </summary>
    public ControlNode InsertItem(int index, string title)
    {
        if (title == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75577113));
        }
        // index may equal the count, which appends; anything outside 0..count throws
        // IndexOutOfRangeException.
        if (index < 0 || index > CountChildren())
        {
            throw new IndexOutOfRangeException();
        }
        ControlNode item;
        if (index == CountChildren())
        {
            item = AddItem(title);
        }
        else
        {
            // Example: with children A, B, C and index 1, the new node gets A as previous and B as
            // next. It takes position 1, and B shifts to 2.
            ControlNode next = this[index];
            ControlNode previous = index == 0 ? null : this[index - 1];
            item = new ControlNode(title, this, previous, next);
            GetChildren().Insert(index, item);
            _allItems = null;
            if (previous != null)
            {
                previous.NextSibling(item);
            }
            next.PreviousSibling(item);
            UpdateProperties();
        }
        return item;
    }

    IEnumerator IEnumerable.GetEnumerator()
    {
        return GetChildren().GetEnumerator();
    }

    /// <summary>
    /// Loads the child items from the stored first item and its siblings.
    /// </summary>
    internal void LinkAncestors()
    {
        // Starts from the node resolved from the bag's first-child entry, or stops at once when
        // that entry is absent.
        DestinationNode node = CreateFirstNode(this);
        bool hasNode = node != null;
        // Follows the next-sibling chain, making this collection each node's owner. It stops when
        // a link is missing, is not a DestinationNode, or resolves to no bag. Nodes are appended
        // without clearing _children first.
        while (hasNode && node.GetProperties() != null)
        {
            node.Owner(this);
            _children.Add(node);
            node = node.NextSibling() as DestinationNode;
            hasNode = node != null;
        }
    }

    private void UpdateProperties()
    {
        if (CountChildren() > 0)
        {
            int count;
            // The sign of an existing count entry is kept, falling back to _expanded: a collapsed
            // collection with 2 children that gains a third stores -3.
            if (HasChildIndex())
            {
                count = GetChildren().Count;
            }
            else
            {
                count = -GetChildren().Count;
            }
            _properties.SetInt(StringResolver.Decode(-75619106), count);
            _properties.SetEntry(StringResolver.Decode(-75618437), new ValueReference(this[0]));
            _properties.SetEntry(StringResolver.Decode(-75577112), new ValueReference(this[CountChildren() - 1]));
        }
        else
        {
            // With no children the count and the first- and last-child entries are removed rather
            // than left holding old references; the node's own entries stay.
            _properties.Remove(StringResolver.Decode(-75619106));
            _properties.Remove(StringResolver.Decode(-75618437));
            _properties.Remove(StringResolver.Decode(-75577112));
        }
        // Marks the bag changed in both branches.
        _properties.MarkDirty();
    }

    private DestinationNode CreateFirstNode(TreeItemCollection collection)
    {
        DestinationNode node = null;
        PropertyBag3 properties = collection.GetProperties();
        if (properties.ContainsKey2(StringResolver.Decode(-75618437)))
        {
            // The stored value is resolved through the context to the dictionary the node wraps,
            // and the value itself is passed along with it.
            node = new DestinationNode(GetContext().WriteObject(properties.GetValue(StringResolver.Decode(-75618437))) as PropertyBag3, GetContext(), properties.GetValue(StringResolver.Decode(-75618437)));
        }
        return node;
    }

    PdfObject2 ISource.Provide()
    {
        // Returns the live bag, so later edits through this collection show in what was provided.
        return _properties;
    }
}
