/// <summary>
/// Adds an integer scale, defaulting to 1, to the inherited crop region.
/// </summary>
internal sealed class ScaleSettings : CropRegion {
    private int scale = 1;
    public ScaleSettings() {
    }
    public int Scale {
        get {
            return scale;
        }
        set {
            scale = value;
        }
    }
}
