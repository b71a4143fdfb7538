/*
 * Typed list of ControlLayout rectangles on top of ObjectCollection2's item list. The add, insert,
 * remove and contains methods reject null, while index-based removal passes straight through to
 * the underlying list. A private struct enumerator walks the list by index.
 */
using System;
using System.Diagnostics;
using System.Collections.Generic;
using System.Collections;
using System.Runtime.CompilerServices;

public sealed partial class RectangleList : ObjectCollection2
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    [IndexerName("Item")]
    public ControlLayout this[int index]
    {
        get
        {
            // Because of the 'as' cast, an item of another type in the underlying list reads as
            // null instead of throwing.
            return GetItems()[index] as ControlLayout;
        }
    }

    public int AddRectangle(ControlLayout item)
    {
        if (item == null)
        {
            throw new ArgumentNullException("item");
        }
        GetItems().Add(item);
        // Returns the new item's index, which is always the last position because the add appends.
        return GetItems().Count - 1;
    }

    public ControlLayout CreateRectangle(float x, float y, float width, float height)
    {
        ControlLayout rectangle = new ControlLayout(x, y, width, height);
        // The rectangle is already stored in the list when it is returned, so changes to it show
        // in the collection.
        AddRectangle(rectangle);
        return rectangle;
    }

    public bool ContainsRectangle(ControlLayout item)
    {
        if (item == null)
        {
            throw new ArgumentNullException("item");
        }
        return GetItems().Contains(item);
    }

    public void InsertRectangle(int index, ControlLayout item)
    {
        if (item == null)
        {
            throw new ArgumentNullException("item");
        }
        GetItems().Insert(index, item);
    }

    public void RemoveRectangle(ControlLayout item)
    {
        if (item == null)
        {
            throw new ArgumentNullException("item");
        }
        GetItems().Remove(item);
    }

    public void RemoveRectangleAt(int index)
    {
        GetItems().RemoveAt(index);
    }

    public void ClearRectangles()
    {
        GetItems().Clear();
    }

    public IEnumerator GetRectangleEnumerator()
    {
        // The enumerator is a struct returned as IEnumerator, so it is boxed. Each call starts a
        // fresh walk.
        return new RectangleEnumerator(this);
    }

    private partial struct RectangleEnumerator : IEnumerator
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private RectangleList collection;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private int index;

        internal RectangleEnumerator(RectangleList collection)
        {
            if (collection == null)
            {
                throw new ArgumentNullException("collection");
            }
            this.collection = collection;
            // Starts before the first item, so MoveNext must be called before Current.
            index = -1;
        }

        public object Current
        {
            get
            {
                // akpx runs before every element read. The element comes through the indexer, so
                // it keeps the indexer's 'as' cast behavior.
                akpx();
                return collection[index];
            }
        }

        public bool MoveNext()
        {
            index++;
            // Counts the list on every step, so items added during a walk are reached.
            return index < collection.GetCount();
        }

        public void Reset()
        {
            index = -1;
        }
    }
}
