/// <summary>
/// Reports which network conditions matched and whether the browser counts as offline; null means
/// unset.
/// </summary>
internal sealed class NetworkConditionsState
{
    public NetworkConditions[] MatchedNetworkConditions { get; set; }

    public bool? Offline { get; set; }
}
