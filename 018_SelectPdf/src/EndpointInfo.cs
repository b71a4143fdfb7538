/// <summary>
/// Links a source container to a target container and gives the link a label and a description.
/// </summary>
internal sealed class EndpointInfo {
    public ElementContainer SourceNode;
    public ElementContainer TargetNode;
    public string Label;
    public string Description;
}
