/*
 * Stores an origin, size and orientation as double arrays and relinks the object to a PDF entry
 * after every change, under a shared lock. Update looks the object up in the per-thread cache. On
 * a hit it reuses the cached target; on a miss it builds a new array holding a name followed by a
 * dictionary of the values. Origin is always written to that dictionary, while size and
 * orientation are written only when they are non-null.
 */
using System;
using System.Drawing.Imaging;

internal sealed class ShapeGeometry : DevToolsSessionBase, ISource
{
    private double[] origin;
    private double[] size;
    private double[] orientation;

    public double[] GetSize()
    {
        return size;
    }

    public void SetSize(double[] value)
    {
        // Size may be null; otherwise it must have exactly three values.
        if (value != null && value.Length != 3)
        {
            throw new ArgumentOutOfRangeException(StringResolver.Decode(-75500958), StringResolver.Decode(-75500941));
        }
        size = value;
        Update();
    }

    public double[] GetOrientation()
    {
        return orientation;
    }

    public void SetOrientation(double[] value)
    {
        // Orientation may be null; otherwise it must have exactly four values.
        if (value != null && value.Length != 4)
        {
            throw new ArgumentOutOfRangeException(StringResolver.Decode(-75501205), StringResolver.Decode(-75501919));
        }
        orientation = value;
        Update();
    }

    public double[] GetOrigin()
    {
        return origin;
    }

    public void SetOrigin(double[] value)
    {
        // Unlike size and orientation, origin cannot be cleared to null and must have exactly
        // three values.
        if (value == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75501010), StringResolver.Decode(-75500993));
        }

        if (value.Length != 3)
        {
            throw new ArgumentOutOfRangeException(StringResolver.Decode(-75501010), StringResolver.Decode(-75500586));
        }
        origin = value;
        Update();
    }

    private void Update()
    {
        // When the cache already holds a link for this object, its target is reused; a new entry
        // is built only on a cache miss.
        lock (DevToolsSessionBase.SyncRoot)
        {
            PdfObject2 value;

            var link = PdfDocument2.GetThreadCache().Find(this);
            if (link == null)
            {
                value = CreateEntry();
            }
            else
            {
                value = link.Target();
            }

            ((ILink)this).Connect(value);
        }
    }

    private ObjectArray2 CreateEntry()
    {
        var array = new ObjectArray2();
        if (array != null)
        {
            var name = new PdfName(StringResolver.Decode(-75501989));
            array.Add(name);

            var entries = new PropertyBag3();
            entries.SetEntry(StringResolver.Decode(-75501010), new ObjectArray2(origin));

            if (size != null)
            {
                entries.SetEntry(StringResolver.Decode(-75500958), new ObjectArray2(size));
            }

            if (orientation != null)
            {
                entries.SetEntry(StringResolver.Decode(-75501205), new ObjectArray2(orientation));
            }

            array.Add(entries);
        }

        return array;
    }
}
