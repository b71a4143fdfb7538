/// <summary>
/// Abstract integer range with two required members; the virtual bound queries return 0 or false
/// unless overridden.
/// </summary>
internal abstract class IntRange
{
    public abstract int GetLength();

    public abstract bool IsInRange(int arg1, int arg2);

    public virtual int GetMinimum() { return 0; }

    public virtual int GetMaximum() { return 0; }

    public virtual bool HasLowerBound(int first, int second) { return false; }

    public virtual bool Covers(int first, int second) { return false; }
}
