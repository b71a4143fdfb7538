/*
 * Pairs a region index with its rectangle and a mutable enabled flag; the index and the area are
 * fixed after construction.
 */
using System.Drawing;

internal sealed class PositionedRegion {
    /// <summary>
    /// Defaults to false, so a new region stays disabled until SetEnabled(true) is called.
    /// </summary>
    private bool enabled;
    private RectangleF area = RectangleF.Empty;
    private int index = -1;

    public PositionedRegion(int regionIndex, RectangleF regionArea) {
        index = regionIndex;
        area = regionArea;
    }

    public bool IsEnabled() {
        var self = this;
        var value = self.enabled;
        return value;
    }

    public void SetEnabled(bool value) {
        enabled = value;
    }

    public RectangleF GetArea() {
        var self = this;
        var value = self.area;
        return value;
    }

    public int GetIndex() {
        var self = this;
        var value = self.index;
        return value;
    }
}
