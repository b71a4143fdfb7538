/*
 * Four float page margins that notify subscribers through a change event whenever a side is set
 * through its setter or SetAll; the constructors do not raise it. Equality compares all four
 * values, and Clone builds a fresh instance and copies each side through the setters.
 */
using System;
using System.Diagnostics;

internal sealed class Margins2 : ICloneable
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private float top;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private float right;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private float bottom;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private float left;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private EventHandler changed;

    public Margins2(float all)
    {
        this.top = all;
        this.left = all;
        this.right = all;
        this.bottom = all;
    }

    /// <summary>
    /// Parameter order is top, left, right, bottom, which differs from the order the fields are
    /// declared in.
    /// </summary>
    public Margins2(float top, float left, float right, float bottom)
    {
        this.top = top;
        this.left = left;
        this.right = right;
        this.bottom = bottom;
    }

    internal void AddChangedHandler(EventHandler value)
    {
        EventHandler current = this.changed;
        EventHandler combined;
        // Lock-free update: combine with the delegate just read, and retry if another thread
        // replaced the field between that read and CompareExchange.
        do
        {
            combined = current;
            EventHandler updated = (EventHandler)Delegate.Combine(combined, value);
            current = System.Threading.Interlocked.CompareExchange(ref this.changed, updated, combined);
        }
        while (current != combined);
    }

    internal void RemoveChangedHandler(EventHandler value)
    {
        EventHandler current = this.changed;
        EventHandler combined;
        do
        {
            combined = current;
            EventHandler updated = (EventHandler)Delegate.Remove(combined, value);
            current = System.Threading.Interlocked.CompareExchange(ref this.changed, updated, combined);
        }
        while (current != combined);
    }

    public float Top()
    {
        return this.top;
    }

    public void Top(float gsTop)
    {
        this.top = gsTop;
        // Every setter raises Changed, even when the new value equals the old one.
        this.RaiseChanged(EventArgs.Empty);
    }

    public float Right()
    {
        return this.right;
    }

    public void Right(float gsRight)
    {
        this.right = gsRight;
        this.RaiseChanged(EventArgs.Empty);
    }

    public float Bottom()
    {
        return this.bottom;
    }

    public void Bottom(float gsBottom)
    {
        this.bottom = gsBottom;
        this.RaiseChanged(EventArgs.Empty);
    }

    public float Left()
    {
        return this.left;
    }

    public void Left(float gsLeft)
    {
        this.left = gsLeft;
        this.RaiseChanged(EventArgs.Empty);
    }

    /// <summary>
    /// Returns 0 when the sides differ, so a result of 0 can mean uniform zero margins or
    /// non-uniform ones.
    /// </summary>
    public float GetUniformValue()
    {
        if (this.IsUniform() == true) return this.left;
        else return 0f;
    }

    public void SetAll(float value)
    {
        this.top = value;
        this.left = value;
        this.right = value;
        this.bottom = value;
        this.RaiseChanged(EventArgs.Empty);
    }

    public bool IsUniform()
    {
        if (this.top != this.left) return false;
        if (this.top != this.right) return false;
        return this.top == this.bottom;
    }

    /// <summary>
    /// Returns true only when all four sides are 0, e.g. (5,0,5,5) does not count as zero.
    /// </summary>
    public bool IsZero()
    {
        if (this.Top() != 0f) return false;
        if (this.Left() != 0f) return false;
        if (this.Right() != 0f) return false;
        return this.Bottom() == 0f;
    }

    public static Margins2 Zero()
    {
        return new Margins2(0);
    }

    public static Margins2 Unit()
    {
        return new Margins2(1);
    }

    private void RaiseChanged(EventArgs gcs)
    {
        this.OnChanged(gcs);
    }

    /// <summary>
    /// Takes object on the right so comparisons against any type compile; a b that is not a
    /// Margins2 gives false, and the same reference returns true at once.
    /// </summary>
    public static bool operator ==(Margins2 a, object b)
    {
        if ((object)a == b) return true;
        if ((object)a == null) return false;
        bool result = false;
        Margins2 margin = default(Margins2);
        if ((object)(margin = b as Margins2) != null)
        {
            result = true;
            result &= a.bottom == margin.bottom;
            result &= a.left == margin.left;
            result &= a.top == margin.top;
            result &= a.right == margin.right;
        }
        return result;
    }

    public static bool operator !=(Margins2 a, object b)
    {
        return ((a == b) == false);
    }

    public override bool Equals(object obj)
    {
        return (this == obj);
    }

    public override int GetHashCode()
    {
        return this.top.GetHashCode() ^ (this.left.GetHashCode() << 1) ^ (this.right.GetHashCode() << 2) ^ (this.bottom.GetHashCode() << 3);
    }

    private void OnChanged(EventArgs e)
    {
        // With no handlers attached the field is null and nothing is called.
        if (this.changed != null) this.changed(this, e);
    }

    public object Clone()
    {
        // The copy has no handlers yet, so the four setter calls raise no visible events.
        Margins2 value = new Margins2(0f);
        value.Top(Top());
        value.Left(Left());
        value.Right(Right());
        value.Bottom(Bottom());
        return value;
    }
}
