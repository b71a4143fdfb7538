/*
 * Holds a text string with its bounding rectangle. Top and Height read and write the rectangle's Y
 * and height directly, while IsLocked is always false and SetSelected does nothing.
 */
using System.Drawing;

#pragma warning disable 1591 // disable warning for missing XML code comments

internal sealed class TextElement5 : LineItem
{
#pragma warning disable IDE1006 // Naming Styles
	private RectangleF bounds;

	private string text;

	public float Top
	{
		get
		{
			var num = bounds.Y;
			return num;
		}
		set
		{
			bounds.Y = value;
		}
	}

	public float Height
	{
		get
		{
			var height = this.bounds.Height;
			return height;
		}
		set
		{
			bounds.Height = value;
		}
	}

	public bool IsLocked => false;

	public TextElement5(RectangleF rect, string name)
	{
		bounds = rect;
		text = name;
	}

	public string GetText()
	{
		var num = this.text;
		return num;
	}

	public void SetText(string value)
	{
		text = value;
	}

	public void SetSelected(bool value)
	{
	}
#pragma warning restore IDE1006 // Naming Styles
}
