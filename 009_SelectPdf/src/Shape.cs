/*
 * Holds an angle, an Alignment4 fill, bounds and a visibility flag behind plain getters and
 * setters; the weight always reads -1 and setting it has no effect.
 */
using System.Drawing;

internal sealed class Shape : LineItem
{
	private float angle;

	private Alignment4 fill;

	private RectangleF bounds;

	private bool visible;

	/// <summary>
	/// The parameters map by position: ddcId to angle, anchor to fill, chartArea to bounds and is3D
	/// to visible.
	/// </summary>
	public Shape(float ddcId, Alignment4 anchor, RectangleF chartArea, bool is3D)
	{
		angle = ddcId;
		fill = anchor;
		bounds = chartArea;
		visible = is3D;
	}

	[System.Runtime.CompilerServices.SpecialName]
	public float GetAngle()
	{
		return angle;
	}

	[System.Runtime.CompilerServices.SpecialName]
	public void SetAngle(float value)
	{
		angle = value;
	}

	[System.Runtime.CompilerServices.SpecialName]
	public float GetWeight()
	{
		return -1f;
	}

	[System.Runtime.CompilerServices.SpecialName]
	public void SetWeight(float value)
	{
	}

	public Alignment4 GetFill()
	{
		return fill;
	}

	public void SetFill(Alignment4 value)
	{
		fill = value;
	}

	public RectangleF GetBounds()
	{
		return bounds;
	}

	public void SetBounds(RectangleF value)
	{
		bounds = value;
	}

	[System.Runtime.CompilerServices.SpecialName]
	public bool IsVisible()
	{
		return visible;
	}

	[System.Runtime.CompilerServices.SpecialName]
	public void SetVisible(bool value)
	{
		visible = value;
	}
}
