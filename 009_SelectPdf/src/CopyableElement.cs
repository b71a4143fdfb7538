/// <summary>
/// Returns a memberwise copy whose reference fields share their objects with the source.
/// </summary>
internal sealed class CopyableElement : ElementProxy
{
	internal CopyableElement ShallowCopy()
	{
		return (CopyableElement)MemberwiseClone();
	}
}
