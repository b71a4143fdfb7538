/*
 * Holds one piece of text together with its transform matrix, origin, advance width, height and
 * font, all fixed at construction and exposed through getters only.
 */
using System.Drawing;
using System.Drawing.Drawing2D;

internal sealed class TextRun
{
	private Matrix matrix;
	private string text;
	private PointF offset;
	private float width;
	private float height;
	private Font font;

	/// <summary>
	/// Matrix and Font are stored as references, so they are shared with the caller.
	/// </summary>
	public TextRun(Matrix matrix, string text, PointF offset, float width, float height, Font font)
	{
		this.matrix = matrix;
		this.text = text;
		this.offset = offset;
		this.width = width;
		this.height = height;
		this.font = font;
	}

	internal float GetHeight()
	{
		return height;
	}

	internal string GetText()
	{
		return text;
	}

	internal PointF GetOrigin()
	{
		return offset;
	}

	internal Matrix GetTransform()
	{
		return matrix;
	}

	internal float GetAdvance()
	{
		return width;
	}

	internal Font GetFont()
	{
		return font;
	}
}
