/*
 * Wraps another IBounds and forwards every query to it unchanged, so a subclass overrides only the
 * members whose behaviour it alters. Every member is virtual. SetPrimaryOffsetAt and Normalize
 * also store Capacity() into currentValue once the inner object has been changed.
 */
using System;
using System.Linq;

internal abstract class PlaneSourceBase : IBounds
{
    /// <summary>
    /// Starts at 0 and is refreshed only after SetPrimaryOffsetAt or Normalize. It holds the
    /// capacity as read after the most recent of those calls.
    /// </summary>
    internal int currentValue;

    /// <summary>
    /// Receives every call. It is not checked for null, so a null here makes each forwarded call
    /// throw NullReferenceException.
    /// </summary>
    internal IBounds inner;

    internal PlaneSourceBase(IBounds commandListItem)
    {
        inner = commandListItem;
    }

    public virtual int MinX()
    {
        return inner.MinX();
    }
    public virtual int MinY()
    {
        return inner.MinY();
    }
    public virtual int Left()
    {
        return inner.Left();
    }
    public virtual int Top()
    {
        return inner.Top();
    }
    public virtual int Right()
    {
        return inner.Right();
    }
    public virtual int Bottom()
    {
        return inner.Bottom();
    }

    public virtual int Count()
    {
        return inner.Count();
    }

    public virtual int Capacity()
    {
        return inner.Capacity();
    }
    public virtual int Scale()
    {
        return inner.Scale();
    }
    public virtual int Depth()
    {
        return inner.Depth();
    }
    public virtual int Index()
    {
        return inner.Index();
    }
    public virtual int Position()
    {
        return inner.Position();
    }
    public virtual int GetFirstValueFor(int value)
    {
        return inner.GetFirstValueFor(value);
    }


    public virtual int GetSecondValueFor(int value)
    {
        return inner.GetSecondValueFor(value);
    }

    public virtual int GetFirstValueAt(int x, int y)
    {
        return inner.GetFirstValueAt(x, y);
    }
    public virtual int GetSecondValueAt(int x, int y)
    {
        return inner.GetSecondValueAt(x, y);
    }
    public virtual int GetPrimaryOffsetFor(int value)
    {
        return inner.GetPrimaryOffsetFor(value);
    }

    public virtual int GetSecondaryOffsetFor(int value)
    {
        return inner.GetSecondaryOffsetFor(value);
    }

    public virtual int ComputeLimit(int value)
    {
        return inner.ComputeLimit(value);
    }


    public virtual void SetPrimaryOffsetAt(int value, int x)
    {
        inner.SetPrimaryOffsetAt(value, x);
        // Reads Capacity only after the inner call, so the cached value reflects the change.
        // Because Capacity is virtual, a subclass override supplies the value stored here.
        currentValue = Capacity();
    }

    public virtual void Normalize()
    {
        inner.Normalize();
        currentValue = Capacity();
    }
    public virtual IntPoint ResetPoint(IntPoint value)
    {
        return inner.ResetPoint(value);
    }


    public virtual int GetSecondaryLimitFor(int value)
    {
        return inner.GetSecondaryLimitFor(value);
    }

    public virtual int GetCountFor(int value)
    {
        return inner.GetCountFor(value);
    }

    public virtual IntPoint SetPoint(IntPoint value)
    {
        return inner.SetPoint(value);
    }

    public virtual int Area()
    {
        return inner.Area();
    }
}
