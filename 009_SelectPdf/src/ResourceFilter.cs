/// <summary>
/// Request pattern that can also narrow matching to a resource type; null means any type.
/// </summary>
internal sealed class ResourceFilter : RequestPatternBase
{
    public ResourceType? ResourceType { get; set; }
}
