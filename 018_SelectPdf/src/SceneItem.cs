/// <summary>
/// A mutable item with an id, X/Y/Z coordinates, an enabled flag and a label.
/// </summary>
internal sealed class SceneItem {
    public int Id;
    public float X;
    public float Y;
    public float Z;
    public bool Enabled;
    public string Label;
}
