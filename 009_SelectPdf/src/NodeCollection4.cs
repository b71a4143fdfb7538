/*
 * Presents a document's tree of tables as a flat list addressed by index. In that tree, branch
 * tables carry a count of the leaves beneath them and leaves carry no count. The constructor
 * resolves the root table from the owner's trailer, puts an ItemSet in its place, reads the total
 * and loads every leaf through GetPage, which walks the tree with FindNode and caches the result
 * by index. FindNode also records the branches it descended through in lastPath, and Remove and
 * SetItem read that path straight away to change each ancestor's count by one. Every changed
 * array, count or table is passed to the writer's AppendToContent.
 */
using System;
using System.Collections;

internal sealed class NodeCollection4 : ElementCollection3
{
    /// <summary>
    /// Total leaf count. FindNode stops walking once its running position reaches this value, so it
    /// must be set before any lookup.
    /// </summary>
    private int pageCount;
    private PdfWriter writer;
    private NamedObjectTable rootTable;
    /// <summary>
    /// Root-first chain of tables entered by the latest FindNode call. Any later FindNode call,
    /// including one made by GetPage, replaces it.
    /// </summary>
    private ArrayList lastPath;
    /// <summary>
    /// Ensures the one-time write and relinking in GetRootLayer happen only on the first call.
    /// </summary>
    private bool rootAttached;
    private bool modified;
    /// <summary>
    /// Maps a list index to its resolved entry. It is cleared on every insert or removal because
    /// the positions after the change shift.
    /// </summary>
    private Hashtable pageCache = new Hashtable();

    public NodeCollection4(Document2 pdfPage, PdfWriter pdfDoc) : base(pdfPage)
    {
        if (pdfDoc == null)
            throw new Exception(StringResolver.Decode(-75901179));

        this.writer = pdfDoc;

        PdfObject currentRefInPage = pdfPage.GetTrailer().GetItem(StringResolver.Decode(-75619008));
        rootTable = pdfDoc.WriteObject(currentRefInPage) as NamedObjectTable;
        this.abtt = new ItemSet(this.rootTable, this, this.Owner().GetTrailer());
        // When the trailer holds a reference, the ItemSet takes over the old root's object id and
        // a new reference to it is stored. Otherwise the ItemSet is stored inline.
        if (currentRefInPage is WrappedSource)
        {
            this.writer.CopyObjectId(this.rootTable, this.abtt);
            WrappedSource newRef = new WrappedSource(this.abtt);
            pdfPage.GetTrailer()[StringResolver.Decode(-75619008)] = newRef;
        }
        else
        {
            pdfPage.GetTrailer()[StringResolver.Decode(-75619008)] = (PdfObject) this.abtt;
        }
        
        // The count must be read before any GetPage call, because FindNode's range check compares
        // against pageCount.
        this.pageCount = this.ReadCount();
        for (int i = 0; i < this.pageCount; i++)
            this.InnerList.Add(this.GetPage(i));
        
    }

    internal override ItemSet GetRootLayer()
    {
        // Writes the ItemSet itself when the trailer refers to it, or the trailer that embeds it
        // otherwise. It then points each entry's link entry at the ItemSet.
        if (!this.rootAttached)
        {
            if (this.Owner().GetTrailer().GetItem(StringResolver.Decode(-75619008)) as WrappedSource != null)
                this.writer.AppendToContent(this.abtt);
            else
                this.writer.AppendToContent(this.Owner().GetTrailer());
            this.rootAttached = true;
            IItemEnumerator rows = this.GetEnumerator();
            try
            {
                while (rows.MoveNext())
                {
                    DocumentPage row = (DocumentPage)rows.CurrentItem();
                    if (row == null)
                        continue;

                    ((NamedObjectTable)row)[StringResolver.Decode(-75609455)] = new WrappedSource(abtt);
                }
            }
            finally
            {
                // The enumerator is disposed only when it implements IDisposable.
                IDisposable disposable = rows as IDisposable;
                if (disposable != null)
                    disposable.Dispose();
            }
        }

        return abtt;
    }

    public bool GetModified()
    {
        return this.modified;
    }

    public void SetModified(bool modified)
    {
        this.modified = modified;
    }
   
    public PdfWriter GetStore()
    {
        return this.writer;
    }

    protected override void InitializeRootLayer()
    {
    }

    /// <summary>
    /// PdfPage5 leaves are unlinked from the tree here; any other kind goes to the base removal.
    /// </summary>
    public override void Remove(PdfPage2 cell)
    {
        PdfPage5 row = cell as PdfPage5;
        if (row != null)
        {
            PdfObject rowRef;
            NamedObjectTable rowDict;
            PdfArray cellsArray = GetSiblings(row, out rowRef, out rowDict);

            // FindNode is called only to fill lastPath with the root and each branch above this
            // entry; its return value is ignored.
            FindNode(this.FindIndex(cell));
            ArrayList nest = this.lastPath;

            if (cellsArray == null)
                return;

            ((NamedObjectTable) (cell as DocumentPage))[StringResolver.Decode(-75609455)] = row.GetItem(StringResolver.Decode(-75609455));
            cellsArray.RemoveItem(new WrappedSource(row));
            // rowRef now holds the unresolved array entry of the containing table. If it is a
            // reference, the array is its own object and is written; otherwise the table that
            // embeds it is written.
            if (rowRef is WrappedSource)
                this.writer.AppendToContent(cellsArray);
            else
                this.writer.AppendToContent(rowDict);

            // Each ancestor loses one. For example, removing a leaf under root (count 5) and a
            // branch (count 3) leaves 4 and 2. A count stored by reference is written alone;
            // otherwise its table is written.
            foreach (NamedObjectTable aRow in nest)
            {
                rowRef = aRow.GetItem(StringResolver.Decode(-75619106));
                FixedValue rowContainer = this.writer.WriteObject(rowRef) as FixedValue;

                rowContainer.Value(rowContainer.Value() - 1);
                if(rowRef is WrappedSource)
                    this.writer.AppendToContent(rowContainer);
                else
                    this.writer.AppendToContent(aRow);
            }

            this.pageCount--;
            this.pageCache.Clear();
            this.InnerList.Remove(cell);
            return;
        }
        base.Remove(cell);
    }

    /// <summary>
    /// This does not replace: the new entry is inserted into the containing array just ahead of the
    /// one at index, gets the same link entry, and every ancestor's count rises by one. The old
    /// entry therefore moves to index + 1. Entries other than PdfPage5 go to the base method.
    /// </summary>
    public override void SetItem(int index, PdfPage2 cell)
    {
        PdfPage5 currentCell = this[index] as PdfPage5;
        WrappedSource cellRef = new WrappedSource(currentCell);

        if (currentCell != null)
        {
            PdfObject rowRef;
            PdfArray cellsArray = GetSiblings(currentCell, out rowRef, out NamedObjectTable rowDict);

            this.FindNode(index);
            ArrayList nest = this.lastPath;

            if (cellsArray == null)
                return;

            ((NamedObjectTable)(cell as DocumentPage))[StringResolver.Decode(-75609455)] = currentCell.GetItem(StringResolver.Decode(-75609455));
            int indexOf = cellsArray.IndexOfItem(cellRef);
            cellsArray.InsertItem(indexOf, new WrappedSource(cell as PdfObject));
            if (rowRef is WrappedSource)
                this.writer.AppendToContent(cellsArray);
            else
                this.writer.AppendToContent(rowDict);

            foreach (NamedObjectTable row in nest)
            {
                rowRef = row.GetItem(StringResolver.Decode(-75619106));
                FixedValue rowContainer = this.writer.WriteObject(rowRef) as FixedValue;

                rowContainer.Value(rowContainer.Value() + 1);
                if (rowRef is WrappedSource)
                    this.writer.AppendToContent(rowContainer);
                else
                    this.writer.AppendToContent(row);
            }

            this.pageCount++;
            this.pageCache.Clear();
            return;
        }
        base.SetItem(index, cell);
    }

    private int ReadCount()
    {
        PdfObject rowsRef = rootTable.GetItem(StringResolver.Decode(-75619106));
        return (int)(this.writer.WriteObject(rowsRef) as FixedValue).Value();
    }

    /// <summary>
    /// On a cache miss, the entry is located by walking the tree and is then attached to the owning
    /// document before it is cached.
    /// </summary>
    private PdfPage2 GetPage(int index)
    {
        PdfPage2 row;
        if ((row = this.pageCache[index] as PdfPage2) == null)
        {
            DocumentPage cell = this.FindNode(index) as DocumentPage;
            row = cell;
            cell.SetDocument(this.Owner());
            this.pageCache[index] = row;
        }
        return row;
    }

    private void SetCachedPage(int index, PdfPage2 cell)
    {
        this.pageCache[index] = cell;
    }

    /// <summary>
    /// Scans by reference through the indexer, so the cost grows with the entry's position.
    /// </summary>
    private int FindIndex(PdfPage2 cell)
    {
        int pos = 0;
        while (this[pos] != cell)
            pos++;
        
        return pos;
    }

    private bool IsOutOfRange(int index)
    {
        return(index < 0 || index >= this.pageCount);
    }

    /// <summary>
    /// Depth-first walk that counts leaves until it reaches index. For example, take root children
    /// [A leaf, B branch of 3, C leaf]. For index 2, A gives count 1; 1 + 3 &gt; 2, so the walk
    /// enters B, whose leaves sit at 1 and 2. For index 4, B is skipped because 1 + 3 is not
    /// greater than 4, count becomes 4, and C matches.
    /// </summary>
    private NamedObjectTable FindNode(int index)
    {
        System.Collections.ArrayList nest = new ArrayList();
        nest.Add(this.rootTable);
        if (index < 0)
            throw new Exception(StringResolver.Decode(-75893046));

        int pos, count = 0;
        PdfObject currentRef;
        System.Collections.Stack stack = new System.Collections.Stack();
        NamedObjectTable cell = null;
        currentRef = rootTable.GetItem(StringResolver.Decode(-75619268));
        PdfArray firstHolder = this.writer.WriteObject(currentRef) as PdfArray;
        currentRef = rootTable.GetItem(StringResolver.Decode(-75623370));
        PdfArray lastHolder = this.writer.WriteObject(currentRef) as PdfArray;
        TraversalFrame info = new TraversalFrame(firstHolder, lastHolder, 0);
        bool found = false;
        while (!found && !this.IsOutOfRange(count))
        {
            while (info.Index < info.Start.Count)
            {
                currentRef = info.Start[info.Index];
                cell = this.writer.WriteObject(currentRef) as NamedObjectTable;
                currentRef = cell.GetItem(StringResolver.Decode(-75619106));

                // A table with no count entry is a leaf and fills exactly one position.
                if (currentRef == null)
                {
                    if (index == count)
                    {
                        found = true;
                        break;
                    }
                    count++;
                }
                else
                {
                    this.modified = true;
                    pos = (int)(this.writer.WriteObject(currentRef) as FixedValue).Value();
                    // The target lies inside this branch only if the leaves before it plus the
                    // branch's own count pass index; otherwise the whole subtree is skipped with
                    // count += pos.
                    if (count + pos > index)
                    {
                        nest.Add(cell);
                        // The index is advanced before the push. TraversalFrame is a struct, so
                        // the stored copy resumes at the sibling after this branch.
                        info.Index++;
                        stack.Push(info);

                        firstHolder = this.writer.WriteObject(cell.GetItem(StringResolver.Decode(-75619268))) as PdfArray;
                        lastHolder = this.writer.WriteObject(cell.GetItem(StringResolver.Decode(-75623370))) as PdfArray;
                        // A branch without its own second array inherits the parent frame's one.
                        if (lastHolder == null)
                            lastHolder = info.End;

                        info = new TraversalFrame(firstHolder, lastHolder, 0);
                        break;
                    }
                    else
                        count += pos;
                }
                info.Index++;
            }

            // Once an array is exhausted, the walk returns to the parent frame.
            if (info.Start.Count <= info.Index)
                info = (TraversalFrame)stack.Pop();
        }
        this.lastPath = nest;
        return cell;
    }

    /// <summary>
    /// Follows the entry's link entry to its containing table and returns that table's child array.
    /// It returns null when the link does not resolve to a table. rowRef comes back as the
    /// unresolved array entry.
    /// </summary>
    private PdfArray GetSiblings(PdfPage2 cell, out PdfObject rowRef, out NamedObjectTable row)
    {
        NamedObjectTable rowDict;
        NamedObjectTable cellRef = cell as NamedObjectTable;
        rowRef = cellRef.GetItem(StringResolver.Decode(-75609455));
        rowRef = this.writer.WriteObject(rowRef);
        PdfArray cellsArray = null;

        rowDict = rowRef as NamedObjectTable;

        if (rowDict != null)
        {
            rowRef = rowDict.GetItem(StringResolver.Decode(-75619268));
            cellsArray = this.writer.WriteObject(rowRef) as PdfArray;
        }

        row = rowDict;

        return cellsArray;
    }

    /// <summary>
    /// One level of the FindNode walk: the array being scanned, an array inherited downward, and
    /// the next position to visit.
    /// </summary>
    private struct TraversalFrame
    {
        public PdfArray Start;
        public PdfArray End;
        public int Index;

        public TraversalFrame(PdfArray start, PdfArray end, int index)
        {
            this.Start = start;
            this.End = end;
            this.Index = index;
        }
    }
}
