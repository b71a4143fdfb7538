/// <summary>
/// Holds a mutable rectangle and a string, each read or replaced through same-named getter and
/// setter methods, with no validation of either value.
/// </summary>
internal sealed class PositionedText {
    private System.Drawing.RectangleF _bounds;
    private string _text;
    public PositionedText(System.Drawing.RectangleF bounds, string text) {
        _bounds = bounds;
        _text = text;
    }
    public System.Drawing.RectangleF Bounds() {
        return _bounds;
    }
    public void Bounds(System.Drawing.RectangleF bounds) {
        _bounds = bounds;
    }
    public string Text() {
        return _text;
    }
    public void Text(string text) {
        _text = text;
    }
}
