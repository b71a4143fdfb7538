/// <summary>
/// Supplies one fixed product text, read from the shared string table.
/// </summary>
internal sealed class ProductInfo
{
    public static string GetText() {
        return StringTable.Get(-1703357634);
    }
}
