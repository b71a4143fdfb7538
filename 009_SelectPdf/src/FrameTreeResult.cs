/// <summary>
/// Wraps the root node of a frame tree returned by the browser.
/// </summary>
internal sealed class FrameTreeResult
{
    public FrameTreeNode FrameTree { get; set; }
}
