/*
 * Holds one piece of text with its bounding rectangle, a sort order, an origin point and an anchor
 * index, all readable and replaceable through get and set pairs.
 */
using System.Drawing;

internal sealed class PlacedText
{
	private string text;

	private int sortOrder;

	private RectangleF bounds = RectangleF.Empty;

	/// <summary>
	/// Stays -1, and the origin stays PointF.Empty, until the matching setter is called; the
	/// constructor sets neither.
	/// </summary>
	private int anchorIndex = -1;

	private PointF origin = PointF.Empty;

	public PlacedText(RectangleF bounds, string text, int sortOrder)
	{
		this.bounds = bounds;
		this.text = text;
		this.sortOrder = sortOrder;
	}

	public string GetText()
	{
		return text;
	}

	public void SetText(string value)
	{
		text = value;
	}

	public RectangleF GetBounds()
	{
		return bounds;
	}

	public void SetBounds(RectangleF value)
	{
		bounds = value;
	}

	public int GetAnchorIndex()
	{
		return anchorIndex;
	}

	public void SetAnchorIndex(int value)
	{
		anchorIndex = value;
	}

	public PointF GetOrigin()
	{
		return origin;
	}

	public void SetOrigin(PointF value)
	{
		origin = value;
	}

	public int GetSortOrder()
	{
		return sortOrder;
	}

	public void SetSortOrder(int value)
	{
		sortOrder = value;
	}
}
