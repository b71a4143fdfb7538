/// <summary>
/// A plain data record for a Bluetooth LE advertisement: address, name, manufacturer entries and
/// known service UUIDs, each stored and returned as given with no checks. The array properties keep
/// the caller's array itself, so later changes to it show through.
/// </summary>
internal sealed class BleAdvertisement
{
    public string Address
    {
        get
        {
            return this.address;
        }
        set
        {
            this.address = value;
        }
    }

    public string Name
    {
        get
        {
            return this.name;
        }
        set
        {
            this.name = value;
        }
    }

    public ManufacturerEntry[] ManufacturerData
    {
        get
        {
            return this.manufacturerData;
        }
        set
        {
            this.manufacturerData = value;
        }
    }

    public string[] KnownServiceUuids
    {
        get
        {
            return this.knownServiceUuids;
        }
        set
        {
            this.knownServiceUuids = value;
        }
    }

    private string address;

    private string name;

    private ManufacturerEntry[] manufacturerData;

    private string[] knownServiceUuids;
}
