/// <summary>
/// Mutable pair of a name and a decimal value.
/// </summary>
internal struct Measurement
{
    string name; decimal value;

    public string Name
    {
        readonly get => name;
        set => name = value;
    }

    public decimal Value
    {
        readonly get => this.value;
        set => this.value = value;
    }
}
