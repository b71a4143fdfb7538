/// <summary>
/// Holds two query strings, QueryOne and QueryAll, which are set and read freely.
/// </summary>
internal sealed class SearchQuery
{
    public string QueryOne { get; set; }

    public string QueryAll { get; set; }
}
