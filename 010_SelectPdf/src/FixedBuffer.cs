/// <summary>
/// Wraps a fixed-length array. SetItem returns the stored value, and out-of-range indexes throw
/// just as plain arrays do.
/// </summary>
internal sealed class FixedBuffer<T>
{
    private T[] items;
    public FixedBuffer(int size)
    {
        items = new T[size];
    }
    public T GetItem(int index)
    {
        return items[index];
    }
    public T SetItem(int index, T value)
    {
        items[index] = value;
        return value;
    }
}
