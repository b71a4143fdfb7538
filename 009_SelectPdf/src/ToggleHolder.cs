/// <summary>
/// Holds one on/off flag, false until SetEnabled changes it.
/// </summary>
internal sealed class ToggleHolder
{
	private bool enabled;

	public bool GetEnabled()
	{
		return this.enabled;
	}

	public void SetEnabled(bool value)
	{
		this.enabled = value;
	}
}
