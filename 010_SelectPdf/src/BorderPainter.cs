/// <summary>
/// Draws one horizontal line, with the configured width and brush, between two x positions taken
/// from the element context. Both ends share one y value, shifted down by half the width, so the
/// stroke lies wholly on one side of that y. Radius defaults to 4 and is passed to the canvas
/// together with half its value before the line is drawn. Width defaults to 1.
/// </summary>
internal sealed class BorderPainter : IScaleSource
{
	protected internal float Radius = 4f;

	private float width = 1f;

	private ColorValue2 brush = Defaults2.zha;

	public BorderPainter()
	{
	}

	public BorderPainter(float width, float radius)
		: this()
	{
		this.width = width;
		Radius = radius;
	}

	public BorderPainter(float width)
		: this()
	{
		this.width = width;
	}

	public void Draw(Canvas canvas, ElementContext context)
	{
		canvas.acvy().acvz(width).acvv(brush).iik(0f, Radius, Radius / 2f).acvv(1)
			.acvv((double)context.xxg(), (double)(context.xxh() + width / 2f)).acvw((double)
			(context.xxg() + context.xxi()), (double)(context.xxh() + width / 2f))
			.acwn().acvz();
	}

	public float GetRadius()
	{
		return Radius;
	}

	public void SetRadius(float value)
	{
		Radius = value;
	}

	public float GetWidth()
	{
		return width;
	}

	public void SetWidth(float value)
	{
		width = value;
	}

	public ColorValue2 GetBrush()
	{
		return brush;
	}

	public void SetBrush(ColorValue2 value)
	{
		brush = value;
	}
}
