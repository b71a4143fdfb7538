/// <summary>
/// Holds one annotation's code, style list, scale, origin, target and label in private fields, each
/// read and written through a paired get and set method that applies no checks.
/// </summary>
internal class AnnotationRecord
{
	/// <summary>
	/// Unsigned 16-bit, so values range from 0 to 65535.
	/// </summary>
	private ushort code;

	private BnoList style;

	private double scale;

	private PointD origin;

	private PointD target;

	private string label;

	internal ushort GetCode()
	{
		return code;
	}

	internal void SetCode(ushort value)
	{
		code = value;
	}

	public BnoList GetStyle()
	{
		return style;
	}

	public void SetStyle(BnoList value)
	{
		style = value;
	}

	public double GetScale()
	{
		return scale;
	}

	public void SetScale(double value)
	{
		scale = value;
	}

	public PointD GetOrigin()
	{
		return origin;
	}

	public void SetOrigin(PointD value)
	{
		origin = value;
	}

	public PointD GetTarget()
	{
		return target;
	}

	public void SetTarget(PointD value)
	{
		target = value;
	}

	public string GetLabel()
	{
		return label;
	}

	public void SetLabel(string value)
	{
		label = value;
	}
}
