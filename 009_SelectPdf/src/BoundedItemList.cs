/*
 * Keeps ViewportMapper items in insertion order together with a rectangle and a boolean flag.
 * Items go into an untyped ArrayList through AddItem and come back out as a typed array from
 * ToArray.
 */
using System;
using System.Collections;
using System.Drawing;
using sysColl = System.Collections;


internal sealed class BoundedItemList
{
    private sysColl.ArrayList items = new sysColl.ArrayList();
    private bool flag;
    /// <summary>
    /// This Empty initializer is always overwritten, because the only constructor assigns bounds.
    /// </summary>
    private System.Drawing.RectangleF bounds = System.Drawing.RectangleF.Empty;
    public BoundedItemList(System.Drawing.RectangleF bounds)
    { this.bounds = bounds;
    }
    public void AddItem(ViewportMapper wb)
    { this.items.Add(wb);
    }
    public System.Drawing.RectangleF GetBounds() { return this.bounds; }
    public void SetBounds(System.Drawing.RectangleF v) { this.bounds = v; }
        /// <summary>
        /// Each call allocates a new array, so changing the array leaves the list unaffected. The
        /// copy cannot fail on type, because AddItem only admits ViewportMapper values.
        /// </summary>
        public ViewportMapper[] ToArray()
        { var nodeArrList = new ViewportMapper[items.Count];
            items.CopyTo(nodeArrList);
            return nodeArrList;
    }
    public int GetCount()
    { return this.items.Count; }
    public bool GetFlag() { return this.flag; }
    public void SetFlag(bool v) { this.flag = v; }
}
