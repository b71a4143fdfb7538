/*
 * Holds one resource, given either as raw bytes or as a Uri, along with x and y offsets and a list
 * of Entry2 items. LoadData fills the bytes from the Uri.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Drawing.Imaging;
using System.Drawing.Drawing2D;
using System.IO;

internal sealed class Resource
{
    private float offsetX;
    private float offsetY;
    private byte[] data;
    private Uri sourceUri;
    /// <summary>
    /// Both constructors create this list empty, so it is never null.
    /// </summary>
    private IList<Entry2> items;

    protected internal Resource(Uri location)
    {
        this.sourceUri = location;
        this.items = new List<Entry2>();
    }

    protected internal Resource(byte[] data)
    {
        this.data = data;
        this.items = new List<Entry2>();
    }

    public float GetOffsetX() { return offsetX; }

    public void SetOffsetX(float value) { offsetX = value; }

    public float GetOffsetY() { return offsetY; }

    public void SetOffsetY(float value) { offsetY = value; }

    public IList<Entry2> GetItems() { return items; }

    protected internal byte[] GetData() { return data; }

    protected internal Uri GetSourceUri() { return sourceUri; }

    protected internal void AddItem(Entry2 render)
    {
        items.Add(render);
    }

    internal void LoadData()
    {
        Stream str = null;
        try
        {
            // The stream is disposed in finally even when opening or copying fails. In that case
            // data keeps its earlier value, because it is assigned only after the copy completes.
            str = StreamOpener.grv(sourceUri);
            MemoryBuffer ms = new MemoryBuffer();
            StreamCopier.rye(str, ms);
            data = ms.ToArray();
        }
        finally
        {
            if (str != null)
            {
                str.Dispose();
            }
        }
    }
}
