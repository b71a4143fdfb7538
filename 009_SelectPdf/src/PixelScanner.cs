/// <summary>
/// Base for per-pixel processing: ForEachPixel takes its extent from the transform, walks it row by
/// row, sets the transform's offset for each (x, y) and then calls ProcessPixel, which subclasses
/// implement.
/// </summary>
internal abstract class PixelScanner
{
	internal ITransform transform;

	internal int width;

	internal int height;

	public abstract void Begin();

	public abstract void End();

	public abstract void ProcessPixel();

	public abstract void BeginRegion(int p0, int p1, int p2, int p3);

	public virtual void ForEachPixel()
	{
		IntPoint size = ((IBounds)transform).SetPoint(null);
		for (int y = 0; y < size.alhi; y++)
		{
			for (int x = 0; x < size.X; x++)
			{
				((IBounds)transform).SetPrimaryOffsetAt(x, y);
				ProcessPixel();
			}
		}
	}
}
