/*
 * Groups anchored shapes into one page element that can be drawn once, or once per data row.
 * Children live in a collection created on first use. Update resizes them, Draw moves and paints
 * each one on the output page's graphics, and the AddMaxSizeRectangle overloads grow the recorded
 * extent to cover placed content. When a child has a name, Draw rewinds the data cursor to the
 * starting row before painting. Content changes are reported through ContentChanged, and Dispose
 * releases the children.
 */
using System;
using System.Collections;
using System.Data;
using System.Diagnostics;
using System.Drawing;
using System.Text;
using System.Threading;

internal sealed class ItemGroup : DataBoundElement, BackingItemList, ITextEnumerator, IEnumerator, IDisposable, IEnumerable
{
        /// <summary>
        /// Size of the whole group; AddMaxSizeRectangle only grows it, and Update replaces it.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private SizeF extent;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private IReadOnlyItemCollection children;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private IGraphicsContext graphics;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private PdfPage2 page;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private CollectionHandler contentChanged;

        /// <summary>
        /// Null when the group has no children, otherwise the most recently added one.
        /// </summary>
        public CollectionItem LastChild
        {
                get
                {
                        if (GetChildren().Count <= 0)
                        {
                                return null;
                        }
                        return GetChildren()[GetChildren().Count - 1];
                }
        }

        public IGraphicsContext Graphics
        {
                get
                {
                        // Created on first use and reused afterwards; Dispose drops the reference,
                        // so a later read builds a new one.
                        if (graphics == null)
                        {
                                graphics = new DrawingSurface(GetDocument(), this);
                        }
                        return graphics;
                }
        }

        public SizeF GetExtent()
        {
                return extent;
        }

        public void SetExtent(SizeF value)
        {
                if (extent != value)
                {
                        extent = value;
                }
        }

        public IReadOnlyItemCollection GetChildren()
        {
                // Creating the collection on first access means Count and indexing never see null,
                // even before any child is added.
                if (children == null)
                {
                        children = new ItemCollection7(this);
                }
                return children;
        }

        protected internal ItemCollection7 GetChildGroup()
        {
                return GetChildren() as ItemCollection7;
        }

        private Encoding GetEncoding()
        {
                return Encoding.ASCII;
        }

        public event CollectionHandler ContentChanged
        {
                add
                {
                        // Lock-free subscribe: the combined delegate is stored only if no other
                        // thread changed the field since it was read; otherwise the loop retries
                        // with the newer value.
                        CollectionHandler handler = contentChanged;
                        CollectionHandler previous;
                        do
                        {
                                previous = handler;
                                CollectionHandler combined = (CollectionHandler)Delegate.Combine(previous, value);
                                handler = Interlocked.CompareExchange(ref contentChanged, combined, previous);
                        }
                        while ((object)handler != previous);
                }
                remove
                {
                        // Uses the same compare-and-swap retry as add, so concurrent removals are
                        // not lost.
                        CollectionHandler handler = contentChanged;
                        CollectionHandler previous;
                        do
                        {
                                previous = handler;
                                CollectionHandler remaining = (CollectionHandler)Delegate.Remove(previous, value);
                                handler = Interlocked.CompareExchange(ref contentChanged, remaining, previous);
                        }
                        while ((object)handler != previous);
                }
        }

        public override void Dispose()
        {
                // Runs only once; later calls do nothing.
                if (!IsDisposed())
                {
                        base.Dispose();
                        if (graphics != null)
                        {
                                graphics = null;
                        }
                        if (page != null)
                        {
                                page = null;
                        }
                        if (children != null)
                        {
                                // Children are disposed in order and the collection is dropped, so
                                // a later GetChildren starts a fresh, empty collection.
                                for (int i = 0, count = children.Count; i < count; i++)
                                {
                                        children[i].Dispose();
                                }
                                children = null;
                        }
                }
        }

        public void Update(SizeF maxSize)
        {
                // Each child is resized against the old extent before that extent is replaced;
                // swapping the order would pass the new size twice.
                for (int i = 0, count = GetChildren().Count; i < count; i++)
                {
                        (GetChildren()[i] as AnchoredShape).Resize(maxSize, GetExtent());
                }
                SetExtent(maxSize);
        }

        public EnumeratorBase GetEnumerator()
        {
                return new ItemEnumerator2(GetChildren());
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
                return GetEnumerator();
        }

        public override SizeF Draw(PointF endOffset, PdfPage2 outputPage)
        {
                // Draws every row: starts at row 0 and repeats once per row counted by CountRows.
                return Draw(endOffset, outputPage, 0, CountRows());
        }

        public override SizeF Draw(PointF endOffset, PdfPage2 outputPage, int startPos, int noPages)
        {
                if (outputPage == null)
                {
                        throw new Exception("");
                }
                // The page is remembered so Dispose can release it.
                page = outputPage;
                // noPages is a repeat count; each pass paints every child at the same offset.
                for (int num = 0; num < noPages; num++)
                {
                        for (int i = 0, count = GetChildren().Count; i < count; i++)
                        {
                                AnchoredShape shape = GetChildren()[i] as AnchoredShape;
                                // The named-child test is repeated for every child in every pass.
                                // When it is true, the data cursor is rewound and stepped forward
                                // until it reaches startPos; running out of rows first throws.
                                if (CheckSomethingToVisualize())
                                {
                                        Reset();
                                        while (GetCurrentIndex() != startPos)
                                        {
                                                if (!MoveNext())
                                                {
                                                        throw new Exception("");
                                                }
                                        }
                                }
                                shape.Move(endOffset);
                                shape.Invoke(outputPage.GetGraphics());
                        }
                }
                // Returns the stored extent, not a size measured from what was painted.
                return GetExtent();
        }

        protected internal void OnContentChanged(ChangeArgs args)
        {
                RaiseContentChanged(args);
        }

        private void RaiseContentChanged(ChangeArgs args)
        {
                // Handlers receive this group as sender; with no subscribers nothing is called.
                if (contentChanged != null)
                {
                        contentChanged(this, args);
                }
        }

        protected internal int CountRows()
        {
                // With a DataSet source, uses the row count of the table named by GetCurrentName,
                // so 3 rows gives 3 passes in Draw; any other source counts as a single row.
                DataSet dataSet = GetDataSource() as DataSet;
                if (dataSet != null)
                {
                        return dataSet.Tables[GetCurrentName()].Rows.Count;
                }
                return 1;
        }

        protected internal void AddMaxSizeRectangle(RectangleF rect)
        {
                AddMaxSizeRectangle(rect.X, rect.Y, rect.Width, rect.Height);
        }

        protected internal void AddMaxSizeRectangle(PointF position, SizeF size)
        {
                AddMaxSizeRectangle(position.X, position.Y, size.Width, size.Height);
        }

        protected internal void AddMaxSizeRectangle(PointF point, float width, float height)
        {
                AddMaxSizeRectangle(point.X, point.Y, width, height);
        }

        /// <summary>
        /// The first two arguments are the rectangle's position. The extent grows to cover the
        /// rectangle's far edges and never shrinks: an extent of 100x50 with a 40x20 rectangle at
        /// (80, 10) becomes 120x50.
        /// </summary>
        protected internal void AddMaxSizeRectangle(float deltaWidth, float deltaHeight, float width, float height)
        {
                SizeF size = GetExtent();
                float width2 = Math.Max(size.Width, deltaWidth + width);
                extent.Width = width2;
                size = GetExtent();
                extent.Height = Math.Max(size.Height, deltaHeight + height);
        }

        private bool CheckSomethingToVisualize()
        {
                // True as soon as one child reports a name.
                bool result = false;
                for (int i = 0, count = GetChildren().Count; i < count; i++)
                {
                        if ((GetChildren()[i] as AnchoredShape).HasName())
                        {
                                result = true;
                                break;
                        }
                }
                return result;
        }
}
