/*
 * Mutable record of a layout node's bounds, its parent bounds holder and a scale factor, read and
 * written through get/set method pairs with no validation.
 */
using System.Drawing;

internal sealed class LayoutNode {
    private RectangleF bounds;
    private BoundsHolder parent;
    /// <summary>
    /// The field is public and also reachable through GetScale/SetScale, so both paths change the
    /// same value.
    /// </summary>
    public  float scale;

    public RectangleF GetBounds() {
        var self = this;
        var value = self.bounds;
        return value;
    }

    public void SetBounds(RectangleF value) {
        bounds = value;
    }

    public BoundsHolder GetParent() {
        var self = this;
        var value = self.parent;
        return value;
    }

    public void SetParent(BoundsHolder value) {
        parent = value;
    }

    public float GetScale() {
        var self = this;
        var value = self.scale;
        return value;
    }

    public void SetScale(float value) {
        scale = value;
    }
}
