/// <summary>
/// Holds a private copy of bytes. Both constructors copy their input, either the whole array or a
/// checked offset/count slice, and ToArray returns a fresh copy. For example, offset 2 and count 3
/// on a 5-byte array keep bytes 2 to 4.
/// </summary>
internal class BinaryResource : ByteSource2
{
    private readonly byte[] arr;

    internal BinaryResource(byte[] arr)
    {
        if (arr == null)
            throw new System.ArgumentNullException("arr");

        this.arr = (byte[])arr.Clone();
    }

    internal BinaryResource(byte[] arr, int offset, int count)
    {
        if (arr == null)
            throw new System.ArgumentNullException("arr");

        if (offset < 0 || offset > arr.Length)
            throw new System.ArgumentOutOfRangeException("offset");

        if (count < 0 || offset + count > arr.Length)
            throw new System.ArgumentOutOfRangeException("count");

        this.arr = new byte[count];

        System.Array.Copy(arr, offset, this.arr, 0, count);
    }

    internal byte[] ToArray()
    {
        return (byte[])this.arr.Clone();
    }
}
