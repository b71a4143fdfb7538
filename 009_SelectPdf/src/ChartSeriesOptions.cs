/// <summary>
/// Holds a chart series' scale, margin, overlap mode, visibility and page-flow setting as plain
/// get/set pairs. The constructor sets the defaults to Overlap, hidden and LastPage, and scale
/// starts at zero.
/// </summary>
internal sealed class ChartSeriesOptions : DisplayState {
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private float scale;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private Bounds margin;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private BlendMode2 overlap;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private bool visible;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private FlowMode page;
    public ChartSeriesOptions() {
        overlap = BlendMode2.Overlap;
        visible = false;
        page = FlowMode.LastPage;
    }
    public float Scale() {
        return scale;
    }
    public void Scale(float value) {
        scale = value;
    }
    /// <summary>
    /// Creates an empty Bounds on first read, so this getter never returns null. Every read and
    /// every write passes the current margin to Effects.
    /// </summary>
    public Bounds Margin() {
        if (margin == null) {
            margin = new Bounds();
        }
        Effects(margin);
        return margin;
    }
    /// <summary>
    /// Storing null is allowed; the next read then replaces it with a new empty Bounds.
    /// </summary>
    public void Margin(Bounds value) {
        margin = value;
        Effects(margin);
    }
    public BlendMode2 Overlap() {
        return overlap;
    }
    public void Overlap(BlendMode2 value) {
        overlap = value;
    }
    public bool Visible() {
        return visible;
    }
    public void Visible(bool value) {
        visible = value;
    }
    public FlowMode Page() {
        return page;
    }
    public void Page(FlowMode value) {
        page = value;
    }
}
