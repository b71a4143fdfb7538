/// <summary>
/// Wraps a float array reported as kind 4. Kind(object) casts its argument, so any non-null value
/// that is not a float[] throws InvalidCastException.
/// </summary>
internal sealed class FloatArrayValue : DisplaySettings
{
	private float[] values;

	public override int Kind()
	{
		return 4;
	}

	public override object Value()
	{
		return values;
	}

	public override void Kind(object value)
	{
		values = (float[])value;
	}

	public float[] GetValues()
	{
		return values;
	}

	public void SetValues(float[] value)
	{
		values = value;
	}
}
