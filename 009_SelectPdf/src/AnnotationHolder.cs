/// <summary>
/// Mutable holder that pairs a KeyLabel target with a string label; neither setter checks for null.
/// </summary>
internal sealed class AnnotationHolder
{
	private KeyLabel target;

	private string label;

	public KeyLabel GetTarget()
	{
		return target;
	}

	public void SetTarget(KeyLabel a)
	{
		target = a;
	}

	public string GetLabel()
	{
		return label;
	}

	public void SetLabel(string a)
	{
		label = a;
	}
}
