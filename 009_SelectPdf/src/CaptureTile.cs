/// <summary>
/// Holds one captured page tile: its rectangle, image and sequence index, plus an optional label, a
/// FontMetricsReader origin, a PdfaMetadataWriter style, and selected and dirty flags. Each value
/// is read through a parameterless method. Most values are also written through an internal
/// overload of the same name that takes the new value.
/// </summary>
public sealed class CaptureTile {
    private System.Drawing.RectangleF bounds;
    private System.Drawing.Image image;
    private int index;

    private string label;
    private FontMetricsReader origin;

    private bool isSelected;
    private bool isDirty;

    /// <summary>
    /// isFirst, isLast and isRoot have getters but no setter overloads, so other code assigns these
    /// internal fields directly. All three start false.
    /// </summary>
    internal bool isFirst;
    internal bool isLast;

    internal bool isRoot;
    private PdfaMetadataWriter style;
    /// <summary>
    /// Leaves label null. Neither constructor sets origin or style, so those getters return null
    /// until their setters run.
    /// </summary>
    internal CaptureTile(System.Drawing.RectangleF tileBounds, System.Drawing.Image tileImage, int tileIndex) {
        bounds = tileBounds;
        image = tileImage;
        index = tileIndex;
    }
    internal CaptureTile(System.Drawing.RectangleF tileBounds, System.Drawing.Image tileImage, int tileIndex, string tileLabel) {
        bounds = tileBounds;
        image = tileImage;
        index = tileIndex;
        label = tileLabel;
    }

    public System.Drawing.RectangleF Bounds() { return bounds; }
    internal void Bounds(System.Drawing.RectangleF value) {  bounds = value; }

    public System.Drawing.Image Image() { return image; }
    internal void Image(System.Drawing.Image value) { image = value; }

    public int Index() { return index; }
    internal void Index(int value) {  index = value; }

    internal string Label() { return label; }
    internal void Label(string value) {  label = value; }

    internal FontMetricsReader Origin() { return origin; }
    internal void Origin(FontMetricsReader value) {origin = value; }

    internal bool IsSelected() { return isSelected; }
    internal void IsSelected(bool value) { isSelected = value; }

    public bool IsRoot() { return isRoot; }

    public bool IsFirst() { return isFirst; }

    public bool IsLast() { return isLast; }
    internal bool IsDirty() { return isDirty; }
    internal void IsDirty(bool value) { isDirty = value; }

    public PdfaMetadataWriter Style() { return style; }

    internal void Style(PdfaMetadataWriter value) {  style = value; }
}
