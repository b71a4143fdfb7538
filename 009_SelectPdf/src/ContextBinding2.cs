/// <summary>
/// Holds one ColorSpace3 reference, set at construction and replaceable through SetTarget.
/// </summary>
internal sealed class ContextBinding2 : DevToolsSessionBase
{
	private ColorSpace3 target;

	public ContextBinding2(ColorSpace3 device)
	{
		target = device;
	}

	public ColorSpace3 GetTarget()
	{
		return target;
	}

	public void SetTarget(ColorSpace3 value)
	{
		target = value;
	}
}
