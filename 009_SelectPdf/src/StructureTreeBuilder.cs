/*
 * Builds the tagged logical structure tree, with this builder acting as the root bag that holds
 * the kids and parent-tree entries. AddStructElement, AddChildNode and AddObjectReference each
 * create one structure element. When the element's style has ancestors, GetAllParents turns them
 * into a chain, and one of three builders turns that chain into nested nodes: the cached path
 * (BuildParentChain), the table/root path (BuildRootChain) or the replay path (ReplayChain). The
 * caller-set flags RebuildRequested, RebuildPending, IsReplaying, IsPassThrough and RestoreOnNext,
 * plus the sealed and dirty flags, decide whether a chain is rebuilt, reused or nested inside the
 * previous one. Every element is also registered in parentTreeNums under its page or annotation
 * key. The order values recorded in structIds are later consumed in sequence by ResolveKidPaths to
 * rearrange kids arrays.
 */
using System;

using System.Collections.Generic;



using System.Drawing;

public sealed class StructureTreeBuilder : PropertyBag3
{
    /// <summary>
    /// Kids array of the page key most recently added to parentTreeNums; later elements whose key
    /// is already present are appended here.
    /// </summary>
    private ObjectArray2 currentPageKids;

    private DocumentCanvas currentCanvas;

    /// <summary>
    /// Static, so numbering is shared by all builders on one thread; ThreadStatic gives each thread
    /// its own copy. Reset by the constructor and whenever AddChildNode gives a page its key.
    /// </summary>
    [ThreadStatic] private static int elementCounter = 0;

    private RectangleF currentBounds;

    /// <summary>
    /// Flat alternating list: a number key, then either a kids array (pages) or a single element
    /// reference (annotations). It is the same instance every time the parent tree is rebuilt.
    /// </summary>
    private ObjectArray2 parentTreeNums;

    /// <summary>
    /// Next parent-tree key for pages and annotations. Neither the constructor nor ClearState
    /// resets it.
    /// </summary>
    [ThreadStatic] private static int parentTreeKey = 0;

    /// <summary>
    /// Kids of the root: top nodes of new chains and elements that have no parent style.
    /// </summary>
    private ObjectArray2 rootKids;

    /// <summary>
    /// Top node of each cached chain, keyed by GetChainKey.
    /// </summary>
    private Dictionary<string, PdfObject2> cachedChainNodes;

    private PropertyBag3 topNode;

    /// <summary>
    /// Nodes of the chain being built, from the outermost ancestor to the level of the style
    /// itself.
    /// </summary>
    private List<PropertyBag3> nodeChain;

    /// <summary>
    /// Kids array of the innermost linked chain node; new chained elements are appended here.
    /// </summary>
    private ObjectArray2 currentKids;

    /// <summary>
    /// Kids array matching each cached chain, keyed like cachedChainNodes.
    /// </summary>
    private Dictionary<string, PdfObject2> cachedChainKids;

    private List<string> cachedChainKeys;

    /// <summary>
    /// Deepest node of each cached chain, keyed like cachedChainNodes.
    /// </summary>
    private Dictionary<string, PropertyBag3> cachedChainLastNodes = new Dictionary<string, PropertyBag3>();

    private ObjectArray2 rootChainKids;

    /// <summary>
    /// Deepest node of the last built chain. A new element copies this node's parent entry, so the
    /// element takes that node's place in the tree.
    /// </summary>
    private PropertyBag3 lastNode;

    internal bool RebuildPending;

    private PropertyBag3 rootChainNode;

    internal bool RebuildRequested;

    private bool dirty;

    private bool isSealed;

    internal bool IsReplaying;

    private PropertyBag3 replayNode;

    private ObjectArray2 replayKids;

    /// <summary>
    /// Set by RecordOrder when an ancestor's order value was stored, so the element itself adds no
    /// second value.
    /// </summary>
    private bool orderRecorded;

    internal bool RestoreOnNext;

    private ObjectArray2 savedKids;

    internal bool IsPassThrough;

    /// <summary>
    /// Read position in structIds for GetChildOrderValues; it only moves forward.
    /// </summary>
    private int orderOffset;

    private bool hasChanges = false;

    /// <summary>
    /// Holds at most one reference, captured in LinkChainWithKids, which AddChildren uses as the
    /// parent of children under a table or list node.
    /// </summary>
    private ObjectArray2 listParents;

    /// <summary>
    /// Order values, one appended per recorded element or ancestor, with -1 as a placeholder
    /// meaning "no order".
    /// </summary>
    private List<int> structIds = new List<int>();

    public StructureTreeBuilder()
     : base()
    {
        // Writes one fixed name entry on the root bag before any element exists.
        this[StringResolver.Decode(-75527449)] = new PdfName(StringResolver.Decode(-75572348));
        // Restarts element numbering at 0 for this thread; parentTreeKey keeps counting across
        // builders.
        elementCounter = 0;
        currentPageKids = new ObjectArray2();
        parentTreeNums = new ObjectArray2();
        rootKids = new ObjectArray2();
        cachedChainNodes = new Dictionary<string, PdfObject2>();
        topNode = new PropertyBag3();
        currentKids = new ObjectArray2();
        cachedChainKids = new Dictionary<string, PdfObject2>();
        cachedChainKeys = new List<string>();
        lastNode = new PropertyBag3();
        rootChainKids = new ObjectArray2();
        rootChainNode = new PropertyBag3();
        replayNode = new PropertyBag3();
        replayKids = new ObjectArray2();
        savedKids = new ObjectArray2();
        listParents = new ObjectArray2();
    }

    internal List<int> GetStructIds()
    {
        return this.structIds;
    }

    /// <summary>
    /// Stores the caller's list by reference, so later additions here also appear in the caller's
    /// list.
    /// </summary>
    internal void SetStructIds(List<int> ids)
    {
        this.structIds = ids;
    }

    internal ObjectArray2 GetCurrentKids()
    {
        return this.currentKids;
    }

    internal void SetCurrentKids(ObjectArray2 kids)
    {
        this.currentKids = kids;
    }

    internal bool ReadSealed()
    {
        return this.isSealed;
    }

    internal void SetSealed(bool value)
    {
        this.isSealed = value;
    }

    internal bool ReadDirty()
    {
        return this.dirty;
    }

    internal void SetDirty(bool value)
    {
        this.dirty = value;
    }

    internal bool ReadHasChanges()
    {
        return this.hasChanges;
    }

    internal void MarkChanged(bool value)
    {
        hasChanges = true;
    }

    /// <summary>
    /// Static, so BuildStructElement calls on every builder are serialised on one lock.
    /// </summary>
    private static object syncRoot = new object();

    /// <summary>
    /// The canvas is held only for this one build and then cleared, so a later direct
    /// BuildStructElement call does not attach a stale page.
    /// </summary>
    internal int AddStructElement(string tag, string title, DocumentCanvas canvas, RectangleF bounds)
    {
        currentCanvas = canvas;
        currentBounds = bounds;
        int result = BuildStructElement(tag, title, currentBounds);
        this.currentCanvas = null;
        return result;
    }

    /// <summary>
    /// Creates an element whose parent is always the root and whose content entry is the next
    /// element number. It returns that number: for example, with the counter at 3 the element gets
    /// 3, the counter becomes 4, and 4 - 1 = 3 is returned.
    /// </summary>
    internal int BuildStructElement(string tag, string title, RectangleF bounds)
    {
        lock (syncRoot)
        {
            PropertyBag3 element = new PropertyBag3();
            element[StringResolver.Decode(-75685778)] = new PdfName(tag);
            element[StringResolver.Decode(-75685735)] = new ValueReference(this);
            element[StringResolver.Decode(-75685090)] = new NumericValue(elementCounter++);
            element[StringResolver.Decode(-75572311)] = new TextValue(StringResolver.Decode(-75572316));
            // The title is set for every tag except the one compared here, which is also the name
            // GetTagName returns for AnnotationKind.Paragraph.
            if (!(tag == StringResolver.Decode(-75685735)))
            {
                element[StringResolver.Decode(-75666239)] = new TextValue(title);
            }

            if (currentCanvas != null)
            {
                element[StringResolver.Decode(-75572298)] = new ValueReference(currentCanvas);
            }

            PropertyBag3 attributes = new PropertyBag3();
            // The bounds array is always built, but it is attached only for that same tag and only
            // when the bounds are not RectangleF.Empty.
            attributes[StringResolver.Decode(-75622485)] = new ObjectArray2(new float[] { bounds.X, bounds.Y, bounds.Width, bounds.Height });
            if (tag == StringResolver.Decode(-75685735) && bounds != RectangleF.Empty)
            {
                element[StringResolver.Decode(-75685348)] = attributes;
            }

            ValueReference elementRef = new ValueReference(element);
            // Only pages that already carry a parent-tree key get a parent-tree entry. The first
            // element for a key starts a new kids array and stores key and array together; because
            // the array is stored by reference, later appends still show up in that entry.
            if (currentCanvas != null && currentCanvas.GetDocumentNode().ContainsKey2(StringResolver.Decode(-75572401)))
            {
                NumericValue parentKey = currentCanvas.GetDocumentNode().GetValue(StringResolver.Decode(-75572401)) as NumericValue;
                if (!parentTreeNums.Contains(parentKey))
                {
                    currentPageKids = new ObjectArray2();
                    currentPageKids.Add(elementRef);
                    parentTreeNums.Add(parentKey);
                    parentTreeNums.Add(new ValueReference(currentPageKids));
                }
                else
                {
                    currentPageKids.Add(elementRef);
                }
            }

            // A new parent-tree bag is made on every call, but it always wraps the same
            // parentTreeNums, so the root points at all entries made so far.
            PropertyBag3 parentTree = new PropertyBag3();
            parentTree[StringResolver.Decode(-75572397)] = parentTreeNums;
            this[StringResolver.Decode(-75572370)] = new ValueReference(parentTree);
            // This path sets the number entry to 1, while the other two builders set it to
            // parentTreeKey.
            this[StringResolver.Decode(-75572353)] = new NumericValue(1);
            return elementCounter - 1;
        }
    }

    /// <summary>
    /// Adds an element whose content is an object-reference bag pointing at the annotation and,
    /// when a canvas is given, at its page. The element's parent comes from the style's ancestor
    /// chain, or is the root when there is none.
    /// </summary>
    internal void AddObjectReference(StyleSettings style, DocumentCanvas canvas, PropertyBag3 annotation)
    {
        PropertyBag3 element = new PropertyBag3();
        element[StringResolver.Decode(-75685778)] = new PdfName(GetTagName(style.GetFillMode()));
        PropertyBag3 objectRef;
        bool reused;
        List<StyleSettings> chain = GetAllParents(style);
        reused = false;
        if (style.GetParent() != null)
        {
            bool isTableChain = false;
            reused = BuildParentChain(style, chain, out isTableChain);
            element[StringResolver.Decode(-75685735)] = lastNode.GetValue(StringResolver.Decode(-75685735));
        }
        else
        {
            element[StringResolver.Decode(-75685735)] = new ValueReference(this);
        }

        objectRef = new PropertyBag3();
        if (canvas != null)
        {
            objectRef[StringResolver.Decode(-75572298)] = new ValueReference(canvas);
        }

        objectRef[StringResolver.Decode(-75527449)] = new PdfName(StringResolver.Decode(-75572473));
        objectRef[StringResolver.Decode(-75572462)] = new ValueReference(annotation);
        element[StringResolver.Decode(-75685090)] = objectRef;
        // An annotation gets its parent-tree key only once, so adding the same annotation again
        // reuses the key.
        if (style != null && canvas != null && !annotation.ContainsKey2(StringResolver.Decode(-75572440)))
        {
            annotation[StringResolver.Decode(-75572440)] = new NumericValue(parentTreeKey++);
        }

        if (canvas != null && !canvas.GetDocumentNode().ContainsKey2(StringResolver.Decode(-75622975)))
        {
            canvas.GetDocumentNode()[StringResolver.Decode(-75622975)] = new PdfName(StringResolver.Decode(-75685778));
        }

        // Skipped when GetAllParents already recorded a value for this chain. Otherwise Amount() -
        // 1 is stored when Amount() is positive (Amount 3 stores 2), and -1 is stored otherwise.
        if (style.Amount() > 0 && !orderRecorded)
        {
            this.structIds.Add(style.Amount() - 1);
            hasChanges = true;
        }
        else if (!orderRecorded)
        {
            this.structIds.Add(-1);
        }

        ValueReference elementRef = new ValueReference(element);
        // For an annotation, the parent-tree value is the element reference itself rather than a
        // kids array, and a key already present is not added twice.
        if (canvas != null && annotation.ContainsKey2(StringResolver.Decode(-75572440)))
        {
            NumericValue parentKey = annotation.GetValue(StringResolver.Decode(-75572440)) as NumericValue;
            if (!parentTreeNums.Contains(parentKey))
            {
                parentTreeNums.Add(parentKey);
                parentTreeNums.Add(elementRef);
            }
        }

        PropertyBag3 parentTree = new PropertyBag3();
        parentTree[StringResolver.Decode(-75572397)] = parentTreeNums;
        this[StringResolver.Decode(-75572370)] = new ValueReference(parentTree);
        this[StringResolver.Decode(-75572353)] = new NumericValue(parentTreeKey);
        // A chained element goes into the innermost kids array. The chain's top node joins the
        // root kids only when the chain was newly built and neither replay nor pass-through is
        // active, so a reused chain is not listed twice.
        if (style.GetParent() != null)
        {
            currentKids.Add(new ValueReference(element));
            if (!IsReplaying && !IsPassThrough)
            {
                {
                    if (!reused)
                    {
                        rootKids.Add(new ValueReference(topNode));
                    }

                    this[StringResolver.Decode(-75685090)] = rootKids;
                }
            }
        }
        else
        {
            rootKids.Add(new ValueReference(element));
        }

        this[StringResolver.Decode(-75685090)] = rootKids;
    }

    /// <summary>
    /// Adds a marked-content element for a page and returns its number within that page. The page
    /// gets its parent-tree key on the first such call.
    /// </summary>
    internal int AddChildNode(StyleSettings style, DocumentCanvas canvas)
    {
        PropertyBag3 element = new PropertyBag3();
        element[StringResolver.Decode(-75685778)] = new PdfName(GetTagName(style.GetFillMode()));
        bool reused = false;
        // A page without a key has received no element yet, so the chain cache is emptied and
        // chains built for an earlier page are not reused on this one.
        if (!canvas.GetDocumentNode().ContainsKey2(StringResolver.Decode(-75572401)))
        {
            this.cachedChainKeys.Clear();
            this.cachedChainNodes.Clear();
            this.cachedChainKids.Clear();
            this.cachedChainLastNodes.Clear();
        }

        PropertyBag3 parentTree;
        List<StyleSettings> chain = GetAllParents(style);
        bool isTableChain = false;
        if (style.GetParent() != null)
        {
            reused = BuildParentChain(style, chain, out isTableChain);
            element[StringResolver.Decode(-75685735)] = lastNode.GetValue(StringResolver.Decode(-75685735));
        }
        else
        {
            element[StringResolver.Decode(-75685735)] = new ValueReference(this);
        }

        element[StringResolver.Decode(-75572311)] = new TextValue(StringResolver.Decode(-75572417));
        if (style.GetSubtitle() != null)
        {
            element[StringResolver.Decode(-75685771)] = new TextValue(style.GetSubtitle());
        }

        if (style.GetHint() != null)
        {
            element[StringResolver.Decode(-75573045)] = new TextValue(style.GetHint());
        }

        if (canvas != null)
        {
            element[StringResolver.Decode(-75572298)] = new ValueReference(canvas);
        }

        if (style.GetTitle() != null)
        {
            element[StringResolver.Decode(-75666239)] = new TextValue(style.GetTitle());
        }

        ValueReference elementRef = new ValueReference(element);
        if (style != null)
        {
            // First element on a page: the page takes the next parent-tree key and numbering
            // restarts at 0. For example, if the page gets key 5, its elements are numbered 0, 1,
            // 2 and so on.
            if (canvas != null && !canvas.GetDocumentNode().ContainsKey2(StringResolver.Decode(-75572401)))
            {
                canvas.GetDocumentNode()[StringResolver.Decode(-75572401)] = new NumericValue(parentTreeKey++);
                elementCounter = 0;
            }
        }

        element[StringResolver.Decode(-75527449)] = new PdfName(StringResolver.Decode(-75573032));
        element[StringResolver.Decode(-75685090)] = new NumericValue(elementCounter++);
        if (canvas != null && !canvas.GetDocumentNode().ContainsKey2(StringResolver.Decode(-75622975)))
        {
            canvas.GetDocumentNode()[StringResolver.Decode(-75622975)] = new PdfName(StringResolver.Decode(-75685778));
        }

        if (canvas != null && canvas.GetDocumentNode().ContainsKey2(StringResolver.Decode(-75572401)))
        {
            NumericValue parentKey = canvas.GetDocumentNode().GetValue(StringResolver.Decode(-75572401)) as NumericValue;
            if (!parentTreeNums.Contains(parentKey))
            {
                currentPageKids = new ObjectArray2();
                currentPageKids.Add(elementRef);
                parentTreeNums.Add(parentKey);
                // Unlike BuildStructElement, the page's kids array is stored directly here, not
                // through a ValueReference.
                parentTreeNums.Add(currentPageKids);
            }
            else
            {
                currentPageKids.Add(elementRef);
            }
        }

        parentTree = new PropertyBag3();
        parentTree[StringResolver.Decode(-75572397)] = parentTreeNums;
        this[StringResolver.Decode(-75572370)] = new ValueReference(parentTree);
        this[StringResolver.Decode(-75572353)] = new NumericValue(parentTreeKey);
        // Same order rule as in AddObjectReference, except that table-style chains store no -1
        // placeholder; BuildRootChain records their own value instead.
        if (style.Amount() > 0 && !orderRecorded)
        {
            this.structIds.Add(style.Amount() - 1);
            hasChanges = true;
        }
        else if (!orderRecorded && !isTableChain)
        {
            this.structIds.Add(-1);
        }

        // Cleared so the next element starts with no recorded order.
        orderRecorded = false;
        if (style.GetParent() != null)
        {
            currentKids.Add(new ValueReference(element));
            if (!IsReplaying && !IsPassThrough && !reused)
            {
                rootKids.Add(new ValueReference(topNode));
            }
        }
        else
        {
            rootKids.Add(new ValueReference(element));
        }

        this[StringResolver.Decode(-75685090)] = rootKids;
        return elementCounter - 1;
    }

    /// <summary>
    /// Returns true when the chain's top node must not be added to the root kids again.
    /// Pass-through and replay always return true; otherwise the result comes from BuildRootChain.
    /// </summary>
    private bool ResolveChain(List<StyleSettings> chain)
    {
        nodeChain = new List<PropertyBag3>();
        topNode = new PropertyBag3();
        if (TryPassThrough(chain))
        {
            return true;
        }

        if (TryReplay(chain))
        {
            return true;
        }
        else
        {
            return BuildRootChain(chain);
        }
    }

    /// <summary>
    /// Handles table-style chains. On a rebuild request or when sealed, it makes a new chain root
    /// under the root and a new kids array, records chain[0]'s order (Amount 0 records -1), builds
    /// and links the chain, clears all four flags and returns false so the top node is added to the
    /// root kids. Otherwise it reuses the existing root node, rebuilding below it only when a
    /// rebuild is pending or the builder is dirty, and returns true.
    /// </summary>
    private bool BuildRootChain(List<StyleSettings> chain)
    {
        if (RebuildRequested || ReadSealed())
        {
            rootChainNode = new PropertyBag3();
            this.rootChainKids = new ObjectArray2();
            rootChainNode[StringResolver.Decode(-75685778)] = new PdfName(GetTagName(chain[0].GetFillMode()));
            rootChainNode[StringResolver.Decode(-75685735)] = new ValueReference(this);
            if (!orderRecorded)
            {
                if (chain[0].Amount() >= 0)
                {
                    GetStructIds().Add(chain[0].Amount() - 1);
                }
            }
        }

        int startIndex = 1;
        nodeChain.Add(rootChainNode);
        bool reused = false;
        if (RebuildRequested || ReadSealed())
        {
            currentKids = new ObjectArray2();
            AddChildren(chain, rootChainNode, startIndex);
            LinkChainWithKids(nodeChain, rootChainKids);
            topNode = nodeChain[0];
            lastNode = nodeChain[nodeChain.Count - 1];
            if (RebuildRequested)
            {
                // Saved so that TryPassThrough or RestoreOnNext can later return to this kids
                // array.
                savedKids = currentKids;
            }

            RebuildRequested = false;
            RebuildPending = false;
            SetSealed(false);
            SetDirty(false);
        }
        else
        {
            if (RebuildPending || ReadDirty())
            {
                currentKids = new ObjectArray2();
                AddChildren(chain, rootChainNode, startIndex);
                LinkChainWithKids(nodeChain, rootChainKids);
                lastNode = nodeChain[nodeChain.Count - 1];
                RebuildPending = false;
                SetDirty(false);
            }

            topNode = nodeChain[0];
            reused = true;
        }

        return reused;
    }

    /// <summary>
    /// In pass-through mode the chain is nested under lastNode through ReplayChain. Otherwise, a
    /// pending RestoreOnNext puts the saved kids array back once and clears itself.
    /// </summary>
    private bool TryPassThrough(List<StyleSettings> chain)
    {
        if (IsPassThrough)
        {
            if (RebuildRequested)
            {
                savedKids = currentKids;
            }

            ReplayChain(chain, lastNode);
            return true;
        }

        if (RestoreOnNext)
        {
            currentKids = savedKids;
            RestoreOnNext = false;
        }

        return false;
    }

    /// <summary>
    /// Chains whose key contains either of the two tested names take the table path through
    /// ResolveChain. All other chains are built once per key and cached, with their top node, kids
    /// array and deepest node. A new root node is made on every call, but it is used only on a
    /// cache miss.
    /// </summary>
    private bool BuildParentChain(StyleSettings style, List<StyleSettings> chain, out bool isTableChain)
    {
        if (GetChainKey(chain).Contains(StringResolver.Decode(-75759444)) || GetChainKey(chain).Contains(StringResolver.Decode(-75573015)))
        {
            isTableChain = true;
            return ResolveChain(chain);
        }

        nodeChain = new List<PropertyBag3>();
        topNode = new PropertyBag3();
        PropertyBag3 root = new PropertyBag3();
        isTableChain = false;
        root[StringResolver.Decode(-75685778)] = new PdfName(GetTagName(chain[0].GetFillMode()));
        root[StringResolver.Decode(-75685735)] = new ValueReference(this);
        int startIndex = 1;
        nodeChain.Add(root);
        bool reused = false;
        string key = GetChainKey(chain);
        if (IsCachedKey(key))
        {
            reused = true;
            topNode = cachedChainNodes[key] as PropertyBag3;
            currentKids = cachedChainKids[key] as ObjectArray2;
            lastNode = cachedChainLastNodes[key];
        }
        else
        {
            // On a miss the key is recorded before building, and the three dictionaries are filled
            // once the chain is linked.
            cachedChainKeys.Add(GetChainKey(chain));
            currentKids = new ObjectArray2();
            AddChildren(chain, root, startIndex);
            LinkChain(nodeChain);
            topNode = nodeChain[0];
            cachedChainNodes.Add(key, nodeChain[0]);
            cachedChainKids.Add(key, currentKids);
            lastNode = nodeChain[nodeChain.Count - 1];
            cachedChainLastNodes[key] = lastNode;
        }

        return reused;
    }

    private bool TryReplay(List<StyleSettings> chain)
    {
        if (IsReplaying)
        {
            ReplayChain(chain, lastNode);
            return true;
        }

        return false;
    }

    /// <summary>
    /// Nests the chain under the given node. On a rebuild request or when sealed, a new replay node
    /// is appended to the current innermost kids before that array is replaced, so the new chain
    /// hangs inside the previous one. Its parent entry wraps the given node's own parent entry.
    /// Flags are then cleared as in BuildRootChain; if only dirty or pending, the chain is rebuilt
    /// under the existing replay node.
    /// </summary>
    private void ReplayChain(List<StyleSettings> chain, PropertyBag3 parent)
    {
        if (ReadSealed() || RebuildRequested)
        {
            replayNode = new PropertyBag3();
            currentKids.Add(new ValueReference(replayNode));
            replayKids = new ObjectArray2();
            replayNode[StringResolver.Decode(-75685778)] = new PdfName(GetTagName(chain[0].GetFillMode()));
            replayNode[StringResolver.Decode(-75685735)] = new ValueReference(parent.GetValue(StringResolver.Decode(-75685735)));
        }

        int startIndex = 1;
        nodeChain.Add(replayNode);
        if (ReadSealed() || RebuildRequested)
        {
            currentKids = new ObjectArray2();
            AddChildren(chain, replayNode, startIndex);
            LinkChainWithKids(nodeChain, replayKids);
            topNode = nodeChain[0];
            lastNode = nodeChain[nodeChain.Count - 1];
            SetSealed(false);
            SetDirty(false);
            RebuildRequested = false;
            RebuildPending = false;
            return;
        }

        if (ReadDirty() || RebuildPending)
        {
            currentKids = new ObjectArray2();
            AddChildren(chain, replayNode, startIndex);
            LinkChainWithKids(nodeChain, replayKids);
            lastNode = nodeChain[nodeChain.Count - 1];
            SetDirty(false);
            RebuildPending = false;
        }

        topNode = nodeChain[0];
    }

    /// <summary>
    /// Joins the enum names outermost first; for example, Division then Paragraph gives
    /// "DivisionParagraph". A null char array makes TrimEnd remove trailing white space.
    /// </summary>
    private string GetChainKey(List<StyleSettings> chain)
    {
        string key = string.Empty;
        foreach (StyleSettings item in chain)
        {
            key = key + item.GetFillMode().ToString();
        }

        return key.TrimEnd(default(char[]));
    }

    private bool IsCachedKey(string key)
    {
        bool found = false;
        if (this.cachedChainKeys.Contains(key))
        {
            found = true;
        }

        return found;
    }

    /// <summary>
    /// Recursively adds one node for each chain entry from index onward, each normally parented by
    /// the one before, so nodeChain lines up with the chain. Under a node tagged with the name
    /// GetTagName gives Table or List, children are attached to the captured listParents entry when
    /// one exists.
    /// </summary>
    private void AddChildren(List<StyleSettings> chain, PropertyBag3 parent, int index)
    {
        if (index < chain.Count)
        {
            PropertyBag3 child = new PropertyBag3();
            child[StringResolver.Decode(-75685778)] = new PdfName(GetTagName(chain[index].GetFillMode()));
            if ((parent.GetValue(StringResolver.Decode(-75685778)) as PdfName).GetName() == StringResolver.Decode(-75759444) || (parent.GetValue(StringResolver.Decode(-75685778)) as PdfName).GetName() == StringResolver.Decode(-75685083))
            {
                if (listParents.GetCount() > 0)
                {
                    child[StringResolver.Decode(-75685735)] = listParents[0];
                }
                else
                {
                    child[StringResolver.Decode(-75685735)] = new ValueReference(parent);
                }
            }
            else
            {
                child[StringResolver.Decode(-75685735)] = new ValueReference(parent);
            }

            nodeChain.Add(child);
            AddChildren(chain, child, ++index);
        }
    }

    /// <summary>
    /// Links the chain one level at a time, and the last node gets no kids entry. With three nodes:
    /// node0 kids point to node1, node1 kids point to currentKids, and node2 stays unlinked,
    /// because the new element takes its place.
    /// </summary>
    private void LinkChain(List<PropertyBag3> nodes)
    {
        PropertyBag3 node = new PropertyBag3();
        for (int index = 0; index < nodes.Count; index++)
        {
            node = nodes[index];
            if (index + 1 < nodes.Count - 1)
            {
                node[StringResolver.Decode(-75685090)] = new ValueReference(nodes[index + 1]);
            }
            else if (index + 1 == nodes.Count - 1)
            {
                node[StringResolver.Decode(-75685090)] = new ValueReference(currentKids);
            }

            nodes.RemoveAt(index);
            nodes.Insert(index, node);
        }
    }

    /// <summary>
    /// Table and List nodes get the shared kids array with the next node appended. TableRow and
    /// ListItem nodes (by GetTagName's names) point at currentKids. Any other node not already
    /// linked points at the next node. For example, Table, TableRow, TableDataCell gives: Table
    /// kids hold the row, and row kids are currentKids.
    /// </summary>
    private void LinkChainWithKids(List<PropertyBag3> nodes, ObjectArray2 kids)
    {
        PropertyBag3 node = new PropertyBag3();
        for (int index = 0; index < nodes.Count; index++)
        {
            node = nodes[index];
            if ((node.GetValue(StringResolver.Decode(-75685778)) as PdfName).GetName() == StringResolver.Decode(-75759444) || (node.GetValue(StringResolver.Decode(-75685778)) as PdfName).GetName() == StringResolver.Decode(-75685083))
            {
                kids.Add(new ValueReference(nodes[index + 1]));
                node[StringResolver.Decode(-75685090)] = kids;
            }
            else if ((node.GetValue(StringResolver.Decode(-75685778)) as PdfName).GetName() == StringResolver.Decode(-75759432) || (node.GetValue(StringResolver.Decode(-75685778)) as PdfName).GetName() == StringResolver.Decode(-75759475))
            {
                node[StringResolver.Decode(-75685090)] = new ValueReference(currentKids);
            }
            else if (index < nodes.Count - 1 && !node.ContainsKey2(StringResolver.Decode(-75685090)))
            {
                node[StringResolver.Decode(-75685090)] = new ValueReference(nodes[index + 1]);
                if (RebuildRequested || ReadSealed())
                {
                    // During a rebuild, listParents is cleared first so it holds only the latest
                    // link.
                    listParents.Clear();
                    listParents.Insert(0, node.GetValue(StringResolver.Decode(-75685090)));
                }
            }

            nodes.RemoveAt(index);
            nodes.Insert(index, node);
        }
    }

    /// <summary>
    /// Empties the caches and chain bags in place. rootKids, parentTreeNums, orderOffset, the flags
    /// and both counters are left unchanged.
    /// </summary>
    internal void ClearState()
    {
        lastNode.Clear5();
        this.topNode.Clear5();
        this.structIds.Clear();
        this.cachedChainKids.Clear();
        this.rootChainNode.Clear5();
        this.cachedChainKeys.Clear();
        this.cachedChainNodes.Clear();
        this.cachedChainLastNodes.Clear();
        replayKids.Clear();
        replayNode.Clear5();
        this.rootChainKids.Clear();
        this.currentKids.Clear();
    }

    /// <summary>
    /// Returns the style and its ancestors outermost first: style C with parent B and grandparent A
    /// gives [A, B, C]. RecordOrder runs from the innermost outward, so at most the first eligible
    /// level records a value.
    /// </summary>
    private List<StyleSettings> GetAllParents(StyleSettings style)
    {
        List<StyleSettings> parents = new List<StyleSettings>();
        parents.Insert(0, style);
        RecordOrder(style);
        while (style.GetParent() != null)
        {
            parents.Insert(0, style.GetParent());
            RecordOrder(style.GetParent());
            style = style.GetParent();
        }

        return parents;
    }

    /// <summary>
    /// Stores Amount() - 1 only if it is not already present; for example, Amount 4 stores 3 once.
    /// Setting orderRecorded blocks any further records until AddChildNode clears it.
    /// </summary>
    private void RecordOrder(StyleSettings style)
    {
        if (style.Amount() > 0 && !orderRecorded && !this.structIds.Contains(style.Amount() - 1))
        {
            GetStructIds().Add(style.Amount() - 1);
            orderRecorded = true;
            hasChanges = true;
        }
    }

    /// <summary>
    /// Maps a kind to its tag name. Caption and Code use their enum names. Private, Ruby, the three
    /// row-group kinds and any unlisted kind leave the name empty.
    /// </summary>
    internal string GetTagName(AnnotationKind kind)
    {
        string name = string.Empty;
        switch (kind)
        {
            case AnnotationKind.Paragraph:
                {
                    name = StringResolver.Decode(-75685735);
                    break;
                }

            case AnnotationKind.Figure:
                {
                    name = StringResolver.Decode(-75759376);
                    break;
                }

            case AnnotationKind.Article:
                {
                    name = StringResolver.Decode(-75573020);
                    break;
                }

            case AnnotationKind.Annotation:
                {
                    name = StringResolver.Decode(-75573006);
                    break;
                }

            case AnnotationKind.BibliographyEntry:
                {
                    name = StringResolver.Decode(-75573106);
                    break;
                }

            case AnnotationKind.BlockQuotation:
                {
                    name = StringResolver.Decode(-75573095);
                    break;
                }

            case AnnotationKind.Caption:
                {
                    name = AnnotationKind.Caption.ToString();
                    break;
                }

            case AnnotationKind.Code:
                {
                    name = AnnotationKind.Code.ToString();
                    break;
                }

            case AnnotationKind.Division:
                {
                    name = StringResolver.Decode(-75758811);
                    break;
                }

            case AnnotationKind.Document:
                {
                    name = StringResolver.Decode(-75758848);
                    break;
                }

            case AnnotationKind.Form:
                {
                    name = StringResolver.Decode(-75759573);
                    break;
                }

            case AnnotationKind.Formula:
                {
                    name = StringResolver.Decode(-75573074);
                    break;
                }

            case AnnotationKind.Index:
                {
                    name = StringResolver.Decode(-75618360);
                    break;
                }

            case AnnotationKind.Heading:
                {
                    name = StringResolver.Decode(-75685031);
                    break;
                }

            case AnnotationKind.HeadingLevel1:
                {
                    name = StringResolver.Decode(-75758797);
                    break;
                }

            case AnnotationKind.HeadingLevel2:
                {
                    name = StringResolver.Decode(-75759416);
                    break;
                }

            case AnnotationKind.HeadingLevel3:
                {
                    name = StringResolver.Decode(-75759423);
                    break;
                }

            case AnnotationKind.HeadingLevel4:
                {
                    name = StringResolver.Decode(-75759394);
                    break;
                }

            case AnnotationKind.HeadingLevel5:
                {
                    name = StringResolver.Decode(-75759401);
                    break;
                }

            case AnnotationKind.HeadingLevel6:
                {
                    name = StringResolver.Decode(-75759380);
                    break;
                }

            case AnnotationKind.Label:
                {
                    name = StringResolver.Decode(-75759466);
                    break;
                }

            case AnnotationKind.Link:
                {
                    name = StringResolver.Decode(-75759535);
                    break;
                }

            case AnnotationKind.List:
                {
                    name = StringResolver.Decode(-75685083);
                    break;
                }

            case AnnotationKind.ListItem:
                {
                    name = StringResolver.Decode(-75759475);
                    break;
                }

            case AnnotationKind.ListBody:
                {
                    name = StringResolver.Decode(-75759462);
                    break;
                }

            case AnnotationKind.Note:
                {
                    name = StringResolver.Decode(-75759508);
                    break;
                }

            case AnnotationKind.Part:
                {
                    name = StringResolver.Decode(-75758829);
                    break;
                }

            case AnnotationKind.Quotation:
                {
                    name = StringResolver.Decode(-75637069);
                    break;
                }

            case AnnotationKind.Reference:
                {
                    name = StringResolver.Decode(-75759493);
                    break;
                }

            case AnnotationKind.Section:
                {
                    name = StringResolver.Decode(-75758802);
                    break;
                }

            case AnnotationKind.Span:
                {
                    name = StringResolver.Decode(-75759387);
                    break;
                }

            case AnnotationKind.Table:
                {
                    name = StringResolver.Decode(-75759444);
                    break;
                }

            case AnnotationKind.TableDataCell:
                {
                    name = StringResolver.Decode(-75759538);
                    break;
                }

            case AnnotationKind.TableHeader:
                {
                    name = StringResolver.Decode(-75759439);
                    break;
                }

            case AnnotationKind.TableOfContent:
                {
                    name = StringResolver.Decode(-75759610);
                    break;
                }

            case AnnotationKind.TableOfContentItem:
                {
                    name = StringResolver.Decode(-75759588);
                    break;
                }

            case AnnotationKind.TableRow:
                {
                    name = StringResolver.Decode(-75759432);
                    break;
                }

            case AnnotationKind.Private:
                {
                    break;
                }

            case AnnotationKind.Ruby:
                {
                    break;
                }

            case AnnotationKind.TableBodyRowGroup:
                {
                    break;
                }

            case AnnotationKind.TableFooterRowGroup:
                {
                    break;
                }

            case AnnotationKind.TableHeaderRowGroup:
                {
                    break;
                }
        }

        return name;
    }

    /// <summary>
    /// Acts only when some value is at least count. It then rewrites every value in the list as its
    /// rank among the non-negative values, smallest first. For example, count 2 with [7, 5]: 5 is
    /// below 7 at index 1, so order[1] becomes 0; then 7 is the only value left, so order[0]
    /// becomes 1, giving [1, 0]. Used entries are marked -1 in the copy so each is ranked once.
    /// </summary>
    internal void RemapIds(int count, List<int> order)
    {
        for (int index = 0; index < order.Count; index++)
        {
            if (order[index] >= count)
            {
                int current = order[index];
                int next = 0;
                List<int> remaining = new List<int>(order);
                do
                {
                    int position = 0;
                    for (int scan = 0; scan < remaining.Count; scan++)
                    {
                        if (remaining[scan] >= 0 && remaining[scan] < current)
                        {
                            position = scan;
                        }
                    }

                    if (position == 0)
                    {
                        position = remaining.IndexOf(current);
                    }

                    remaining.RemoveAt(position);
                    remaining.Insert(position, -1);
                    order[position] = next++;
                    current = GetKidOrder(remaining, count);
                    if (current < 0)
                    {
                        break;
                    }
                }
                while (order.Count > 0);
                return;
            }
        }
    }

    /// <summary>
    /// Returns the last value in the list that is at least minimum, or -1 if none is; for example,
    /// [-1, 6, 3] with minimum 2 gives 3.
    /// </summary>
    private int GetKidOrder(List<int> values, int minimum)
    {
        int result = -1;
        for (int index = 0; index < values.Count; index++)
        {
            if (values[index] >= 0 && values[index] >= minimum)
            {
                result = values[index];
            }
        }

        return result;
    }

    /// <summary>
    /// The original references are copied first so moves always read the starting positions. When
    /// there is one value per kid and no -1, the kid at i moves to position order[i]: [a, b, c]
    /// with [2, 0, 1] becomes [b, c, a]. Otherwise each non-negative entry swaps the original kid
    /// at its index with the kid now at the target position: [a, b, c] with [-1, -1, 0] becomes [c,
    /// b, a].
    /// </summary>
    internal void ReorderKids(ObjectArray2 kids, List<int> order)
    {
        ValueReference[] originals = new ValueReference[kids.GetCount()];
        for (int index = 0; index < kids.GetCount(); index++)
        {
            originals[index] = kids.GetChildren()[index] as ValueReference;
        }

        if (kids.GetCount() == order.Count && !order.Contains(-1))
        {
            for (int index = 0; index < order.Count; index++)
            {
                if (order[index] > kids.GetCount())
                {
                    throw new ArgumentOutOfRangeException(StringResolver.Decode(-75573064));
                }

                kids.GetChildren()[order[index]] = originals[index];
            }
        }
        else
        {
            for (int index = 0; index < order.Count; index++)
            {
                if (order[index] >= 0)
                {
                    ValueReference moved = originals[index];
                    int movedPosition = kids.IndexOf(moved);
                    ValueReference target = kids.GetChildren()[order[index]] as ValueReference;
                    int targetPosition = kids.GetChildren().IndexOf(target);
                    kids.GetChildren().RemoveAt(movedPosition);
                    kids.GetChildren().Insert(movedPosition, target);
                    kids.GetChildren().RemoveAt(targetPosition);
                    kids.GetChildren().Insert(targetPosition, moved);
                }
            }
        }
    }

    /// <summary>
    /// Copies the next count values and advances the offset. List.GetRange throws if fewer than
    /// count values remain.
    /// </summary>
    private List<int> GetChildOrderValues(int count)
    {
        List<int> values = new List<int>(GetStructIds().GetRange(orderOffset, count));
        orderOffset = orderOffset + values.Count;
        return values;
    }

    /// <summary>
    /// Values are consumed strictly in sequence, so kids must be visited in the same order their
    /// values were recorded. A kid tagged Table, List or Form (GetTagName's names) uses one value,
    /// padded with -1 up to its index: at index 2, [v] becomes [-1, -1, v]. Any other kid is
    /// followed through single-node kids links down to the first kids array, which is ranked and
    /// reordered.
    /// </summary>
    internal void ResolveKidPaths(ObjectArray2 kids)
    {
        for (int index = 0; index < kids.GetCount(); index++)
        {
            PropertyBag3 node = (kids[index] as ValueReference).GetValue() as PropertyBag3;
            PdfName tag = node.GetValue(StringResolver.Decode(-75685778)) as PdfName;
            if (tag.GetName() == StringResolver.Decode(-75759444) || tag.GetName() == StringResolver.Decode(-75685083) || tag.GetName() == StringResolver.Decode(-75759573))
            {
                List<int> order = GetChildOrderValues(1);
                for (int position = 0; position < index; position++)
                {
                    order.Insert(position, -1);
                }

                ReorderKids(kids, order);
                continue;
            }

            while (node.ContainsKey2(StringResolver.Decode(-75685090)))
            {
                ValueReference link = node.GetValue(StringResolver.Decode(-75685090)) as ValueReference;
                if (link == null)
                {
                    break;
                }

                PropertyBag3 next = link.GetValue() as PropertyBag3;
                if (next == null)
                {
                    ObjectArray2 children = link.GetValue() as ObjectArray2;
                    if (children != null)
                    {
                        List<int> childOrder = GetChildOrderValues(children.GetCount());
                        RemapIds(children.GetCount(), childOrder);
                        ReorderKids(children, childOrder);
                    }

                    break;
                }

                node = next;
            }
        }
    }
}
