/*
 * Holds a slot's index and rectangle, both fixed at construction, plus a visibility flag that
 * starts false and is the only state that can change.
 */
using System.Drawing;

internal sealed class LayoutSlot2 {
    private bool isVisible;
    private RectangleF bounds = RectangleF.Empty;
    private int index = -1;

    public LayoutSlot2(int index, RectangleF bounds) {
        this.index = index;
        this.bounds = bounds;
    }

    public bool GetVisible() {
        return isVisible;
    }

    public void SetVisible(bool visible) {
        this.isVisible = visible;
    }

    public RectangleF GetBounds() {
        return bounds;
    }

    public int GetIndex() {
        return index;
    }
}
