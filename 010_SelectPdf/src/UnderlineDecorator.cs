/// <summary>
/// Draws a dashed line, two units on and two off, across the element's full width. The line sits
/// half the stroke width above the element's y and uses the stored width and stroke color. Saving
/// and restoring the graphics state keeps these settings from affecting later drawing.
/// </summary>
internal sealed class UnderlineDecorator : IScaleSource {
	private float width = 1f;
	private ColorValue2 brush = Defaults2.DefaultColor;
	public UnderlineDecorator() { }
	public UnderlineDecorator(float width) { this.width = width; }
	public void Draw(Canvas canvas, ElementContext context) { canvas.SaveState().SetLineWidth(width).SetStrokeColor(brush).SetDash(2f, 2f).MoveTo((double) context.GetX(), (double) (context.GetY() + width / 2f)).LineTo((double) (context.GetX() + context.GetWidth()), (double) (context.GetY() + width / 2f)).Stroke().RestoreState(); }
	public float GetWidth() { return width; }
	public void SetWidth(float width) { this.width = width; }
	public ColorValue2 GetBrush() { return brush; }
	public void SetBrush(ColorValue2 brush) { this.brush = brush; }
}
