/*
 * Holds one block of text: its bounds, line scale, font name and style, label, and a list of
 * TextElement2 items. Label, items and bounds have public getters, and every setter is internal.
 */
using System.Collections.Generic;
using System.Drawing;

public sealed class TextBlock
{
	private RectangleF bounds;

	private float lineScale;

	private string fontName;

	private FontStyle style;

	private string label;

	private List<TextElement2> items = new List<TextElement2>();

	public string Label()
	{
		return this.label;
	}

	internal void Label(string value)
	{
		this.label = value;
	}

	internal float LineScale()
	{
		return this.lineScale;
	}

	internal void LineScale(float value)
	{
		this.lineScale = value;
	}

	internal string FontName()
	{
		return this.fontName;
	}

	internal void FontName(string value)
	{
		this.fontName = value;
	}

	internal FontStyle Style()
	{
		return this.style;
	}

	internal void Style(FontStyle value)
	{
		this.style = value;
	}

	/// <summary>
	/// Returns the stored list, not a copy, so changes to it change this block.
	/// </summary>
	public List<TextElement2> Items()
	{
		return this.items;
	}

	internal void Items(List<TextElement2> value)
	{
		this.items = value;
	}

	public RectangleF Bounds()
	{
		return this.bounds;
	}

	internal void Bounds(RectangleF value)
	{
		this.bounds = value;
	}
}
