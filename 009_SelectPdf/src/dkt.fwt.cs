internal sealed partial class PlotRenderer : ISource
{
	#region Fields (1)

	private PdfStream2 stream = new PdfStream2();

	#endregion Fields

	#region Constructors (1)

	public PlotRenderer()
	{
		stream.SetNew(true);
		stream.SetEntry(StringResolver.Decode(-75501114), new PdfName(StringResolver.Decode(-75501101)));
		// Sets a fixed numeric 3 entry, which never depends on any other state.
		stream.SetEntry(StringResolver.Decode(-75685673), new NumericValue(3));
		// Every change the stream reports calls Render, which replaces the content with the bytes
		// agbq returns.
		stream.AddChangingHandler(new FrameHandler(this.OnDestQLocChange));
	}

	#endregion Constructors

	protected void Render()
	{
		byte[] b = agbq();
		// Clearing first keeps only the latest bytes in the stream.
		stream.ClearContent();
		stream.GetStream().Write(b, 0, b.Length);
	}

	// Private Methods (1) 

	private void OnDestQLocChange(object sender, ContextEventArgs2 e)
	{
		Render();
	}

	[System.Runtime.CompilerServices.SpecialName]
	public PdfObject2 Provide()
	{
		// Always returns the same stream instance, so callers see content that Render later
		// rewrites.
		return stream;
	}
}
