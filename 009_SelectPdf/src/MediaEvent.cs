/// <summary>
/// Carries a single ByteFlag value describing the media of an event.
/// </summary>
internal sealed class MediaEvent
{
	private ByteFlag media;

	public ByteFlag Media
	{
		get
		{
			return media;
		}
		set
		{
			media = value;
		}
	}
}
