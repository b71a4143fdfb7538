/*
 * Maps page positions to page nodes in a PDF page tree and edits that tree in place. FindParent,
 * or FindParentCached with SearchKids, walks down from the root node. They use each intermediate
 * node's count to skip whole subtrees until they reach the node whose kids hold the wanted page,
 * and that page's slot there. Inserts and removals then edit that parent's kids array and walk the
 * parent chain with UpdateDepths or DecrementCounts, so every ancestor's count stays equal to the
 * pages below it. Page objects are made on demand by GetOrCreateItem and kept in a node-keyed
 * cache, which InsertItem also checks. ReorderItems flattens nested nodes into one kids array
 * before applying the new order.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;

/// <summary>
/// Represents a collection of pages.
/// </summary>
public sealed class ItemCollection : IEnumerable
{
    /// <summary>
    /// The owning document.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] private Document3 document;

    /// <summary>
    /// The writer that resolves the document objects.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] private DocumentWriter2 writer;

    /// <summary>
    /// A helper table to hold pages references.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] private Dictionary<PropertyBag3, DocumentCanvas> pageCache;

    /// <summary>
    /// The document used while reordering pages.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] private PdfDocument3 pdfDocument;

    /// <summary>
    /// Set to 1 when the reorder indexes contain repetitions.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] private int hasDuplicates;

    /// <summary>
    /// The first repeated position (for add operation).
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] internal static int FirstDuplicate;

    /// <summary>
    /// The original number of pages in collection (before adding a page!).
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] internal static int RootCount;

    /// <summary>
    /// The counter of valid pages.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] internal static int ResultCount;

    /// <summary>
    /// Set to 1 when pages are held in nested page nodes.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] internal static int IsNested;

    /// <summary>
    /// The main pages reference.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] private PdfObject2 pagesReference;

    /// <summary>
    /// The main pages object.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] private PropertyBag3 cachedPagesNode;

    /// <summary>
    /// The main pages count.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] private int cachedPagesCount;

    /// <summary>
    /// The main kids.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] private ObjectArray2 cachedKids;

    /// <summary>
    /// The previously requested page index.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] private int previousIndex;

    /// <summary>
    /// The top level index: index position in kids - from which we start searching.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] private int startKidIndex;

    /// <summary>
    /// The writer the main pages object was read with.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] private DocumentWriter2 cachedWriter;

    /// <summary>
    /// The last known valid page number.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] private int lastPageNumber = -1;

    /// <summary>
    /// A helper table that holds the page number of each page node.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal Dictionary<PropertyBag3, int> IndexByNode = new Dictionary<PropertyBag3, int>();

    /// <summary>
    /// Both arguments are required. Every lookup later reads the root reference from the object
    /// returned by document.apoe(), and every indirect value is resolved through
    /// writer.WriteObject.
    /// </summary>
    internal ItemCollection(Document3 document, DocumentWriter2 writer)
    {
        if (document == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75570366));
        }

        if (writer == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75570343));
        }

        if (this.document == null)
        {
            this.document = new PdfDocument2();
        }

        // These two references stay until Release clears them; after that no page can be resolved
        // through this collection.
        this.document = document;
        this.writer = writer;
    }

    /// <summary>
    /// Returns the number of kids of the root pages object.
    /// </summary>
    public int GetChildCount()
    {
        // Only the direct entries of the root node's kids array are counted. When pages sit in
        // nested nodes this is less than GetRootDepth, which reads the stored count instead of
        // walking the tree.
        PdfObject2 rootReference = document.apoe().GetValue(StringResolver.Decode(-75619008));
        return ((writer.WriteObject(rootReference) as PropertyBag3).GetValue(StringResolver.Decode(-75619268)) as ObjectArray2).GetCount();
    }

    /// <summary>
    /// Gets the page with specified index from pages collection.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    public DocumentCanvas this[int index]
    {
        get
        {
            // Reads go through LoadPage and GetOrCreateItem, so reading the same index twice
            // returns the same page object as long as the cache holds it.
            return LoadPage(index);
        }
    }

    /// <summary>
    /// Returns the number of pages in collection (as it is in the document).
    /// </summary>
    public int GetRootDepth()
    {
        // The result is the count entry stored on the root node, not a walk of the tree. It is
        // right only while UpdateDepths and DecrementCounts keep that entry in step, and a root
        // with no count gives 0.
        PdfObject2 rootReference = document.apoe().GetValue(StringResolver.Decode(-75619008));
        PropertyBag3 root = writer.WriteObject(rootReference) as PropertyBag3;
        return GetPageCount(root);
    }

    private Dictionary<PropertyBag3, DocumentCanvas> GetPageCache()
    {
        // The cache is created on first use and keyed by page node, so every path that reads or
        // fills it must go through this method.
        if (pageCache == null)
        {
            pageCache = new Dictionary<PropertyBag3, DocumentCanvas>();
        }

        return pageCache;
    }

    /// <summary>
    /// Inserts a new page with the default size after the last page.
    /// </summary>
    public DocumentCanvas GetLast()
    {
        // Passing the current page count as the index appends at the end. GetItem passes
        // SizeF.Empty, which CreateItemFull replaces with its default size.
        return GetItem(GetRootDepth());
    }

    /// <summary>
    /// Adds a new page with the specified size. The page will be added to the end of the document.
    /// </summary>
    public DocumentCanvas CreateItem(SizeF pageSize)
    {
        // Appends by inserting at the current page count, with null margins, so the 40-point
        // uniform default applies.
        return CreateItemAt(GetRootDepth(), pageSize);
    }

    /// <summary>
    /// Adds a new page with specified options to the pdf document. The page will be added to the end of the document.
    /// </summary>
    public DocumentCanvas CreateItemWithOptions(SizeF pageSize, Margins margins)
    {
        // Appends at the current page count with no rotation; orientation is still derived from
        // the size.
        return CreateItemAtWithOptions(GetRootDepth(), pageSize, margins);
    }

    /// <summary>
    /// Adds a new page with specified options to the pdf document. The page will be added to the end of the document.
    /// </summary>
    public DocumentCanvas CreateItemWithRotation(SizeF pageSize, Margins margins, RotationAngle rotation)
    {
        // Appends at the current page count. BuildRotatedItem and BuildItem both use this to
        // create their copy.
        return CreateItemAtRotation(GetRootDepth(), pageSize, margins, rotation);
    }

    internal DocumentCanvas CreateItemRotated(SizeF pageSize, Margins margins, RotationAngle rotation, int index)
    {
        // Same as CreateItemAtRotation, with the index moved to the last parameter.
        return CreateItemAtRotation(index, pageSize, margins, rotation);
    }

    /// <summary>
    /// Appends a page copied from another page, using the source's size and rotation. The source's
    /// cached snapshot, when present, is drawn as a form at the origin. Then ApplyChildren receives
    /// pdfPagesRef, the source page and insertedPages, and finally the canvas is adjusted for the
    /// source rotation.
    /// </summary>
    internal DocumentCanvas BuildRotatedItem(PdfDocument3 pdfPagesRef, DocumentCanvas page, List<ObjectArray2> insertedPages)
    {
        SizeF size;

        if (pdfPagesRef == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75570348));
        }

        if (page == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75570329));
        }

        PdfPage3 snapshot = page.GetCachedSnapshot();
        // A non-null Margins is passed, so CreateItemFull skips the uniform 40-point margins it
        // applies only when margins is null.
        PdfPage4 newPage = CreateItemWithRotation(page.__n2233a72ebfd72adeb1235ea9(), new Margins(), page.GetRotation()) as PdfPage4;
        if (snapshot != null)
        {
            newPage.GetCurrentRecord().DrawForm(snapshot, PointF.Empty);
        }

        newPage.ApplyChildren(pdfPagesRef, page, insertedPages);
        // Each rotated case calls MoveTo with a corner of the page, then SetLeading with the
        // negated angle, then MoveTo(0, 0). Example: for a 612 by 792 page at 180 degrees this
        // gives MoveTo(612, 792) and SetLeading(-180); at 90 degrees it gives MoveTo(0, 792) and
        // SetLeading(-90).
        if (page.GetRotation() == RotationAngle.RotateAngle90)
        {
            PageCanvas canvas = newPage.GetCurrentRecord();
            size = newPage.__n2233a72ebfd72adeb1235ea9();
            canvas.MoveTo(0f, size.Height);
            newPage.GetCurrentRecord().SetLeading(-90f);
            newPage.GetCurrentRecord().MoveTo(0f, 0f);
        }
        else if (page.GetRotation() == RotationAngle.RotateAngle180)
        {
            PageCanvas canvas = newPage.GetCurrentRecord();
            size = newPage.__n2233a72ebfd72adeb1235ea9();
            float width = size.Width;
            size = newPage.__n2233a72ebfd72adeb1235ea9();
            canvas.MoveTo(width, size.Height);
            newPage.GetCurrentRecord().SetLeading(-180f);
            newPage.GetCurrentRecord().MoveTo(0f, 0f);
        }
        else if (page.GetRotation() == RotationAngle.RotateAngle270)
        {
            PageCanvas canvas = newPage.GetCurrentRecord();
            // This branch takes the width from the source page, while the other two branches read
            // the new page's size.
            size = page.__n2233a72ebfd72adeb1235ea9();
            canvas.MoveTo(size.Width, 0f);
            newPage.GetCurrentRecord().SetLeading(-270f);
            newPage.GetCurrentRecord().MoveTo(0f, 0f);
        }

        // Resources and annotations are handled only when pdfPagesRef.adwk() holds and the new
        // node has this entry. Resources are set from the owner, and annotations are resolved
        // through an ImageResourceCache built over that entry's unwrapped node.
        if (pdfPagesRef.adwk() && newPage.GetDocumentNode().ContainsKey2(StringResolver.Decode(-75517609)))
        {
            newPage.SetResources(pdfPagesRef.GetOwner());
            PropertyBag3 node = DocumentWriter2.UnwrapIndirect(newPage.GetDocumentNode().GetValue(StringResolver.Decode(-75517609))) as PropertyBag3;
            newPage.ResolveAnnotations(new ImageResourceCache(node), newPage);
        }

        return newPage;
    }

    /// <summary>
    /// Works like BuildRotatedItem, but takes CaptureRenderSnapshot instead of the cached snapshot
    /// and applies no rotation transform. It calls ApplyChildrenOnly only when the new page has
    /// root content whose apog() check is false. ReorderItems uses it to append copies of repeated
    /// pages.
    /// </summary>
    internal DocumentCanvas BuildItem(PdfDocument3 pdfPagesRef, DocumentCanvas page)
    {
        if (pdfPagesRef == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75570348));
        }

        if (page == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75570318));
        }

        PdfPage3 snapshot = page.CaptureRenderSnapshot();
        PdfPage4 newPage = CreateItemWithRotation(page.__n2233a72ebfd72adeb1235ea9(), new Margins(), page.GetRotation()) as PdfPage4;
        if (snapshot != null)
        {
            newPage.GetCurrentRecord().DrawForm(snapshot, PointF.Empty);
        }

        if (newPage.GetRootContent() != null && !newPage.GetRootContent().apog())
        {
            newPage.ApplyChildrenOnly(pdfPagesRef, page);
        }

        return newPage;
    }

    /// <summary>
    /// Inserts a new page with the default size at the specified position.
    /// </summary>
    public DocumentCanvas GetItem(int index)
    {
        // SizeF.Empty makes CreateItemFull use its default size; margins default to 40 on every
        // side and rotation to none.
        return CreateItemAt(index, SizeF.Empty);
    }

    /// <summary>
    /// The method inserts a new page in pdf document at specified position (valid indexes are 0 to Count included). Inserting at Count will result adding the page at the end of document.
    /// </summary>
    public DocumentCanvas CreateItemAt(int index, SizeF pageSize)
    {
        // Null margins reach CreateItemFull, which then sets 40 on every side.
        return CreateItemAtWithOptions(index, pageSize, null);
    }

    /// <summary>
    /// The method inserts a new page in pdf document at specified position (valid indexes are 0 to Count included). Inserting at Count will result adding the page at the end of document.
    /// </summary>
    public DocumentCanvas CreateItemAtWithOptions(int index, SizeF pageSize, Margins margins)
    {
        return CreateItemAtRotation(index, pageSize, margins, RotationAngle.RotateAngle0);
    }

    /// <summary>
    /// The method inserts a new page in pdf document at specified position (valid indexes are 0 to Count included). Inserting at Count will result adding the page at the end of document.
    /// </summary>
    public DocumentCanvas CreateItemAtRotation(int index, SizeF pageSize, Margins margins, RotationAngle rotation)
    {
        // Orientation is derived rather than passed. Example: 842 by 595 gives Landscape, while a
        // square size or SizeF.Empty (0 by 0) gives Portrait, because only a strictly wider size
        // counts.
        Orientation orientation = pageSize.Width > pageSize.Height ? Orientation.Landscape : Orientation.Portrait;
        return CreateItemFull(index, pageSize, margins, rotation, orientation);
    }

    /// <summary>
    /// Removes the page with specifed index from the pdf document.
    /// </summary>
    public void RemoveAt(int index)
    {
        // The page object is loaded first, and RemoveItem then finds its index again by scanning
        // with IndexOf.
        DocumentCanvas page = LoadPage(index);
        RemoveItem(page);
    }

    /// <summary>
    /// Removes the specified page from the pdf document.
    /// </summary>
    public void RemoveItem(DocumentCanvas page)
    {
        // A page that is not found gives -1, and then nothing is changed; a null page makes
        // IndexOf throw.
        int index = IndexOf(page);
        if (index > -1)
        {
            // Remove pages annotations
            Dictionary<DocumentCanvas, object> annotations = (document as PdfDocument3).BuildObjectIndex();
            // BuildObjectIndex maps pages to annotation lists. For each annotation of this page,
            // the first property is cleared only when it is set, and the second is always set to
            // null, before the page leaves the tree.
            if (annotations != null)
            {
                List<object> pageAnnotations = null;
                if (annotations.ContainsKey(page))
                {
                    pageAnnotations = annotations[page] as List<object>;
                }

                if (pageAnnotations != null)
                {
                    for (int i = 0; i < pageAnnotations.Count; i++)
                    {
                        // Every list item is cast to TreeItemCollection and edited through
                        // GetProperties; a null result from the cast would fail on the next call.
                        TreeItemCollection annotation = pageAnnotations[i] as TreeItemCollection;
                        if (annotation.GetProperties().GetValue(StringResolver.Decode(-75685348)) != null)
                        {
                            annotation.GetProperties().SetWrapped(StringResolver.Decode(-75685348), null);
                        }

                        annotation.GetProperties().SetWrapped(StringResolver.Decode(-75576531), null);
                    }
                }
            }

            // Get the parent pages object.
            PropertyBag3 pageNode = ((ISource)page).Provide() as PropertyBag3;
            int position;
            // With existing set to true, FindParent returns the node whose kids hold this page.
            // The removed node's upward link is then set to that parent, the same node whose kids
            // array is edited below.
            PropertyBag3 parent = FindParent(index, out position, true);
            pageNode[StringResolver.Decode(-75609455)] = new ValueReference(parent);
            ObjectArray2 kids = GetKids(parent);

            // Only when the first page is removed, the reference array under this trailer key
            // loses its reference to the page node. That array is read either directly or through
            // the dictionary the key refers to.
            if (index == 0)
            {
                DocumentWriter2 documentWriter = document.apod();
                if (documentWriter.GetTrailer() != null)
                {
                    ObjectArray2 references = documentWriter.GetTrailer().GetValue(StringResolver.Decode(-75577292)) as ObjectArray2;
                    if (references != null)
                    {
                        references.Remove(new ValueReference(pageNode));
                    }
                    else
                    {
                        ValueReference reference = documentWriter.GetTrailer().GetValue(StringResolver.Decode(-75577292)) as ValueReference;
                        if (reference != null)
                        {
                            references = (reference.GetValue() as PropertyBag3).GetValue(StringResolver.Decode(-75684883)) as ObjectArray2;
                            if (references != null)
                            {
                                references.Remove(new ValueReference(pageNode));
                            }
                        }
                    }
                }
            }

            // Remove the pages references from main pages obj kids.
            ValueReference pageReference = null;
            // The kid is found by comparing resolved nodes by identity, so the exact reference
            // object stored in the kids array is the one removed.
            foreach (ValueReference kid in kids)
            {
                if ((object)kid.GetValue() == (object)pageNode)
                {
                    pageReference = kid;
                    break;
                }
            }

            if (pageReference != null)
            {
                // Form field references to the page are dropped before the kid leaves the array.
                // If no kid matched, the counts are still decremented below.
                RemoveLink(pageReference);
                kids.Remove(pageReference);
            }

            // Counts drop by one from the parent up to the root. A parent whose count reaches zero
            // is also unlinked from its own parent by DecrementCounts.
            DecrementCounts(parent);
        }
    }

    /// <summary>
    /// Removes the page reference from the form fields of the pdf document.
    /// </summary>
    internal void RemoveLink(ValueReference reference)
    {
        // Does nothing when the document has no AcroForm; otherwise the field collection from
        // mgw() gets RemoveReferences with the page reference.
        if ((document as PdfDocument3).GetAcroForm() != null)
        {
            FormFieldCollection fields = (document as PdfDocument3).GetAcroForm().mgw();
            fields.RemoveReferences(reference);
        }
    }

    /// <summary>
    /// Reorders the pages of the pdf document by the specified indexes.
    /// </summary>
    public void ReorderItems(int[] indexes)
    {
        // indexes gives, for each new position, the current index of the page to place there. seen
        // marks positions already counted as repeats, duplicates lists those positions, and
        // handled marks positions whose page was already copied.
        int[] seen = new int[indexes.Length];
        int[] duplicates = new int[indexes.Length];
        int[] handled = new int[indexes.Length];
        int duplicateCount = 0;
        int length = indexes.Length;
        int totalDuplicates = 0;

        for (int i = 0; i < indexes.Length; i++)
        {
            // Every value must be below the current page count, otherwise ArgumentException is
            // thrown before anything is changed.
            if (indexes[i] >= GetRootDepth())
            {
                throw new ArgumentException(StringResolver.Decode(-75570423));
            }
        }

        PdfObject2 rootReference = document.apoe().GetValue(StringResolver.Decode(-75619008));
        PropertyBag3 root = writer.WriteObject(rootReference) as PropertyBag3;
        // rootKids is the root's kids array; the nested case at the end reads the upward link of
        // its first entry.
        ObjectArray2 rootKids = root.GetValue(StringResolver.Decode(-75619268)) as ObjectArray2;

        pdfDocument = document as PdfDocument3;
        // RootCount, FirstDuplicate, ResultCount and IsNested are static, so all collections share
        // the values left by the latest reorder.
        RootCount = GetRootDepth();
        hasDuplicates = 0;
        // Each later position holding a value that already appeared earlier is recorded once.
        // Example: indexes {2, 0, 2, 2} gives duplicates {2, 3} and totalDuplicates 2; position 0,
        // the first occurrence, is not a repeat.
        for (int i = 0; i < length; i++)
        {
            for (int j = i + 1; j < length; j++)
            {
                if (indexes[i] == indexes[j])
                {
                    hasDuplicates = 1;
                    if (seen[j] == 0)
                    {
                        totalDuplicates++;
                        seen[j] = 1;
                        duplicates[duplicateCount] = j;
                        duplicateCount++;
                    }
                }
            }
        }

        if (hasDuplicates == 1)
        {
            // Sorts the recorded positions ascending. A repeat is always a later position, so it
            // is never 0, and zero therefore marks unused slots, which the check keeps at the end.
            for (int i = 0; i < duplicates.Length; i++)
            {
                for (int j = i + 1; j < duplicates.Length; j++)
                {
                    if (duplicates[j] != 0 && duplicates[i] > duplicates[j])
                    {
                        int swap = duplicates[i];
                        duplicates[i] = duplicates[j];
                        duplicates[j] = swap;
                    }
                }
            }

            // Copies are appended starting at the first repeated position, for totalDuplicates
            // consecutive positions, and those positions are marked handled. Every later unhandled
            // position is copied too. Example: with {2, 0, 2, 2}, positions 2 and 3 each append a
            // copy of page 2.
            int firstDuplicate = duplicates[0];
            FirstDuplicate = firstDuplicate;
            int position = firstDuplicate;
            for (int k = 0; k < totalDuplicates; k++)
            {
                DocumentCanvas page = LoadPage(indexes[position]);
                pdfDocument.GetPages().BuildItem(pdfDocument, page);
                handled[position] = 1;
                position++;
            }

            for (int k = firstDuplicate; k < length; k++)
            {
                if (handled[k] == 0)
                {
                    DocumentCanvas page = LoadPage(indexes[k]);
                    pdfDocument.GetPages().BuildItem(pdfDocument, page);
                }
            }
        }

        // visited holds the key number (ith) of every reference already gathered, so a page
        // reached twice is added only once.
        List<long> visited = new List<long>();
        int parentPosition;

        // create new kids
        PropertyBag3 first = FindParent(0, out parentPosition, true);
        ObjectArray2 kids = GetKids(first);
        ResultCount = kids.GetCount();
        int count = kids.GetCount();

        // First fill valid references in main pages
        for (int k = 0; k < kids.GetCount(); k++)
        {
            IKey key = (kids[k] as ValueReference).GetKey();
            visited.Add(key.ith);
        }

        // IsNested stays 0 only when that node's kids already account for every page.
        if (count >= GetRootDepth())
        {
            IsNested = 0;
        }

        // While fewer references than pages are gathered, the node holding the next missing page
        // is searched. For kids of the first compared type, each child with an unseen key adds an
        // entry; a kid of the second type adds its own reference if its key is unseen. Each
        // addition raises count by one.
        while (count < GetRootDepth())
        {
            IsNested = 1;
            PropertyBag3 node = FindParent(count, out parentPosition, true);
            ObjectArray2 nodeKids = node.GetValue(StringResolver.Decode(-75619268)) as ObjectArray2;
            for (int k = 0; k < GetKids(node).GetCount(); k++)
            {
                PropertyBag3 child = (nodeKids[k] as ValueReference).GetValue() as PropertyBag3;
                IKey key = (nodeKids[k] as ValueReference).GetKey();
                if (child.GetValue(StringResolver.Decode(-75527449)).ToString() == StringResolver.Decode(-75570385))
                {
                    ObjectArray2 childKids = GetKids(child);
                    for (int m = 0; m < childKids.GetCount(); m++)
                    {
                        key = (childKids[m] as ValueReference).GetKey();
                        if (!visited.Contains(key.ith))
                        {
                            visited.Add(key.ith);
                            kids.Insert(count, GetKids(node)[k]);
                            count++;
                        }
                    }
                }

                if (child.GetValue(StringResolver.Decode(-75527449)).ToString() == StringResolver.Decode(-75570376) && !visited.Contains(key.ith))
                {
                    visited.Add(key.ith);
                    kids.Insert(count, GetKids(node)[k]);
                    count++;
                }
            }
        }

        // ResultCount now holds the number of gathered references, before reordering.
        ResultCount = kids.GetCount();  // Valid references

        // Reorder applies indexes to the gathered references in the target node's kids array.
        kids.Reorder(indexes);

        // Example: reordering 5 pages with {4, 3} leaves surplus 3, so the target node and each
        // ancestor lose 3 from their counts. A negative surplus runs no decrements.
        int surplus = count - indexes.Length; // Number of pages that should be moved
        if (surplus != 0) // Need to keep kids valid
        {
            for (int k = 0; k < surplus; k++)
            {
                DecrementCounts(first);
            }
        }

        // Update Parent (mainPagesObject.Kids)
        if (IsNested == 1)
        {
            // In the nested case every reordered reference moves into one new array stored on the
            // root. Each page node's upward link is set to the value held by the first original
            // root kid, so all pages end up with the same parent.
            ValueReference firstKid = rootKids[0] as ValueReference;
            ObjectArray2 orderedKids = first.GetValue(StringResolver.Decode(-75619268)) as ObjectArray2;
            ValueReference topParent = (firstKid.GetValue() as PropertyBag3).GetValue(StringResolver.Decode(-75609455)) as ValueReference;
            ObjectArray2 flattened = new ObjectArray2();
            for (int x = 0; x < orderedKids.GetCount(); x++)
            {
                ValueReference kidReference = orderedKids[x] as ValueReference;
                PropertyBag3 kid = kidReference.GetValue() as PropertyBag3;
                PropertyBag3 kidParent = (kid.GetValue(StringResolver.Decode(-75609455)) as ValueReference).GetValue() as PropertyBag3;
                // Kids of the first compared type have both entries written back onto themselves.
                // Other kids copy the first entry from their old parent, and copy the second only
                // when their first entry, read after that copy, is missing or starts with two
                // zeros. Values held on the old parent thus stay with the page once its link
                // changes.
                if (kid.GetValue(StringResolver.Decode(-75527449)).ToString() == StringResolver.Decode(-75570385))
                {
                    if (kid.ContainsKey2(StringResolver.Decode(-75623388)))
                    {
                        kid.SetEntry(StringResolver.Decode(-75623388), kid.GetValue(StringResolver.Decode(-75623388)) as ObjectArray2);
                    }

                    if (kid.ContainsKey2(StringResolver.Decode(-75623370)))
                    {
                        kid.SetEntry(StringResolver.Decode(-75623370), kid.GetValue(StringResolver.Decode(-75623370)) as ObjectArray2);
                    }
                }
                else
                {
                    if (kidParent.ContainsKey2(StringResolver.Decode(-75623388)))
                    {
                        kid.SetEntry(StringResolver.Decode(-75623388), kidParent.GetValue(StringResolver.Decode(-75623388)) as ObjectArray2);
                    }

                    if (kidParent.ContainsKey2(StringResolver.Decode(-75623370)))
                    {
                        ObjectArray2 inherited = kidParent.GetValue(StringResolver.Decode(-75623370)) as ObjectArray2;
                        ObjectArray2 own = kid.GetValue(StringResolver.Decode(-75623388)) as ObjectArray2;
                        if (own == null || (own.GetChildren()[0] as NumericValue).FloatValue() == 0f && (own.GetChildren()[1] as NumericValue).FloatValue() == 0f)
                        {
                            kid.SetEntry(StringResolver.Decode(-75623370), inherited);
                        }
                    }
                }

                kid.SetEntry(StringResolver.Decode(-75609455), topParent);
                flattened.Add(kidReference);
            }

            // The root's kids become the flattened array and its count becomes indexes.Length; if
            // nothing was gathered, the target node's count is also set to 0.
            ResultCount = flattened.GetCount();  // valid references
            root.SetEntry(StringResolver.Decode(-75619268), flattened);
            root.SetInt(StringResolver.Decode(-75619106), indexes.Length);
            if (flattened.GetCount() == 0)
            {
                first.SetInt(StringResolver.Decode(-75619106), 0);
            }
        }
    }

    // Decrements the Count key of the node and its ancestors, dropping nodes left without pages.
    private void DecrementCounts(PropertyBag3 node)
    {
        for (; node != null; node = DocumentWriter2.UnwrapIndirect(node.GetValue(StringResolver.Decode(-75609455))) as PropertyBag3)
        {
            // A node about to reach zero is first removed from its parent's kids, but its own
            // upward link is kept, so the loop still reaches that parent and lowers its count.
            // Example: a node with count 1 under a root with count 10 ends at 0 and is unlinked,
            // and the root drops to 9.
            int count = GetPageCount(node) - 1;
            if (count == 0) // change parent key
            {
                PropertyBag3 parent = DocumentWriter2.UnwrapIndirect(node.GetValue(StringResolver.Decode(-75609455))) as PropertyBag3;
                if (parent != null)
                {
                    ObjectArray2 kids = parent.GetValue(StringResolver.Decode(-75619268)) as ObjectArray2;
                    if (kids != null)
                    {
                        kids.Remove(new ValueReference(node));
                    }
                }
            }

            count = GetPageCount(node) - 1; // Remove 1 page from Count key
            node.SetInt(StringResolver.Decode(-75619106), count);
        }
    }

    /// <summary>
    /// Inserts a new page with the specified size, margins, rotation and orientation at the specified position.
    /// </summary>
    public DocumentCanvas CreateItemFull(int index, SizeF pageSize, Margins margins, RotationAngle rotation, Orientation orientation)
    {
        // SizeF.Empty is replaced by PageSizes.inv before the layout is built.
        if (pageSize == SizeF.Empty)
        {
            pageSize = PageSizes.inv;
        }

        PdfPage4 page = new PdfPage4();
        // The layout gets size, orientation, margins and rotation. The page is then added to a
        // ShapeContainer over the document, and the node that container provides is the one
        // inserted into the tree.
        PageLayout5 layout = new PageLayout5(pageSize, orientation, 0f);
        layout.Size(pageSize);
        if (margins == null)
        {
            margins = new Margins();
            margins.SetUniform(40f);
        }

        layout.Margins(margins);
        layout.PaperSource(rotation);
        ShapeContainer container = new ShapeContainer(document, layout);
        container.Refresh();
        container.AddChild(page);
        PropertyBag3 pageNode = ((ISource)container).Provide() as PropertyBag3;
        int position;
        // With existing set to false, index 0 inserts at the front of the root, and an index at or
        // past the page count appends to the root's kids. Any other index lands at the slot of the
        // page now at that index, inside whichever node holds it.
        PropertyBag3 parent = FindParent(index, out position, false);
        // If the parent holds this entry with an angle different from the page's rotation value
        // times 90, and the new node has no such entry, the page node gets its own value, so the
        // parent's value is not taken.
        if (parent.ContainsKey2(StringResolver.Decode(-75609468)))
        {
            int angle = (int)page.GetRotation() * 90;
            if ((parent.GetValue(StringResolver.Decode(-75609468)) as NumericValue).IntValue() != angle && !pageNode.ContainsKey2(StringResolver.Decode(-75609468)))
            {
                page.GetDocumentNode()[StringResolver.Decode(-75609468)] = new NumericValue(angle);
            }
        }

        // The node is linked to its parent and inserted at position, then UpdateDepths adds one to
        // the parent's count and to every ancestor's.
        pageNode[StringResolver.Decode(-75609455)] = new ValueReference(parent);
        GetKids(parent).Insert(position, new ValueReference(pageNode));
        UpdateDepths(parent);
        // The cache key is the node the page itself provides, so GetOrCreateItem returns this
        // object for that node.
        pageNode = ((ISource)page).Provide() as PropertyBag3;
        GetPageCache()[pageNode] = page;
        // The new page's canvas and its document context take the document's color mode.
        page.GetCurrentRecord().SetColorMode((document as PdfDocument3).GetColorMode());
        page.GetCurrentRecord().GetDocumentContext().aedv((document as PdfDocument3).GetColorMode());
        return page;
    }

    /// <summary>
    /// Inserts the specified page in the pdf document at specified position.
    /// </summary>
    public void InsertItem(int index, DocumentCanvas page)
    {
        // Rejects a null page, an index outside 0 to the page count (where the page count means
        // append), and a page whose node is already in this collection's cache.
        if (page == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75570380));
        }

        if (index < 0)
        {
            throw new ArgumentOutOfRangeException(StringResolver.Decode(-75571005), StringResolver.Decode(-75570978));
        }

        if (index > GetRootDepth())
        {
            throw new ArgumentOutOfRangeException(StringResolver.Decode(-75570957), StringResolver.Decode(-75571058));
        }

        PropertyBag3 pageNode = page.GetDocumentNode();
        if (GetPageCache().ContainsKey(pageNode))
        {
            throw new ArgumentException(StringResolver.Decode(-75571124), StringResolver.Decode(-75571186));
        }

        int position;
        PropertyBag3 parent = FindParent(index, out position, false);
        // When the node has an upward link, two entries from its old parent are copied onto it if
        // missing, and one more entry from the grandparent if still missing. This keeps values the
        // page took from its old ancestors after its link is pointed at the new parent.
        if (pageNode.ContainsKey2(StringResolver.Decode(-75609455))) // the page knows its parent.
        {
            PropertyBag3 oldParent = DocumentWriter2.UnwrapIndirect(pageNode.GetValue(StringResolver.Decode(-75609455))) as PropertyBag3;
            if (oldParent != null)
            {
                if (oldParent.ContainsKey2(StringResolver.Decode(-75623370)) && !pageNode.ContainsKey2(StringResolver.Decode(-75623370)))
                {
                    pageNode.GetEntries().Add((PdfName)StringResolver.Decode(-75623370), oldParent.GetValue(StringResolver.Decode(-75623370)));
                }

                if (oldParent.ContainsKey2(StringResolver.Decode(-75609468)) && !pageNode.ContainsKey2(StringResolver.Decode(-75609468)))
                {
                    pageNode.GetEntries().Add((PdfName)StringResolver.Decode(-75609468), oldParent.GetValue(StringResolver.Decode(-75609468)));
                }
            }

            if (oldParent != null && !pageNode.ContainsKey2(StringResolver.Decode(-75623370)))
            {
                PropertyBag3 grandParent = DocumentWriter2.UnwrapIndirect(oldParent.GetValue(StringResolver.Decode(-75609455))) as PropertyBag3;
                if (grandParent != null && grandParent.GetValue(StringResolver.Decode(-75623370)) != null)
                {
                    pageNode.GetEntries().Add((PdfName)StringResolver.Decode(-75623370), grandParent.GetValue(StringResolver.Decode(-75623370)));
                }
            }

            pageNode[StringResolver.Decode(-75609455)] = new ValueReference(parent);
        }

        // The content entry is replaced by the page's collected content array only when that array
        // has items.
        if (pageNode.ContainsKey2(StringResolver.Decode(-75671123)))
        {
            ObjectArray2 content = page.CollectContentArray();
            if (content.GetChildren().Count > 0)
            {
                pageNode[StringResolver.Decode(-75671123)] = content;
            }
        }

        // BuildResolvedRoot always runs when the entry is present, but the entry is replaced by a
        // reference to its result only when it was held by reference.
        if (pageNode.ContainsKey2(StringResolver.Decode(-75517609)))
        {
            PropertyBag3 resolvedRoot = page.BuildResolvedRoot();
            if (pageNode.GetValue(StringResolver.Decode(-75517609)) as ValueReference != null)
            {
                pageNode[StringResolver.Decode(-75517609)] = new ValueReference(resolvedRoot);
            }
        }

        // The entry at this key on the source document's object is read, whether held directly or
        // by reference. It is passed, or null, to ResolveItemList, and when present it is added to
        // this document's object by reference, which is then marked dirty.
        if (pageNode.ContainsKey2(StringResolver.Decode(-75575491)))
        {
            AnnotationObject sourceCatalog = (page as PageElement).GetHost().apoe();
            PropertyBag3 source = null;
            if (sourceCatalog.ContainsKey2(StringResolver.Decode(-75619215)))
            {
                if (sourceCatalog.GetValue(StringResolver.Decode(-75619215)) as ValueReference != null)
                {
                    source = DocumentWriter2.UnwrapIndirect(sourceCatalog.GetValue(StringResolver.Decode(-75619215))) as PropertyBag3;
                }
                else
                {
                    source = sourceCatalog.GetValue(StringResolver.Decode(-75619215)) as PropertyBag3;
                }
            }

            page.ResolveItemList(source);
            if (source != null)
            {
                AnnotationObject catalog = document.apoe();
                catalog.GetEntries()[(PdfName)StringResolver.Decode(-75619215)] = new ValueReference(source);
                catalog.MarkDirty();
            }
        }

        // Pages carrying this entry have ResolveRootNode run before they are linked in.
        if (pageNode.ContainsKey2(StringResolver.Decode(-75567425)))
        {
            page.ResolveRootNode();
        }

        // Linking and the count update come only after the node's entries are settled. The cache
        // entry then makes a second insert of the same page throw.
        GetKids(parent).Insert(position, new ValueReference(pageNode));
        UpdateDepths(parent);
        GetPageCache()[pageNode] = page;
    }

    // Gets or creates a page object from specified page node.
    internal DocumentCanvas GetOrCreateItem(PropertyBag3 node)
    {
        // A missing or null cache entry is replaced by a new PageElement over the node, so each
        // node maps to one page object until Release clears the cache.
        Dictionary<PropertyBag3, DocumentCanvas> cache = GetPageCache();
        DocumentCanvas page = null;
        if (cache.ContainsKey(node))
        {
            page = cache[node];
        }

        if (page == null)
        {
            page = new PageElement(document, writer, node);
            cache[node] = page;
        }

        return page;
    }

    // Increments the Count key for the node and its ancestors (used when we add objects)
    internal void UpdateDepths(PropertyBag3 node)
    {
        // Adds one at every level up to the root, where a missing count becomes 1. The walk stops
        // at the first node whose upward link does not unwrap to a PropertyBag3.
        while (node != null)
        {
            int count = GetPageCount(node) + 1;
            node.SetInt(StringResolver.Decode(-75619106), count);
            node = DocumentWriter2.UnwrapIndirect(node.GetValue(StringResolver.Decode(-75609455))) as PropertyBag3;
        }
    }

    /// <summary>
    /// Returns the index of the specified page, or -1 if it is not in the collection.
    /// </summary>
    public int IndexOf(DocumentCanvas page)
    {
        // A null page throws before any page is loaded.
        if (page == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75571195));
        }

        int result = -1;
        // Each page is loaded in turn and compared by reference, so the cost grows with the page
        // index. A page object that was not handed out by this collection is not found, even if it
        // wraps the same node.
        for (int i = 0, count = GetRootDepth(); i < count; i++)
        {
            if ((object)LoadPage(i) == (object)page)
            {
                result = i;
                break;
            }
        }

        return result;
    }

    /// <summary>
    /// IndexByNode is built on the first call that finds it empty, then answered by node lookup.
    /// Pages added after it is built are missing from it and return -1.
    /// </summary>
    internal int IndexOfNode(DocumentCanvas page)
    {
        if (page == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75571184));
        }

        int result = -1;
        if (IndexByNode.Count == 0)
        {
            BuildIndex(page);
        }

        if (IndexByNode.ContainsKey(page.GetDocumentNode()))
        {
            result = IndexByNode[page.GetDocumentNode()];
        }

        return result;
    }

    /// <summary>
    /// The root is taken from the writer's trailer when there is one, else from the page's host or
    /// root content. An empty PropertyBag3 remains when none applies, and then nothing is numbered.
    /// </summary>
    private void BuildIndex(DocumentCanvas page)
    {
        PropertyBag3 root = new PropertyBag3();
        if (writer != null && writer.GetTrailer() != null)
        {
            root = DocumentWriter2.UnwrapIndirect(writer.GetTrailer().GetValue(StringResolver.Decode(-75619008))) as PropertyBag3;
        }
        else if (page is PageElement)
        {
            root = DocumentWriter2.UnwrapIndirect((page as PageElement).GetHost().apoe().GetValue(StringResolver.Decode(-75619008))) as PropertyBag3;
        }
        else if (page is PdfPage4)
        {
            root = DocumentWriter2.UnwrapIndirect((page as PdfPage4).GetRootContent().apoe().GetValue(StringResolver.Decode(-75619008))) as PropertyBag3;
        }

        // Numbering runs depth-first in kids order, so the numbers follow document page order.
        IndexPagesNode(root);
    }

    /// <summary>
    /// A node with no kids array contributes nothing.
    /// </summary>
    private void IndexPagesNode(PropertyBag3 node)
    {
        ObjectArray2 kids = DocumentWriter2.UnwrapIndirect(node.GetValue(StringResolver.Decode(-75619268))) as ObjectArray2;
        if (kids == null)
        {
            return;
        }

        for (int i = 0; i < kids.GetCount(); i++)
        {
            IndexEntry(DocumentWriter2.UnwrapIndirect(kids[i]) as PropertyBag3);
        }
    }

    /// <summary>
    /// Nodes of the first compared type get the next number, starting at 0 because lastPageNumber
    /// begins at -1. Nodes of the second type are descended into, and null nodes or other types are
    /// skipped. A node already numbered makes Dictionary.Add throw.
    /// </summary>
    private void IndexEntry(PropertyBag3 node)
    {
        if (node != null && node.ContainsKey2(StringResolver.Decode(-75527449)))
        {
            string type = (DocumentWriter2.UnwrapIndirect(node.GetValue(StringResolver.Decode(-75527449))) as PdfName).GetName();
            if (type == StringResolver.Decode(-75619295))
            {
                lastPageNumber = lastPageNumber + 1;
                IndexByNode.Add(node, lastPageNumber);
                return;
            }

            if (type == StringResolver.Decode(-75619008))
            {
                IndexPagesNode(node);
            }
        }
    }

    /// <summary>
    /// FindParentCached gives the node holding the index and the slot in its kids. The kid there is
    /// returned unless it matches the compared intermediate type; then the next kid is resolved and
    /// its first child taken. When that next kid has an empty kids array, the loop moves to the kid
    /// after it.
    /// </summary>
    private DocumentCanvas LoadPage(int index)
    {
        int position;
        PropertyBag3 node = FindParentCached(index, out position, true, true);
        ObjectArray2 kids = GetKids(node);
        int next = position;
        int childIndex = 0;
        while (true)
        {
            node = writer.WriteObject(kids[position]) as PropertyBag3;
            string type = null;
            PdfName typeName = node.GetValue(StringResolver.Decode(-75527449)) as PdfName;
            if (typeName != null)
            {
                type = typeName.GetName();
            }

            if (type != StringResolver.Decode(-75619008))
            {
                break;
            }

            next++;
            node = writer.WriteObject(kids[next]) as PropertyBag3;
            ObjectArray2 children = GetKids(node);
            if (children != null)
            {
                if (children.GetCount() <= 0)
                {
                    continue;
                }

                node = writer.WriteObject(children[childIndex]) as PropertyBag3;
                childIndex++;
            }

            break;
        }

        return GetOrCreateItem(node);
    }

    /// <summary>
    /// A missing count also reads as 0, which is why callers check the type as well.
    /// </summary>
    private bool IsLeaf(PropertyBag3 node)
    {
        return GetPageCount(node) == 0;
    }

    /// <summary>
    /// The entry is resolved through the writer, so a direct array and a reference to one both give
    /// the array; anything that does not resolve to ObjectArray2 gives null.
    /// </summary>
    private ObjectArray2 GetKids(PropertyBag3 node)
    {
        PdfObject2 kids = node.GetValue(StringResolver.Decode(-75619268));
        return writer.WriteObject(kids) as ObjectArray2;
    }

    /// <summary>
    /// A missing count, or one that does not resolve to NumericValue, gives 0.
    /// </summary>
    private int GetPageCount(PropertyBag3 node)
    {
        PdfObject2 value = node.GetValue(StringResolver.Decode(-75619106));
        NumericValue count = writer.WriteObject(value) as NumericValue;
        if (count == null)
        {
            return 0;
        }

        return count.IntValue();
    }

    /// <summary>
    /// Walks down from the root, returning the node whose kids hold the page and, through position,
    /// its slot there. With existing set to false, index 0 gives the front of the root, and an
    /// index at or past the page count gives the end of the root's kids.
    /// </summary>
    private PropertyBag3 FindParent(int index, out int position, bool existing)
    {
        if (index < 0)
        {
            throw new ArgumentOutOfRangeException(StringResolver.Decode(-75571153), StringResolver.Decode(-75571142));
        }

        int offset = 0;
        PdfObject2 rootReference = document.apoe().GetValue(StringResolver.Decode(-75619008));
        PropertyBag3 node = writer.WriteObject(rootReference) as PropertyBag3;
        position = GetPageCount(node);
        if (index == 0 && !existing)
        {
            position = 0;
        }
        else if (index < GetRootDepth())
        {
            // Before the search, kids of the root whose own kids array is empty are removed from
            // the root's kids, which edits the document.
            ObjectArray2 kids = GetKids(node);
            for (int k = 0; k < kids.GetCount(); k++)
            {
                ValueReference kid = kids.GetChildren()[k] as ValueReference;
                if (kid == null)
                {
                    continue;
                }

                foreach (KeyValuePair<PdfName, PdfObject2> entry in (kid.GetValue() as PropertyBag3).GetEntries())
                {
                    if (entry.Key.GetName() == StringResolver.Decode(-75619268))
                    {
                        ObjectArray2 entryKids = null;
                        if (entry.Value is ValueReference)
                        {
                            entryKids = (entry.Value as ValueReference).GetValue() as ObjectArray2;
                        }
                        else
                        {
                            entryKids = entry.Value as ObjectArray2;
                        }

                        if (entryKids != null && entryKids.GetChildren().Count == 0)
                        {
                            kids.RemoveAt(k);
                            k--;
                        }
                    }
                }
            }

            // A page kid matches when offset + i equals index. A node is entered when index is
            // below offset + its count + i; otherwise offset grows by count - 1. Example: root
            // kids [A with 3 pages, p, q] and index 4: A is skipped leaving offset 2, p gives 3, q
            // gives 4, so position is 2 under the root.
            for (int i = 0, count = kids.GetCount(); i < count; i++)
            {
                PropertyBag3 child = writer.WriteObject(kids[i]) as PropertyBag3;
                string type = (child.GetValue(StringResolver.Decode(-75527449)) as PdfName).GetName();
                if (IsLeaf(child) && type != StringResolver.Decode(-75619008))
                {
                    if (offset + i != index)
                    {
                        continue;
                    }

                    position = i;
                    break;
                }

                int childCount = GetPageCount(child);
                if (index < offset + childCount + i)
                {
                    offset += i;
                    node = child;
                    kids = GetKids(node);
                    i = -1;
                    count = kids.GetCount();
                }
                else
                {
                    offset += childCount - 1;
                }
            }
        }
        else
        {
            position = GetKids(node).GetCount();
        }

        return node;
    }

    /// <summary>
    /// Runs the same search as FindParent, but keeps the root node, its count and its filtered kids
    /// between calls, reusing them while the writer object and the root's kids array are the same
    /// ones; a different writer forces a fresh read. With useCache false it simply calls FindParent.
    /// </summary>
    private PropertyBag3 FindParentCached(int index, out int position, bool existing, bool useCache)
    {
        if (index < 0)
        {
            throw new ArgumentOutOfRangeException(StringResolver.Decode(-75570718), StringResolver.Decode(-75571142));
        }

        if (!useCache)
        {
            return FindParent(index, out position, existing);
        }

        if (pagesReference == null)
        {
            pagesReference = document.apoe().GetValue(StringResolver.Decode(-75619008));
        }

        PropertyBag3 node = null;
        bool refreshed = false;
        if (cachedPagesNode == null)
        {
            cachedPagesNode = writer.WriteObject(pagesReference) as PropertyBag3;
            node = cachedPagesNode;
            cachedPagesCount = GetPageCount(node);
            cachedWriter = writer;
            refreshed = true;
        }
        else if ((object)cachedWriter == (object)writer)
        {
            node = cachedPagesNode;
        }
        else
        {
            cachedPagesNode = writer.WriteObject(pagesReference) as PropertyBag3;
            node = cachedPagesNode;
            cachedPagesCount = GetPageCount(node);
            cachedWriter = writer;
            refreshed = true;
        }

        int offset = 0;
        // position starts at the cached count when that is positive, else at the count read now.
        // It keeps that value only when the search reports no slot.
        if (cachedPagesCount > 0)
        {
            position = cachedPagesCount;
        }
        else
        {
            position = GetPageCount(node);
        }

        if (index == 0 && !existing)
        {
            position = 0;
        }
        else if (index < GetRootDepth())
        {
            ObjectArray2 kids = null;
            if (cachedKids == null || refreshed || (object)cachedKids != (object)GetKids(node))
            {
                cachedKids = GetKids(node);
                kids = cachedKids;
                for (int k = 0; k < kids.GetCount(); k++)
                {
                    ValueReference kid = kids.GetChildren()[k] as ValueReference;
                    if (kid != null)
                    {
                        foreach (KeyValuePair<PdfName, PdfObject2> entry in (kid.GetValue() as PropertyBag3).GetEntries())
                        {
                            if (entry.Key.GetName() == StringResolver.Decode(-75619268))
                            {
                                ObjectArray2 entryKids = null;
                                if (entry.Value is ValueReference)
                                {
                                    entryKids = (entry.Value as ValueReference).GetValue() as ObjectArray2;
                                }
                                else
                                {
                                    entryKids = entry.Value as ObjectArray2;
                                }

                                if (entryKids != null && entryKids.GetChildren().Count == 0)
                                {
                                    kids.RemoveAt(k);
                                    k--;
                                }
                            }
                        }
                    }
                }
            }
            else
            {
                kids = cachedKids;
            }

            // For a request after the previous one, the search may start at startKidIndex, the
            // root kid of the last match. This start is used only when the root's kids equal the
            // page count; in that flat tree offset + i is just i, so skipping earlier kids still
            // matches. A miss falls back to a search from 0.
            int start = 0;
            if (previousIndex == index - 1 || previousIndex < index)
            {
                if (startKidIndex < kids.GetCount())
                {
                    start = startKidIndex;
                }
            }

            bool found = false;
            PropertyBag3 parent = null;
            int parentPosition = 0;
            if (kids.GetCount() == GetRootDepth())
            {
                SearchKids(start, kids, offset, index, out parent, out parentPosition, out found);
                if (!found)
                {
                    SearchKids(0, kids, offset, index, out parent, out parentPosition, out found);
                }
            }
            else
            {
                SearchKids(0, kids, offset, index, out parent, out parentPosition, out found);
            }

            // A null parent means the match was a direct root kid, so the root node is returned. A
            // position of -1 keeps the default from above.
            if (parent != null)
            {
                node = parent;
            }

            if (parentPosition != -1)
            {
                position = parentPosition;
            }
        }
        else
        {
            position = GetKids(node).GetCount();
        }

        previousIndex = index;
        return node;
    }

    /// <summary>
    /// Runs the same descent as FindParent's loop, reporting the parent (null for a direct root
    /// kid), the slot and found through out parameters; with no match, position is -1.
    /// startKidIndex records the kid where it matched or descended, and after a descent a match
    /// leaves it at the last descent's index.
    /// </summary>
    private void SearchKids(int start, ObjectArray2 kids, int offset, int index, out PropertyBag3 parent, out int position, out bool found)
    {
        found = false;
        parent = null;
        position = -1;
        bool descended = false;
        for (int i = start, count = kids.GetCount(); i < count; i++)
        {
            PropertyBag3 child = writer.WriteObject(kids[i]) as PropertyBag3;
            string type = null;
            PdfName typeName = child.GetValue(StringResolver.Decode(-75527449)) as PdfName;
            if (typeName != null)
            {
                type = typeName.GetName();
            }

            if (IsLeaf(child) && type != StringResolver.Decode(-75619008))
            {
                if (offset + i == index)
                {
                    position = i;
                    found = true;
                    if (descended)
                    {
                        break;
                    }

                    startKidIndex = i;
                    return;
                }
            }
            else
            {
                int childCount = GetPageCount(child);
                if (index < offset + childCount + i)
                {
                    descended = true;
                    startKidIndex = i;
                    offset += i;
                    parent = child;
                    kids = GetKids(parent);
                    i = -1;
                    count = kids.GetCount();
                }
                else
                {
                    offset += childCount - 1;
                }
            }
        }
    }

    // Releases pdf objects so GC can work on unmanaged objects.
    internal void Release(bool releaseWriter)
    {
        // When pages were cached, the root node is emptied through Clear5 and the cache is
        // cleared. With releaseWriter, the writer is released while isSharedContext is true for
        // that call. The document and writer are dropped in every case, so nothing can be resolved
        // afterwards.
        if (pageCache != null && pageCache.Count > 0)
        {
            PdfObject2 rootReference = document.apoe().GetValue(StringResolver.Decode(-75619008));
            (writer.WriteObject(rootReference) as PropertyBag3).Clear5();
            pageCache.Clear();
        }

        if (releaseWriter && writer != null)
        {
            writer.isSharedContext = true;
            writer.Release(true);
            writer.isSharedContext = false;
        }

        writer = null;
        document = null;
        pdfDocument = null;
    }

    /// <summary>
    /// Returns an enumerator that allows iterating the pages in document.
    /// </summary>
    public IEnumerator GetEnumerator()
    {
        // Iteration is handed to NodeEnumerator over this collection.
        return new NodeEnumerator(this);
    }
}
