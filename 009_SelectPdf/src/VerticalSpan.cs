/*
 * Models a vertical extent as a start and a non-negative length, with an overlap test and a merge
 * of two overlapping extents.
 */
using System;
using System.Drawing;

internal sealed partial class VerticalSpan
{
	private float start;
	private float length;
	/// <summary>
	/// The constructor and SetLength both reject a negative length, so a span never holds one; the
	/// start may be any value.
	/// </summary>
	public VerticalSpan(float start, float length)
	{
		if (length < 0f)
		{
			throw new ArgumentOutOfRangeException(StringResolver.Decode(-75621133), length, StringResolver.Decode(-75602487));
		}
		SetStart(start);
		SetLength(length);
	}
	public float Start()
	{
		return start;
	}
	public void SetStart(float value)
	{
		start = value;
	}
	public float Length()
	{
		return length;
	}
	public void SetLength(float value)
	{
		if (value < 0f)
		{
			throw new ArgumentOutOfRangeException(StringResolver.Decode(-75621234), value, StringResolver.Decode(-75602458));
		}
		length = value;
	}
	/// <summary>
	/// Throws unless the spans overlap. For example, (2, 3) covers 2 to 5 and (4, 6) covers 4 to
	/// 10, so they merge into start 2, length 8.
	/// </summary>
	public static VerticalSpan Union(VerticalSpan first, VerticalSpan second)
	{
		if (first == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75621243));
		}
		if (second == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75621232));
		}
		if (!first.Overlaps(second))
		{
			throw new ArgumentException(StringResolver.Decode(-75602517));
		}
		VerticalSpan union = new VerticalSpan();
		float top = Math.Min(first.Start(), second.Start());
		float height = Math.Max(first.Start() + first.Length(), second.Start() + second.Length()) - top;
		union.SetStart(top);
		union.SetLength(height);
		return union;
	}
	public bool Overlaps(VerticalSpan other)
	{
		if (other == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75621201));
		}
		// Maps each span to a one-unit-wide rectangle at x 0 and uses RectangleF.IntersectsWith,
		// so spans that only touch, such as 0 to 10 and 10 to 20, do not overlap.
		float x = 0f;
		float y = Start();
		RectangleF rectangleF = new RectangleF(x, y, 1f, Length());
		RectangleF rectangleF2 = new RectangleF(0f, other.Start(), 1f, other.Length());
		return rectangleF.IntersectsWith(rectangleF2);
	}
}
