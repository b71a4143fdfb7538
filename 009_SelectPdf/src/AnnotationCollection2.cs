/*
 * Holds a page's annotations twice: as objects in the base item list, and as ValueReference
 * entries in an ObjectArray2 store that ISource.Provide hands out. AddItem applies the PDF/A-1
 * flags. AddCore then attaches the page, appends the annotation to both lists and registers its
 * related leading and trailing nodes into the store. It also links structure parents through the
 * unlinkedElements map and reports the annotation to the shared structure builder. Insert, remove
 * and clear change the store and the item list together.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;

/// <summary>
/// The annotations of a page, kept in sync with the page's object array.
/// </summary>
public class AnnotationCollection2 : ObjectCollection2, ISource
{
    /// <summary>
    /// the owning page.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private PdfPage4 page;

    /// <summary>
    /// keeps elements that would otherwise be removed after adding.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal bool isImporting;

    /// <summary>
    /// the property name.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private string propertyName = StringResolver.Decode(-75575893);

    /// <summary>
    /// the category name.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private string categoryName = StringResolver.Decode(-75575982);

    /// <summary>
    /// the object array store.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private ObjectArray2 store = new ObjectArray2();

    /// <summary>
    /// elements waiting to be linked to a parent.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private Dictionary<PropertyBag3, ContentElement> unlinkedElements = new Dictionary<PropertyBag3, ContentElement>();

    /// <summary>
    /// Initializes a new instance of the<see cref="AnnotationCollection2"/> class.
    /// </summary>
    public AnnotationCollection2()
    { }

    /// <summary>
    /// Initializes a new instance of the<see cref="AnnotationCollection2"/> class.
    /// </summary>
    /// <param name="a">The owning page.</param>
    /// <exception cref="System.ArgumentNullException">value</exception>
    public AnnotationCollection2(PdfPage4 a)
    {
        if (a == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75576061));
        }

        // Only this constructor sets a page; after the parameterless one the page stays null,
        // which skips the PDF/A step and the related-node registration in AddCore.
        this.page = a;
    }

    /// <summary>
    /// Gets the element at the specified index.
    /// </summary>
    /// <exception cref="System.ArgumentOutOfRangeException">value</exception>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    public virtual ContentElement this[int a]
    {
        get
        {
            // Valid indexes run from 0 to Count - 1: with 3 items, 0 to 2 pass and 3 throws, and
            // an empty collection rejects every index.
            if (a < 0 || a > this.GetCount() - 1)
            {
                throw new ArgumentOutOfRangeException(StringResolver.Decode(-75576034), StringResolver.Decode(-75609245));
            }

            return (ContentElement)this.GetItems()[a];
        }
    }

    /// <summary>
    /// Gets the object array store.
    /// </summary>
    internal ObjectArray2 GetStore()
    {
        return this.store;
    }

    /// <summary>
    /// Sets the object array store.
    /// </summary>
    /// <param name="a">The store.</param>
    internal void SetStore(ObjectArray2 a)
    {
        this.store = a;
    }

    /// <summary>
    /// Adds the specified annotation.
    /// </summary>
    /// <param name="a">The annotation.</param>
    public virtual int AddItem(ContentElement a)
    {
        if (a == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75576043));
        }

        // The flags are written before AddCore, so they are already in the annotation's properties
        // when those are handed to the structure builder; InsertItem does not apply them.
        this.ApplyPdfaFlags(a);
        return this.AddCore(a);
    }

    /// <summary>
    /// Gets the leading or trailing related nodes of an annotation.
    /// </summary>
    /// <param name="a">The annotation.</param>
    /// <param name="c">if set to<c>true</c> the leading nodes, otherwise the trailing nodes.</param>
    private NodeCollection GetRelatedNodes(ContentElement a, bool c)
    {
        // The type checks run in this order and the first match wins, so an annotation of more
        // than one listed type gets the pair of the earliest one; c set to true picks the first
        // member of each pair. Any other type yields null, and then no related nodes are
        // registered.
        if (a is SelectionOverlay)
        {
            var selectionOverlay = (SelectionOverlay)a;
            if (c)
            {
                return selectionOverlay.StartAnchor();
            }

            return selectionOverlay.EndAnchor();
        }

        if (a is AxisPair)
        {
            var axisPair = (AxisPair)a;
            if (c)
            {
                return axisPair.GetHorizontalAxis();
            }

            return axisPair.GetVerticalAxis();
        }

        if (a is BorderedShape)
        {
            var borderedShape = (BorderedShape)a;
            if (c)
            {
                return borderedShape.GetStartHandle();
            }

            return borderedShape.GetEndHandle();
        }

        if (a is ConnectorShape)
        {
            var connectorShape = (ConnectorShape)a;
            if (c)
            {
                return connectorShape.StartHandle();
            }

            return connectorShape.EndHandle();
        }

        if (a is ShapeElement3)
        {
            var shapeElement = (ShapeElement3)a;
            if (c)
            {
                return shapeElement.GetStartAnchor();
            }

            return shapeElement.GetEndAnchor();
        }

        if (a is CursorHost)
        {
            var cursorHost = (CursorHost)a;
            if (c)
            {
                return cursorHost.GetStartCursor();
            }

            return cursorHost.GetEndCursor();
        }

        if (a is ArrowShape)
        {
            var arrowShape = (ArrowShape)a;
            if (c)
            {
                return arrowShape.GetStartMarker();
            }

            return arrowShape.GetEndMarker();
        }

        if (a is TextMarkup)
        {
            var textMarkup = (TextMarkup)a;
            if (c)
            {
                return textMarkup.EnterAction();
            }

            return textMarkup.ExitAction();
        }

        if (a is TextElement)
        {
            var textElement = (TextElement)a;
            if (c)
            {
                return textElement.LeadingChildren();
            }

            return textElement.TrailingChildren();
        }

        if (a is StatusStamp)
        {
            var statusStamp = (StatusStamp)a;
            if (c)
            {
                return statusStamp.GetPrimaryCounterpart();
            }

            return statusStamp.GetSecondaryCounterpart();
        }

        if (a is CurveShape)
        {
            var curveShape = (CurveShape)a;
            if (c)
            {
                return curveShape.GetStartMarker();
            }

            return curveShape.GetEndMarker();
        }

        if (a is TextShape2)
        {
            var textShape = (TextShape2)a;
            if (c)
            {
                return textShape.GetStartAnchor();
            }

            return textShape.GetEndAnchor();
        }

        if (a is PolygonShape)
        {
            var polygonShape = (PolygonShape)a;
            if (c)
            {
                return polygonShape.GetInnerPath();
            }

            return polygonShape.GetOuterPath();
        }

        if (a is ParameterGroup)
        {
            var parameterGroup = (ParameterGroup)a;
            if (c)
            {
                return parameterGroup.GetPositiveNode();
            }

            return parameterGroup.GetNegativeNode();
        }

        return null;
    }

    /// <summary>
    /// Registers the trailing nodes of an annotation, recursively.
    /// </summary>
    /// <param name="a">The annotation.</param>
    private void RegisterTrailingNodes(ContentElement a)
    {
        var relatedNodes = this.GetRelatedNodes(a, false);
        if (relatedNodes != null)
        {
            relatedNodes.Parent = this.page;
            for (var i = 0; i < relatedNodes.GetCount(); i++)
            {
                var node = relatedNodes[i];
                // Null entries are skipped. Each other node is registered, and its own trailing
                // nodes are registered recursively when its EndAnchor is non-empty. The entries of
                // its StartAnchor are registered directly, without further recursion.
                if (node != null)
                {
                    this.RegisterNode(node);
                    if (node.EndAnchor()
                    .GetCount() > 0)
                    {
                        this.RegisterTrailingNodes(node);
                    }

                    if (node.StartAnchor()
                    .GetCount() > 0)
                    {
                        for (var j = 0; j < node.StartAnchor()
                        .GetCount(); j++)
                        {
                            this.RegisterNode(node.StartAnchor()[j]);
                        }
                    }
                }
            }
        }
    }

    /// <summary>
    /// Registers the leading nodes of an annotation.
    /// </summary>
    /// <param name="a">The annotation.</param>
    private void RegisterLeadingNodes(ContentElement a)
    {
        var relatedNodes = this.GetRelatedNodes(a, true);
        if (relatedNodes != null)
        {
            // Leading nodes are registered only one level deep, without the recursion used for
            // trailing nodes.
            relatedNodes.Parent = this.page;
            for (var i = 0; i < relatedNodes.GetCount(); i++)
            {
                this.RegisterNode(relatedNodes[i]);
            }
        }
    }

    /// <summary>
    /// Clears this instance.
    /// </summary>
    public void Reset()
    {
        this.ClearCore();
    }

    /// <summary>
    /// Determines whether the collection contains the specified annotation.
    /// </summary>
    /// <param name="a">The annotation.</param>
    /// <exception cref="ArgumentNullException">annotation</exception>
    public bool Contains(ContentElement a)
    {
        if (a == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75576032));
        }

        // Only the item list is searched; store entries added for related nodes are not
        // considered.
        return this.GetItems()
        .Contains(a);
    }

    /// <summary>
    /// Returns the index of a specified annotation.
    /// </summary>
    /// <param name="a">The annotation.</param>
    /// <exception cref="ArgumentNullException">annotation</exception>
    public int IndexOfItem(ContentElement a)
    {
        if (a == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75576001));
        }

        return this.GetItems()
        .IndexOf(a);
    }

    /// <summary>
    /// Inserts an annotation at the specified index.
    /// </summary>
    /// <param name="a">The index.</param>
    /// <param name="c">The annotation.</param>
    public void InsertItem(int a, ContentElement c)
    {
        // This path does no null check, sets no PDF/A flags, attaches no page and does no
        // structure registration; InsertCore only places the reference and the item at the same
        // position.
        this.InsertCore(a, c);
    }

    /// <summary>
    /// Removes the annotation at the specified index.
    /// </summary>
    /// <param name="a">The index.</param>
    /// <exception cref="ArgumentOutOfRangeException">index</exception>
    public void RemoveAt4(int a)
    {
        // Same bounds as the indexer: with 3 items, indexes 0 to 2 are accepted.
        if (a < 0 || a > this.GetCount() - 1)
        {
            throw new ArgumentOutOfRangeException(StringResolver.Decode(-75576630), StringResolver.Decode(-75609245));
        }

        this.RemoveAtInternal(a);
    }

    /// <summary>
    /// Removes the specified annotation.
    /// </summary>
    /// <param name="a">The annotation.</param>
    /// <exception cref="ArgumentNullException">annotation</exception>
    public void RemoveItem(ContentElement a)
    {
        if (a == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75576639));
        }

        // RemoveCore finds the position in the item list and removes the item's reference from the
        // store.
        this.RemoveCore(a);
    }

    /// <summary>
    /// Sets the annotation flags required by PDF/A-1 documents.
    /// </summary>
    /// <param name="a">The annotation.</param>
    public void ApplyPdfaFlags(ContentElement a)
    {
        // Without an owning page there is no root content to check, so the annotation is left
        // unchanged.
        if (this.page == null)
        {
            return;
        }

        // The int 4 is written under a resolved key only when the root content reports Pdf_A1B or
        // Pdf_A1A; any other conformance, or a missing root content, leaves the properties
        // untouched.
        if (this.page.GetRootContent() != null && this.page.GetRootContent()
        .myz() == PdfConformance.Pdf_A1B || this.page.GetRootContent() != null && this.page.GetRootContent()
        .myz() == PdfConformance.Pdf_A1A)
        {
            a.GetProperties()
            .SetInt(StringResolver.Decode(-75684969), 4);
        }
    }

    /// <summary>
    /// Attaches and appends the specified annotation.
    /// </summary>
    /// <param name="a">The annotation.</param>
    private int AppendItem(ContentElement a)
    {
        // Unlike AddCore, this path attaches and appends without PDF/A flags, related nodes or
        // structure linking, and it adds the item before its store reference.
        a.rqx(this.page);
        this.GetItems()
        .Add(a);
        var result = this.GetItems()
        .Count - 1;
        this.store.Add(new ValueReference(a));
        return result;
    }

    /// <summary>
    /// Attaches and inserts the specified annotation.
    /// </summary>
    /// <param name="a">The index.</param>
    /// <param name="c">The annotation.</param>
    private void InsertAttached(int a, ContentElement c)
    {
        // The item and its reference are inserted at the same index in both lists.
        c.rqx(this.page);
        this.GetItems()
        .Insert(a, c);
        this.store.Insert(a, new ValueReference(c));
    }

    /// <summary>
    /// Detaches and removes the specified annotation.
    /// </summary>
    /// <param name="a">The annotation.</param>
    private void DetachAndRemove(ContentElement a)
    {
        // The position is taken before removal, because the store entry is removed by that index
        // after the item is gone.
        var num = this.GetItems()
        .IndexOf(a);
        a.rqx(null);
        this.GetItems()
        .Remove(a);
        this.store.RemoveAt(num);
    }

    /// <summary>
    /// Removes the annotation at the specified index.
    /// </summary>
    /// <param name="a">The index.</param>
    private void RemoveAtInternal(int a)
    {
        this.RemoveAtCore(a);
    }

    /// <summary>
    /// Adds the specified annotation and registers it in the structure tree.
    /// </summary>
    /// <param name="a">The annotation.</param>
    protected virtual int AddCore(ContentElement a)
    {
        // The annotation is attached to the page, or to null when there is none, before any other
        // step.
        a.rqx(this.page);
        if (this.page != null && a is TextMarkup)
        {
            (a as TextMarkup).zct(this.page.__n2233a72ebfd72adeb1235ea9());
        }

        // The annotation's own reference enters the store before those of its related nodes, so
        // its entry comes first.
        this.store.Add(new ValueReference(a));
        this.GetItems()
        .Add(a);
        if (a != null && this.page != null)
        {
            this.RegisterLeadingNodes(a);
            this.RegisterTrailingNodes(a);
        }

        // This runs after both lists hold the annotation, because it may remove the annotation
        // from both again.
        this.LinkStructureParents(a);
        // The structure builder is a shared static cache; when it is absent, or the annotation is
        // a DocumentView or has no parent document, no structure entry is made.
        var structureBuilder = AnnotationObject.GetSharedCache();
        if (structureBuilder != null)
        {
            if (!(a is DocumentView) && a.ParentDocument() != null)
            {
                // There are three cases: an existing StyleSettings link is passed as it is, an
                // annotation whose type entry equals one resolved name gets new Link settings, and
                // any other gets Annotation settings.
                if (a.Link() != null && a.Link() is StyleSettings)
                {
                    structureBuilder.zkr(a.Link() as StyleSettings, a.ParentDocument(), a.GetProperties());
                }
                else if (a.GetProperties()
                    .ContainsKey2(StringResolver.Decode(-75527467)) && (a.GetProperties()
                        .GetValue(StringResolver.Decode(-75527467)) as PdfName).GetName() == StringResolver.Decode(-75759535))
                {
                    structureBuilder.zkr(new StyleSettings(AnnotationKind.Link), a.ParentDocument(), a.GetProperties());
                }
                else
                {
                    structureBuilder.zkr(new StyleSettings(AnnotationKind.Annotation), a.ParentDocument(), a.GetProperties());
                }
            }
        }

        // The result is the last index of the item list. If LinkStructureParents removed the
        // annotation, this is the index of the previous last item: 2 after adding to 3 items, or
        // -1 for an empty list.
        return this.GetItems()
        .Count - 1;
    }

    /// <summary>
    /// Locates the canvas for an element.
    /// </summary>
    /// <param name="a">The element.</param>
    private DocumentCanvas FindCanvas(ContentElement a)
    {
        // The page wins. Without one, the parent document is used, and the parent layout only when
        // there is no parent document; a null result means no canvas entry is written.
        DocumentCanvas canvas = this.page;
        if (canvas == null && a.ParentDocument() != null)
        {
            canvas = a.ParentDocument();
        }
        else if (canvas == null && a.ParentLayout() != null)
        {
            canvas = a.ParentLayout();
        }

        return canvas;
    }

    /// <summary>
    /// Registers a related node in the object array.
    /// </summary>
    /// <param name="a">The node.</param>
    private void RegisterNode(ContentElement a)
    {
        var canvas = this.FindCanvas(a);
        if (canvas != null)
        {
            a.GetProperties()
            .SetEntry(StringResolver.Decode(-75685735), new ValueReference(canvas));
        }

        // The node's rectangle is written as an array entry, and its reference then goes into the
        // store only, not the item list, so the store can hold more entries than the collection
        // has items.
        a.GetProperties()
        .SetEntry(StringResolver.Decode(-75575781), ObjectArray2.FromRectangle(a.__ncce2382315a208291b92788f()));
        this.store.Add(new ValueReference(a));
    }

    /// <summary>
    /// Inserts an annotation at the specified index.
    /// </summary>
    /// <param name="a">The index.</param>
    /// <param name="c">The annotation.</param>
    protected virtual void InsertCore(int a, ContentElement c)
    {
        // Inserts at the same position in both lists, without attaching the page.
        this.store.Insert(a, new ValueReference(c));
        this.GetItems()
        .Insert(a, c);
    }

    /// <summary>
    /// Clears this instance.
    /// </summary>
    protected virtual void ClearCore()
    {
        // Both lists are emptied; the unlinkedElements map is left as it is.
        this.store.Clear();
        this.GetItems()
        .Clear();
    }

    /// <summary>
    /// Removes the annotation at the specified index.
    /// </summary>
    /// <param name="a">The index.</param>
    protected virtual void RemoveAtCore(int a)
    {
        // The item at the position is removed from both lists, from the store by its reference.
        this.store.Remove(new ValueReference((ContentElement)this.GetItems()[a]));
        this.GetItems()
        .RemoveAt(a);
    }

    /// <summary>
    /// Removes the specified annotation.
    /// </summary>
    /// <param name="a">The annotation.</param>
    protected virtual void RemoveCore(ContentElement a)
    {
        // The index is looked up in the item list; the store entry is removed by its reference.
        var index = this.GetItems()
        .IndexOf(a);
        this.store.Remove(new ValueReference(a));
        this.GetItems()
        .RemoveAt(index);
    }

    /// <summary>
    /// Links annotations to their parents and drops those that must not stay in the array.
    /// </summary>
    /// <param name="a">The annotation.</param>
    private void LinkStructureParents(ContentElement a)
    {
        // Only annotations that carry the resolved key, and StyledParagraph or SelectionOverlay
        // instances, take part in linking; all others pass through untouched.
        if (a.GetProperties()
        .ContainsKey2(StringResolver.Decode(-75575358)) || a is StyledParagraph || a is SelectionOverlay)
        {
            var b = false;
            var c = false;
            PdfName typeName = null;
            if (a.GetProperties()
            .ContainsKey2(StringResolver.Decode(-75527467)))
            {
                typeName = a.GetProperties()
                .GetValue(StringResolver.Decode(-75527467)) as PdfName;
                if (typeName != null)
                {
                    // b is set when the type entry names the same resolved string as the key
                    // tested above; c is set for any of three other resolved names.
                    if (typeName.GetName() == StringResolver.Decode(-75575358))
                    {
                        b = true;
                    }

                    if (typeName.GetName() == StringResolver.Decode(-75575408) || typeName.GetName() == StringResolver.Decode(-75576315) || typeName.GetName() == StringResolver.Decode(-75576303))
                    {
                        c = true;
                    }
                }
            }

            // A StyledParagraph with no connector, b set, c clear and a reference entry adopts the
            // waiting element stored under the property bag that entry resolves to, if that
            // element is a SerializableNode, and the map entry is removed. Trace: element X
            // arrives with no connector and neither flag, so it waits under its property bag;
            // later, paragraph P, whose entry resolves to that bag, becomes X's parent node.
            if (a is StyledParagraph && a.Connector() == null & b && !c && a.GetProperties()
            .ContainsKey2(StringResolver.Decode(-75609455)))
            {
                var properties = DocumentWriter2.UnwrapIndirect(a.GetProperties()
                .GetValue(StringResolver.Decode(-75609455))) as PropertyBag3;
                if (properties != null && this.unlinkedElements.ContainsKey(properties))
                {
                    var element = this.unlinkedElements[properties];
                    if (element != null && element is SerializableNode)
                    {
                        (element as SerializableNode).SetParentNode(a as StyledParagraph);
                        this.unlinkedElements.Remove(properties);
                    }
                }
            }

            // Elements with no connector and neither flag wait in the map under their property
            // bag; a bag already present is not added twice.
            if (a.Connector() == null && !b && !c && !this.unlinkedElements.ContainsKey(a.GetProperties()))
            {
                this.unlinkedElements.Add(a.GetProperties(), a);
            }

            // An annotation with b set is removed from both lists again, unless isImporting is
            // true, in which case it stays.
            if (b && !this.isImporting)
            {
                this.store.Remove(new ValueReference(a));
                this.GetItems()
                .Remove(a);
            }
        }
    }

    PdfObject2 ISource.Provide()
    {
        // The store itself is returned, not a copy, so callers see later additions and removals.
        return this.store;
    }
}
