/// <summary>
/// Keeps a flag, an index array and an index with the loader passed to CompressedTableBase. The
/// array is stored by reference, not copied.
/// </summary>
internal sealed class IndexedSegment : CompressedTableBase
{
	public IndexedSegment(DocumentLoader2 a, bool c, int[] e, int i) : base(a)
	{
		this.flag = c;
		this.indices = e;
		this.index = i;
	}

	private bool flag;

	private int index;

	private int[] indices;
}
