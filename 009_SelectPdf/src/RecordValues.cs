/// <summary>
/// Exposes three read-only values, a name, a description and a weight, each read from its own
/// ValueSlot2.
/// </summary>
internal sealed class RecordValues : Component
{
	private readonly ValueSlot2<string> name;

	private readonly ValueSlot2<string> description;

	private readonly ValueSlot2<double> weight;

	public string GetName()
	{
		return name.GetValue();
	}

	public string GetDescription()
	{
		return description.GetValue();
	}

	public double GetWeight()
	{
		return weight.GetValue();
	}
}
