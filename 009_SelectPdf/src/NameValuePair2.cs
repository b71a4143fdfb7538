/// <summary>
/// Holds one name and value string pair, exposed as the Name and Value properties.
/// </summary>
internal sealed class NameValuePair2
{
	private string pairName;

	private string pairValue;

	public string Name
	{
		get
		{
			return pairName;
		}
		set
		{
			pairName = value;
		}
	}

	public string Value
	{
		get
		{
			return pairValue;
		}
		set
		{
			pairValue = value;
		}
	}
}
