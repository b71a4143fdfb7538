/// <summary>
/// Holds one BoundingBox value that callers read and replace through Bounds.
/// </summary>
internal sealed class ElementBoundsHolder {
    private BoundingBox bounds;

    public BoundingBox Bounds {
        get {
            var self = this;
            var value = self.bounds;
            return value;
        }
        set => bounds = value;
    }
}
