/*
 * Extends the layout event data with a selected flag that starts false and an InputState owner
 * that may be null and can be replaced.
 */
using System.Drawing;

#nullable disable
internal sealed class BoundedItem : LayoutEventArgs
{
    private bool selected;
    private InputState owner;

    internal BoundedItem(PageCanvas canvas, int index, int count, RectangleF bounds, string? text, InputState? owner, bool flag)
      : base(canvas, index, count, bounds, text, flag)
    {
      this.owner = owner;
    }

    public bool GetSelected() => this.selected;

    public void SetSelected(bool value) => this.selected = value;

    public InputState GetOwner2() => this.owner;

    public void SetOwner(InputState? value) => this.owner = value;
}
