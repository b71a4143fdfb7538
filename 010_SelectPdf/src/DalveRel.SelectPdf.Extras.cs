internal sealed partial class ObjectTree
{
    /// <summary>
    /// Supplies the visited cache from GetVisited, which maps nodes to annotations; linking,
    /// unlinking and removal all read and change that cache.
    /// </summary>
    private ReferenceResolver2 resolver;

    private Context context;

    /// <summary>
    /// When true, RemoveNode deletes the annotation it resolved for a node that was already linked.
    /// </summary>
    private bool deleteOnRemove;

    /// <summary>
    /// Ordered child lists per node, kept in an insertion-order dictionary so iteration follows the
    /// order in which parents were first added.
    /// </summary>
    private System.Collections.Generic.IDictionary<ElementState, System.Collections.Generic.IList<ElementState>> children;

    /// <summary>
    /// Child-to-parent map; ResolveDependencies and Flush gather their working node set from its
    /// keys and values, so a node with neither parent nor child is never visited there.
    /// </summary>
    private System.Collections.Generic.IDictionary<ElementState, ElementState> parents;

    private System.Collections.Generic.IDictionary<IIterator, Annotation2> annotations;

    private System.Collections.Generic.IDictionary<string, System.Collections.Generic.IList<IMatchRule>> rules;

    /// <summary>
    /// Pending markers; Flush resolves each one and then clears the map.
    /// </summary>
    private System.Collections.Generic.IDictionary<Value, Marker> markers;

    /// <summary>
    /// Returned by DetachNode; MoveChildren skips a child with this result only when that child is
    /// also dirty.
    /// </summary>
    private readonly int notFound = -1;

    /// <summary>
    /// Returned by DetachNode; MoveChildren always skips a child with this result and logs a
    /// warning.
    /// </summary>
    private readonly int removed = -2;

    public ObjectTree(Context context, bool deleteOnRemove)
    {
        this.context = context;
        // The resolver must be set before RegisterRules, because RegisterRules reads its mode.
        resolver = context.GetResolver();
        this.deleteOnRemove = deleteOnRemove;
        children = new InsertionOrderDictionary<ElementState, System.Collections.Generic.IList<ElementState>>();
        parents = new InsertionOrderDictionary<ElementState, ElementState>();
        annotations = new System.Collections.Generic.Dictionary<IIterator, Annotation2>();
        rules = new System.Collections.Generic.Dictionary<string, System.Collections.Generic.IList<IMatchRule>>();
        RegisterRules(resolver.GetMode());
        markers = new InsertionOrderDictionary<Value, Marker>();
    }

    /// <summary>
    /// Builds the tree depth-first: a node's children are attached to it before the walk recurses
    /// into each child, and a null child list ends that branch.
    /// </summary>
    public static void WalkTree(ObjectTree tree, IIterator iterator)
    {
        System.Collections.Generic.IList<IIterator> items = iterator.GetChildren();
        if (items == null)
        {
            return;
        }
        tree.AddRange<IIterator>(iterator, items);
        foreach (IIterator item in items)
        {
            WalkTree(tree, item);
        }
    }

    public static ElementState WrapEntity(IElementSource source)
    {
        return GetNode(source, true);
    }

    public void AddRange<T>(IElementSource parent, System.Collections.Generic.IEnumerable<T> items) where T : IElementSource
    {
        // Passes -1 as the index, the same value AttachRange and AttachNode use for adding without
        // a position.
        InsertItems<T>(parent, items, -1);
    }

    /// <summary>
    /// An ErrorEntity parent or item ends the call; nodes are collected before AttachAt runs, so an
    /// error item means nothing from this call is attached.
    /// </summary>
    public void InsertItems<T>(IElementSource parent, System.Collections.Generic.IEnumerable<T> items, int index) where T : IElementSource
    {
        if (parent is ErrorEntity)
        {
            return;
        }
        ElementState parentNode = WrapEntity(parent);
        System.Collections.Generic.IList<ElementState> nodes = new System.Collections.Generic.List<ElementState>();
        foreach (T item in items)
        {
            IElementSource source = item;
            if (source is ErrorEntity)
            {
                return;
            }
            nodes.Add(WrapEntity(source));
        }
        AttachAt(parentNode, nodes, index);
    }

    public void AttachRange(ElementState parent, System.Collections.Generic.ICollection<ElementState> items)
    {
        AttachAt(parent, items, -1);
    }

    public void AttachAt(ElementState parent, System.Collections.Generic.ICollection<ElementState> items, int index)
    {
        // Passes false to Attach; MoveChildren is the caller that passes true.
        Attach(parent, items, index, false);
    }

    public void SetLabel(IElementSource source, string label)
    {
        ElementState node = WrapEntity(source);
        node.SetLabel(label);
    }

    /// <summary>
    /// A node already in the tree answers with its closed flag; otherwise the answer depends on the
    /// span descriptor name of the iterator's source, or of the source itself, compared with a
    /// table string.
    /// </summary>
    public bool IsTypeEntity(IElementSource source)
    {
        ElementState node = GetNode(source);
        if (node != null)
        {
            return node.IsClosed();
        }
        ISpanSource span = null;
        IIterator iterator = source as IIterator;
        if (iterator != null && iterator.GetSource() is ISpanSource)
        {
            span = (ISpanSource)iterator.GetSource();
        }
        else if (source is ISpanSource)
        {
            span = (ISpanSource)source;
        }
        // Calling Equals on the table string means a null descriptor name gives false instead of
        // throwing.
        return span != null && StringTable.Get(-1702924156).Equals(span.GetDescriptor().GetName());
    }

    public void Remove(IElementSource source)
    {
        ElementState node = WrapEntity(source);
        RemoveNode(node);
    }

    /// <summary>
    /// The node is closed and marked dirty first; if it already had a cached annotation, a warning
    /// is logged and it is released. Children are removed recursively before the node is detached,
    /// so they are still reachable through GetChildren(node).
    /// </summary>
    public void RemoveNode(ElementState node)
    {
        node.Close();
        node.MarkDirty();
        Annotation2 annotation = new Annotation2(context);
        if (resolver.GetVisited().TryResolve(annotation, node))
        {
            LogFactory.GetLogger(typeof(ObjectTree)).Warn(StringTable.Get(-1702912152));
            resolver.GetVisited().Release(node);
            if (deleteOnRemove)
            {
                annotation.Delete();
            }
        }
        foreach (ElementState child in GetChildren(node))
        {
            RemoveNode(child);
        }
        DetachNode(node);
    }

    public ElementState GetParent(IElementSource source)
    {
        ElementState node = GetNode(source);
        if (node == null)
        {
            return null;
        }
        return GetParentNode(node);
    }

    /// <summary>
    /// Starts from the parent, so the node itself is never returned, and skips transparent
    /// ancestors. For example, node under T (transparent) under P returns P; if there is no parent,
    /// the result is null.
    /// </summary>
    public ElementState GetOutermost(ElementState node)
    {
        do
        {
            node = GetParentNode(node);
            if (node == null)
            {
                break;
            }
        } while (IsTransparent(node));
        return node;
    }

    /// <summary>
    /// Runs three passes over every node in the parent map. First, the children of dirty,
    /// non-transparent, non-marker nodes are processed. Second, pending dirty children are found.
    /// Third, every dirty node is updated against that pending set.
    /// </summary>
    public void ResolveDependencies()
    {
        System.Collections.Generic.ICollection<ElementState> nodes = new System.Collections.Generic.HashSet<ElementState>();
        foreach (System.Collections.Generic.KeyValuePair<ElementState, ElementState> pair in parents)
        {
            nodes.Add(pair.Key);
            nodes.Add(pair.Value);
        }
        foreach (ElementState node in nodes)
        {
            if (node.IsDirty() && !IsTransparent(node) && !(node.Owner() is Marker))
            {
                ProcessNodes(GetChildren(node));
            }
        }
        System.Collections.Generic.ICollection<ElementState> pending = new System.Collections.Generic.HashSet<ElementState>();
        foreach (ElementState node in nodes)
        {
            if (!IsTransparent(node))
            {
                // Only the first dirty child after each run of clean children becomes pending. For
                // the visible children clean, dirty, dirty, clean, dirty, the second and fifth are
                // pending.
                bool afterClean = false;
                foreach (ElementState child in GetVisibleChildren(node))
                {
                    if (!child.IsDirty())
                    {
                        afterClean = true;
                    }
                    else if (afterClean)
                    {
                        pending.Add(child);
                        afterClean = false;
                    }
                }
            }
        }
        foreach (ElementState node in nodes)
        {
            if (node.IsDirty())
            {
                UpdateNode(node, pending, true);
            }
        }
    }

    /// <summary>
    /// Markers are resolved and their subtrees processed before the map is cleared. Then
    /// dependencies are resolved, and finally every node is updated with no pending set.
    /// </summary>
    public void Flush()
    {
        foreach (Marker marker in markers.Values)
        {
            ResolveMarker((IElementSource)marker);
            ProcessNodes(GetChildren(GetNode((IElementSource)marker)));
        }
        markers.Clear();
        ResolveDependencies();
        System.Collections.Generic.ICollection<ElementState> nodes = new System.Collections.Generic.HashSet<ElementState>();
        foreach (System.Collections.Generic.KeyValuePair<ElementState, ElementState> pair in parents)
        {
            nodes.Add(pair.Key);
            nodes.Add(pair.Value);
        }
        foreach (ElementState node in nodes)
        {
            UpdateNode(node, null, false);
        }
    }

    public bool Unlink(IIterator iterator, Annotation2 annotation)
    {
        ElementState node = GetNode(iterator);
        // When no node exists yet, GetNode(iterator, false) supplies one. After the link attempt,
        // that node is marked dirty and released from the visited cache.
        bool created = node == null;
        if (created)
        {
            node = GetNode(iterator, false);
        }
        bool linked = UnlinkNode(node, annotation);
        if (created)
        {
            node.MarkDirty();
            resolver.GetVisited().Release(node);
        }
        return linked;
    }

    /// <summary>
    /// Closed nodes are never linked. After a successful link, each visible child owned by a Marker
    /// is linked recursively with its own fresh annotation.
    /// </summary>
    public bool UnlinkNode(ElementState node, Annotation2 annotation)
    {
        if (node.IsClosed())
        {
            return false;
        }
        bool linked = LinkNode(node, annotation);
        if (linked)
        {
            foreach (ElementState child in GetVisibleChildren(node))
            {
                if (child.Owner() is Marker)
                {
                    UnlinkNode(child, new Annotation2(context));
                }
            }
        }
        return linked;
    }

    /// <summary>
    /// Puts items where node stood under its parent. The method returns -1 if there is no parent or
    /// node is dirty; otherwise it returns node's former index. Each item is detached from its old
    /// place and skipped if it was removed, or if it was not found and is dirty.
    /// </summary>
    public int MoveChildren(ElementState node, System.Collections.Generic.ICollection<ElementState> items)
    {
        ElementState parent = GetParentNode(node);
        if (parent == null)
        {
            return -1;
        }
        if (node.IsDirty())
        {
            LogFactory.GetLogger(typeof(ObjectTree)).Warn(StringTable.Get(-1702912373));
            return -1;
        }
        int index = DetachNode(node);
        System.Collections.Generic.IList<ElementState> moved = new System.Collections.Generic.List<ElementState>();
        foreach (ElementState child in items)
        {
            int childIndex = DetachNode(child);
            if (childIndex == removed || childIndex == notFound && child.IsDirty())
            {
                LogFactory.GetLogger(typeof(ObjectTree)).Warn(StringTable.Get(-1702912411));
            }
            else
            {
                moved.Add(child);
            }
        }
        // For example, if node sat at index 2 under P and items are a and b, both a and b are
        // attached to P at index 2.
        Attach(parent, moved, index, true);
        return index;
    }

    public int AttachNode(ElementState parent, ElementState child)
    {
        return AttachNode(parent, child, -1);
    }

    public Context GetOwner()
    {
        return context;
    }

    /// <summary>
    /// A dirty node gives false. A transparent node only resolves the annotation against its
    /// outermost ancestor and gives false. The method returns true only when the node was not
    /// cached yet and was then bound, labelled, stored in the cache and had its visible children
    /// linked.
    /// </summary>
    private bool LinkNode(ElementState node, Annotation2 annotation)
    {
        if (node.IsDirty())
        {
            LogFactory.GetLogger(typeof(ObjectTree)).Warn(StringTable.Get(-1702919422));
            return false;
        }
        if (IsTransparent(node))
        {
            ElementState outermost = GetOutermost(node);
            resolver.GetVisited().TryResolve(annotation, outermost);
            return false;
        }
        DependencyCache cache = resolver.GetVisited();
        if (!cache.TryResolve(annotation, node))
        {
            ISpanSource owner = node.Owner();
            ElementState outer = GetOutermost(node);
            // The index stays -1 when there is no outer ancestor, the outer ancestor is not
            // cached, or no later sibling qualifies.
            int index = -1;
            if (outer != null)
            {
                if (cache.TryResolve(annotation, outer))
                {
                    System.Collections.Generic.IList<ElementState> siblings = GetVisibleChildren(outer);
                    int position = siblings.IndexOf(node);
                    index = FindNextIndex(cache, annotation, siblings, position);
                }
            }
            annotation.Bind(index, owner.GetDescriptor());
            if (node.Label() != null)
            {
                annotation.Add(node.Label());
            }
            cache.Resolve(annotation, node);
            foreach (ElementState child in GetVisibleChildren(node))
            {
                LinkChild(node, child);
            }
            return true;
        }
        return false;
    }

    /// <summary>
    /// Resolves every marker it meets and descends only into the children of markers and
    /// transparent nodes; other nodes end the descent.
    /// </summary>
    private void ProcessNodes(System.Collections.Generic.IList<ElementState> nodes)
    {
        foreach (ElementState node in nodes)
        {
            bool isMarker = node.Owner() is Marker;
            if (isMarker)
            {
                ResolveMarker((IElementSource)node.Owner());
            }
            // The non-short-circuit | always evaluates IsTransparent, and the result matches ||.
            if (IsTransparent(node) | isMarker)
            {
                ProcessNodes(GetChildren(node));
            }
        }
    }

    /// <summary>
    /// Does nothing unless both child and parent already have cached annotations. The parent's
    /// annotation is bound to the index of the next resolved sibling after the child, and the
    /// child's annotation is then bound to the parent's.
    /// </summary>
    private void LinkChild(ElementState parent, ElementState child)
    {
        Annotation2 childAnnotation = new Annotation2(context);
        DependencyCache cache = resolver.GetVisited();
        if (!cache.TryResolve(childAnnotation, child))
        {
            return;
        }
        Annotation2 parentAnnotation = new Annotation2(context);
        if (!cache.TryResolve(parentAnnotation, parent))
        {
            return;
        }
        int position = GetVisibleChildren(parent).IndexOf(child);
        int index = FindNextIndex(cache, parentAnnotation, GetVisibleChildren(parent), position);
        parentAnnotation.Bind(index);
        childAnnotation.Bind(parentAnnotation);
    }

    /// <summary>
    /// Scans only the nodes after position and returns the index of the first one that resolves in
    /// the cache and whose key the annotation accepts, or -1 if none does. For position 1 among 4
    /// nodes, it checks positions 2 and 3; a position of -1 from a failed IndexOf scans every node.
    /// </summary>
    private int FindNextIndex(DependencyCache cache, Annotation2 annotation, System.Collections.Generic.IList<ElementState> nodes, int position)
    {
        int result = -1;
        Annotation2 current = new Annotation2(context);
        while (++position < nodes.Count)
        {
            if (cache.TryResolve(current, nodes[position]) && annotation.Add(new Annotation2(current).GetKey()))
            {
                result = current.GetIndex();
                break;
            }
        }
        return result;
    }

    /// <summary>
    /// A node counts as transparent when it has no owner or its owner's descriptor has a null name.
    /// </summary>
    private static bool IsTransparent(ElementState node)
    {
        if (node.Owner() == null)
        {
            return true;
        }
        return node.Owner().GetDescriptor().GetName() == null;
    }

    private bool IsCached(ElementState node)
    {
        return resolver.GetVisited().Contains(node);
    }

    /// <summary>
    /// Starts at the node itself and climbs through dirty transparent nodes. It returns true at the
    /// first clean one, and false at the root or at a dirty non-transparent node.
    /// </summary>
    private bool HasCleanAncestor(ElementState node)
    {
        ElementState current = node;
        while (true)
        {
            if (current == null)
            {
                return false;
            }
            if (!current.IsDirty())
            {
                return true;
            }
            if (!IsTransparent(current))
            {
                return false;
            }
            current = GetParentNode(current);
        }
    }

    /// <summary>
    /// True when any direct child is clean, or when a dirty transparent child has a clean
    /// descendant; a dirty non-transparent child ends that branch.
    /// </summary>
    private bool HasCleanDescendant(ElementState node)
    {
        foreach (ElementState child in GetChildren(node))
        {
            if (!child.IsDirty())
            {
                return true;
            }
            if (IsTransparent(child) && HasCleanDescendant(child))
            {
                return true;
            }
        }
        return false;
    }

    /// <summary>
    /// One BaseOutput instance is shared by three keys; modes below Strict also register one shared
    /// ReferenceCollector under the same keys, after the output.
    /// </summary>
    private void RegisterRules(AttributeNames2 mode)
    {
        IMatchRule output = new BaseOutput();
        AddRule(StringTable.Get(-1702948484), output);
        AddRule(StringTable.Get(-1702948677), output);
        AddRule(StringTable.Get(-1702948786), output);
        if (mode.CompareTo(AttributeNames2.Strict) < 0)
        {
            ReferenceCollector collector = new ReferenceCollector();
            AddRule(StringTable.Get(-1702948484), collector);
            AddRule(StringTable.Get(-1702948786), collector);
            AddRule(StringTable.Get(-1702948677), collector);
        }
    }
}

/// <summary>
/// Wraps a stream so that disposing it closes the IResettable owner.
/// </summary>
internal sealed class OwnedStreamWrapper : StreamBase
{
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private readonly IResettable owner;

    public OwnedStreamWrapper(IResettable owner, System.IO.Stream stream) : base(stream)
    {
        this.owner = owner;
    }

    /// <summary>
    /// On the disposing path, only the owner is closed and the method returns early; base.Dispose
    /// is reached only when disposing is false.
    /// </summary>
    protected override void Dispose(bool disposing)
    {
        if (disposing)
        {
            owner.Close();
            return;
        }
        base.Dispose(disposing);
    }
}
