/// <summary>
/// A mutable result: its owning container, a count, and title, summary and detail text.
/// </summary>
internal sealed class ResultRecord {
    public ElementContainer Owner;
    public int Count;
    public string Title;
    public string Summary;
    public string Detail;
}
