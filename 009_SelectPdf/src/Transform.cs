/*
 * Holds a three-value origin, a weight and an optional three-value offset, and keeps a PDF array
 * for them connected to this object. Every setter checks its input and then calls UpdateLink, so
 * the connection is refreshed after each change. UpdateLink runs under a lock on the shared
 * DevToolsSessionBase.amnd object and prefers a target found through the thread cache. Only when
 * none is found does it build a new array: a name first, then a dictionary of the values.
 */
using System;
using System.Threading;

internal sealed class Transform : DevToolsSessionBase, ISource
{
    private double[] origin;

    private double weight;

    private double[] offset;

    public double[] GetOffset()
    {
        return offset;
    }

    public void SetOffset(double[] offset)
    {
        // A null offset is accepted and clears it, and CreateArray then leaves the offset entry
        // out. A non-null offset must have exactly three elements.
        if (offset != null && offset.Length != 3) throw new ArgumentOutOfRangeException(StringResolver.Decode(-75500958), StringResolver.Decode(-75500941));
        this.offset = offset;
        UpdateLink();
    }

    public double GetWeight()
    {
        return weight;
    }

    public void SetWeight(double weight)
    {
        this.weight = weight;
        UpdateLink();
    }

    public double[] GetOrigin()
    {
        return origin;
    }

    public void SetOrigin(double[] origin)
    {
        // Unlike the offset, the origin is required and must have exactly three elements.
        if (origin == null) throw new ArgumentNullException(StringResolver.Decode(-75501010), StringResolver.Decode(-75500993));
        if (origin.Length != 3)
        {
            throw new ArgumentOutOfRangeException(StringResolver.Decode(-75501010), StringResolver.Decode(-75500586));
        }

        this.origin = origin;
        UpdateLink();
    }

    private void UpdateLink()
    {
        object syncRoot = DevToolsSessionBase.amnd;
        bool lockTaken = false;
        try
        {
            Monitor.Enter(syncRoot, ref lockTaken);
            // When the thread cache returns a link, its existing target is connected instead of a
            // newly built array.
            ILink cached = PdfDocument2.GetThreadCache().akbm((ILink)this);
            PdfObject2 target;
            if (cached != null)
            {
                target = cached.Target();
            }
            else
            {
                target = CreateArray();
            }

            ((ILink)this).Connect(target);
        }
        finally
        {
            if (lockTaken)
            {
                Monitor.Exit(syncRoot);
            }
        }
    }

    private ObjectArray2 CreateArray()
    {
        ObjectArray2 array = new ObjectArray2();
        PdfName name = new PdfName(StringResolver.Decode(-75500659));
        array.Add(name);
        PropertyBag3 entries = new PropertyBag3();
        entries.SetEntry(StringResolver.Decode(-75501010), new ObjectArray2(origin));
        entries.SetEntry(StringResolver.Decode(-75746567), new NumericValue(weight));
        if (offset != null)
        {
            entries.SetEntry(StringResolver.Decode(-75500958), new ObjectArray2(offset));
        }

        array.Add(entries);
        return array;
    }
}
