/// <summary>
/// Holds a byte buffer with a position and count, plus an IntMatrix; DefaultSize is 128.
/// </summary>
internal sealed class ChunkBuffer {
    private int position, count;
    private byte[] buffer;
    private IntMatrix matrix;

    public static int DefaultSize = 128;
}
