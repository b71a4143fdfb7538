/// <summary>
/// Defers loading a stream. GetValue calls the loader with the stored offset on first use and
/// caches the result, while offset and length are returned as given. A null result is not cached,
/// so the loader runs again on the next call.
/// </summary>
internal sealed class LazyRegion
{
	public LazyRegion(long a, long c, ValueTransform e)
	{
		this.offset = a;
		this.length = c;
		this.loader = e;
	}

	public PdfStream2 GetValue()
	{
		if (this.value == null)
		{
			this.value = this.loader(this.offset);
		}
		return this.value;
	}

	public long GetLength()
	{
		return this.length;
	}

	internal long GetOffset()
	{
		return this.offset;
	}

	private long offset;

	private long length;

	private PdfStream2 value;

	private ValueTransform loader;
}
