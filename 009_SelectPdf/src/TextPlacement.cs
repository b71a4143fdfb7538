/*
 * Record of one text placement: transform, text, location, size and rotation, set once in the
 * constructor with no setters. The Matrix is stored and returned as given, so a change made to it
 * through one reference is seen by every holder.
 */
using System.Drawing;
using System.Drawing.Drawing2D;

#pragma warning disable 1591

internal sealed class TextPlacement
{
	private Matrix transform;

	private string text;

	private PointF location;

	private float size;

	private float rotation;

	public TextPlacement(Matrix a, string c, PointF e, float i, float p)
	{
		transform = a;
		text = c;
		location = e;
		size = i;
		rotation = p;
	}

	internal float GetRotation()
	{
		return rotation;
	}

	internal string GetText()
	{
		return text;
	}

	internal PointF GetLocation()
	{
		return location;
	}

	internal Matrix GetTransform()
	{
		return transform;
	}

	internal float GetSize()
	{
		return size;
	}
}
