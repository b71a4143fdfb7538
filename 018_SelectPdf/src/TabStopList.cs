/// <summary>
/// Holds one int array, and SetValues skips storing the same reference.
/// </summary>
internal sealed class TabStopList
{
	private int[] values;

	public int[] GetValues()
	{
		return this.values;
	}

	public void SetValues(int[] value)
	{
		if (this.values != value)
			this.values = value;
	}
}
