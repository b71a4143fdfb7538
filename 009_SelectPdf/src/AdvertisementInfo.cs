/// <summary>
/// Plain mutable holder for an address string, a name, an array of ManufacturerEntry values and an
/// array of service UUID strings. Each property reads or writes its field with no checks or
/// copying.
/// </summary>
internal sealed class AdvertisementInfo
{
	private string address;

	private string name;

	private ManufacturerEntry[] manufacturerData;

	private string[] knownServiceUuids;

	public string Address
	{
		get
		{
			return address;
		}
		set
		{
			address = value;
		}
	}

	public string Name
	{
		get
		{
			return name;
		}
		set
		{
			name = value;
		}
	}

	public ManufacturerEntry[] ManufacturerData
	{
		get
		{
			return manufacturerData;
		}
		set
		{
			manufacturerData = value;
		}
	}

	public string[] KnownServiceUuids
	{
		get
		{
			return knownServiceUuids;
		}
		set
		{
			knownServiceUuids = value;
		}
	}
}
