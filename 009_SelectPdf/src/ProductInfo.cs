/// <summary>
/// Plain mutable holder whose two text values stay null until set, unvalidated.
/// </summary>
internal sealed class ProductInfo
{
    public string Brand { get; set; }

    public string Version { get; set; }
}
