/*
 * Holds a single RectangleF that is set by the constructor and may later be replaced through
 * SetBounds.
 */
using System.Drawing;

internal sealed class BoundsHolder2 {
    private RectangleF bounds;

    public BoundsHolder2(RectangleF value) {
        bounds = value;
    }

    public RectangleF GetBounds() {
        var self = this;
        var value = self.bounds;
        return value;
    }

    public void SetBounds(RectangleF value) {
        bounds = value;
    }
}
