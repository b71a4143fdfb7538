/*
 * Supplies default answers for ITransform and IBounds, so subclasses only implement the six
 * abstract members. Every edge getter returns FirstValue for horizontal sides and SecondValue for
 * vertical ones, so the default extent collapses to a single point. Sizes, scales and counts come
 * back as fixed 0 or 1. The point helpers reuse an IntPoint the caller passes in and allocate a
 * new one only on null.
 */
using System;

internal abstract class CounterBase : ITransform, IBounds
{
    /// <summary>
    /// Shared by MinX, Left, Right, GetFirstValueAt and GetPrimaryOffsetFor, so changing it moves
    /// all of them together.
    /// </summary>
    internal int FirstValue;

    internal int SecondValue;

    /// <summary>
    /// Read only by Depth.
    /// </summary>
    internal int ThirdValue;

    public abstract void Reset();

    public abstract bool Validate(int value);

    public abstract int Rotate(int value);

    public abstract PixelFormat2 CombineState(PixelFormat2 state, int value);

    public abstract int ComputeLimit(int value);

    public abstract PixelFormat2 MergeState(PixelFormat2 state, int value);

    [System.Runtime.CompilerServices.SpecialName]
    public virtual int MinX()
    {
        return FirstValue;
    }

    [System.Runtime.CompilerServices.SpecialName]
    public virtual int MinY()
    {
        return SecondValue;
    }

    [System.Runtime.CompilerServices.SpecialName]
    public virtual int Left()
    {
        return FirstValue;
    }

    [System.Runtime.CompilerServices.SpecialName]
    public virtual int Top()
    {
        return SecondValue;
    }

    [System.Runtime.CompilerServices.SpecialName]
    public virtual int Right()
    {
        return FirstValue;
    }

    [System.Runtime.CompilerServices.SpecialName]
    public virtual int Bottom()
    {
        return SecondValue;
    }

    [System.Runtime.CompilerServices.SpecialName]
    public virtual int Depth()
    {
        return ThirdValue;
    }

    [System.Runtime.CompilerServices.SpecialName]
    public virtual int Capacity()
    {
        return 0;
    }

    [System.Runtime.CompilerServices.SpecialName]
    public virtual int Scale()
    {
        return 0;
    }

    [System.Runtime.CompilerServices.SpecialName]
    public virtual int Level()
    {
        return 0;
    }

    [System.Runtime.CompilerServices.SpecialName]
    public virtual int Index()
    {
        return 0;
    }

    [System.Runtime.CompilerServices.SpecialName]
    public virtual int Position()
    {
        return 0;
    }

    public virtual int GetFirstValueFor(int value)
    {
        return 1;
    }

    public virtual int GetSecondValueFor(int value)
    {
        return 1;
    }

    public virtual int GetFirstValueAt(int first, int second)
    {
        return FirstValue;
    }

    public virtual int GetSecondValueAt(int first, int second)
    {
        return SecondValue;
    }

    public virtual int GetPrimaryOffsetFor(int value)
    {
        return FirstValue;
    }

    public virtual int GetSecondaryOffsetFor(int value)
    {
        return SecondValue;
    }

    /// <summary>
    /// Only a zero offset is accepted; any nonzero pair throws ArgumentException, matching the zero
    /// point that ResetPoint produces.
    /// </summary>
    public virtual void SetPrimaryOffsetAt(int first, int second)
    {
        if (first != 0 || second != 0)
        {
            throw new ArgumentException();
        }
    }

    /// <summary>
    /// The default always throws, so callers may only use it on subclasses that override it.
    /// </summary>
    public virtual void Normalize()
    {
        throw new Exception();
    }

    /// <summary>
    /// Mutates and returns the passed point rather than copying it, so the caller's instance ends
    /// at (0, 0).
    /// </summary>
    public virtual IntPoint ResetPoint(IntPoint point)
    {
        if (point != null)
        {
            point.X = 0;
            point.Y = 0;
            return point;
        }
        return new IntPoint(0, 0);
    }

    public virtual int GetSecondaryLimitFor(int value)
    {
        return 0;
    }

    public virtual int GetDepthFor(int value)
    {
        return 0;
    }

    /// <summary>
    /// Same reuse rule as ResetPoint but with the unit point (1, 1), consistent with the default
    /// Area of 1.
    /// </summary>
    public virtual IntPoint SetPoint(IntPoint point)
    {
        if (point != null)
        {
            point.X = 1;
            point.Y = 1;
            return point;
        }
        return new IntPoint(1, 1);
    }

    public virtual int Area()
    {
        return 1;
    }
}
