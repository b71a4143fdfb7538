/*
 * Holds the cells of a layout owner. Each cell added through CreateItem or AddItem is bound to the
 * owner and, if it has no state yet, receives the owner's metrics as InputState; the as cast gives
 * null when the metrics are another type. Enumeration goes through a struct enumerator that reads
 * each cell by index.
 */
using System;
using System.Collections;
using System.Collections.Generic;

internal sealed partial class ItemCollection12 : IEnumerable {
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private LayoutBox owner;

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private List<Cell> items = new List<Cell>();

    internal ItemCollection12(LayoutBox owner) {
        this.owner = owner;
    }

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    [System.Runtime.CompilerServices.IndexerName("Item")]
    public Cell this[int index] {
        get {
            if (index < 0 || index >= Count()) {
                throw new IndexOutOfRangeException();
            }

            return items[index];
        }
    }

    public int Count() {
        return items.Count;
    }

    internal Cell CreateItem() {
        Cell cell = new Cell();
        cell.SetState(owner.GetMetrics() as InputState);
        AddItem(cell);
        return cell;
    }

    /// <summary>
    /// A state that is already set is kept. The same cell can be added twice, since no duplicate
    /// check is made.
    /// </summary>
    internal void AddItem(Cell cell) {
        if (cell.GetState() == null) {
            cell.SetState(owner.GetMetrics() as InputState);
        }

        cell.SetOwner(owner);
        items.Add(cell);
    }

    public int IndexOf(Cell cell) {
        return items.IndexOf(cell);
    }

    public IEnumerator GetEnumerator() {
        return new Enumerator2(this);
    }

    private partial struct Enumerator2 : IEnumerator {
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private ItemCollection12 collection;

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private int position;

        /// <summary>
        /// Starting at -1 means the first MoveNext moves to index 0.
        /// </summary>
        internal Enumerator2(ItemCollection12 collection) {
            if (collection == null) {
                throw new ArgumentNullException(StringResolver.Decode(-75612432));
            }

            this.collection = collection;
            position = -1;
        }

        public object Current {
            get {
                EnsurePosition();
                return collection[position];
            }
        }

        /// <summary>
        /// Count is read on every step, so cells added during enumeration are still visited.
        /// </summary>
        public bool MoveNext() {
            position++;
            return position < collection.Count();
        }

        public void Reset() {
            position = -1;
        }
    }
}
