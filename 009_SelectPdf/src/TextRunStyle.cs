/// <summary>
/// Holds the look of one placed character: the character itself, its bounding rectangle, and the
/// font name, size and style used to draw it. Each property reads and writes its field directly
/// with no checks, so null names and zero or negative sizes pass through unchanged.
/// </summary>
internal sealed class TextRunStyle {
    private System.Drawing.RectangleF bounds;
    private char character;
    private float fontSize;
    private string fontName;
    private System.Drawing.FontStyle fontStyle;
    internal char Character {
        get {
            return character;
        }
        set {
            character = value;
        }
    }
    internal System.Drawing.RectangleF Bounds {
        get {
            return bounds;
        }
        set {
            bounds = value;
        }
    }
    internal float FontSize {
        get {
            return fontSize;
        }
        set {
            fontSize = value;
        }
    }
    internal string FontName {
        get {
            return fontName;
        }
        set {
            fontName = value;
        }
    }
    internal System.Drawing.FontStyle FontStyle {
        get {
            return fontStyle;
        }
        set {
            fontStyle = value;
        }
    }
}
