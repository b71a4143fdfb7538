/// <summary>
/// Carries only the string identifier of a target in a browser protocol message.
/// </summary>
internal sealed class TargetIdentifier
{
    public string Id { get; set; }
}
