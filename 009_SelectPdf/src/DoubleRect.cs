/*
 * Axis-aligned rectangle in double precision, stored as a minimum corner plus spans. One shared
 * empty value, with infinite origin and negative infinite spans, stands for no area. Queries check
 * IsEmpty first, and most mutators throw on it, while Intersect, Union and Inflate can produce it.
 * Instance methods change the struct in place; the static overloads work on a copy passed by value
 * and return that copy. It converts implicitly to the System.Drawing rectangle types.
 */
using System;
using System.Drawing;
using System.Diagnostics;
using System.Security;
internal struct DoubleRect : IFormattable
{
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	internal double MinX;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	internal double MinY;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	internal double SpanX;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	internal double SpanY;

	/// <summary>
	/// Built once by the static constructor; IsEmpty recognizes it only through its negative SpanX.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private static readonly DoubleRect EmptyRect;

	static DoubleRect()
	{
		EmptyRect = CreateEmpty();
	}

	/// <summary>
	/// An undefined size gives the empty rectangle and the location is ignored.
	/// </summary>
	public DoubleRect(PointD location, Extent size)
	{
		if (size.IsUndefined())
		{
			this = EmptyRect;
			return;
		}
		MinX = location.X;
		MinY = location.Y;
		SpanX = size.aspb;
		SpanY = size.aspc;
	}

	public DoubleRect(double x, double y, double width, double height)
	{
		// Negative spans are refused here, because a negative SpanX would otherwise read as empty.
		if (width < 0.0 || height < 0.0)
		{
			throw new ArgumentException(StringResolver.Decode(-75899366));
		}
		MinX = x;
		MinY = y;
		SpanX = width;
		SpanY = height;
	}

	/// <summary>
	/// Normalizes two corners given in any order: (5,1) and (2,4) give MinX 2, MinY 1 and spans of
	/// 3 and 3.
	/// </summary>
	public DoubleRect(PointD first, PointD second)
	{
		MinX = Math.Min(first.X, second.X);
		MinY = Math.Min(first.Y, second.Y);
		SpanX = Math.Max(Math.Max(first.X, second.X) - MinX, 0.0);
		SpanY = Math.Max(Math.Max(first.Y, second.Y) - MinY, 0.0);
	}

	/// <summary>
	/// Places a rectangle of the given size at the origin, or gives the empty one when the size is
	/// undefined.
	/// </summary>
	public DoubleRect(Extent size)
	{
		if (size.IsUndefined())
		{
			this = EmptyRect;
			return;
		}
		double num = 0.0;
		double num2 = num;
		MinY = num;
		MinX = num2;
		SpanX = size.GetWidth();
		SpanY = size.GetHeight();
	}

	/// <summary>
	/// An empty rectangle reports negative infinity here rather than the sum of its infinite
	/// fields.
	/// </summary>
	public double Bottom()
	{
		if (IsEmpty())
		{
			return double.NegativeInfinity;
		}
		return MinY + SpanY;
	}

	public PointD BottomLeft()
	{
		return new PointD(Left(), Bottom());
	}

	public PointD BottomRight()
	{
		return new PointD(Right(), Bottom());
	}

	public static DoubleRect Empty()
	{
		return EmptyRect;
	}

	public double Height()
	{
		return SpanY;
	}

	public void SetHeight(double height)
	{
		if (IsEmpty())
		{
			throw new InvalidOperationException(StringResolver.Decode(-75899344));
		}
		if (height >= 0.0)
		{
			SpanY = height;
			return;
		}
		throw new ArgumentException(StringResolver.Decode(-75898927));
	}

	/// <summary>
	/// Only SpanX is tested, so a rectangle of zero width is still non-empty and its edges still
	/// count.
	/// </summary>
	public bool IsEmpty()
	{
		return SpanX < 0.0;
	}

	public double Left()
	{
		return MinX;
	}

	public PointD TopLeft()
	{
		return new PointD(MinX, MinY);
	}

	public void SetLocation(PointD location)
	{
		if (!IsEmpty())
		{
			MinX = location.X;
			MinY = location.Y;
			return;
		}
		throw new InvalidOperationException(StringResolver.Decode(-75899344));
	}

	public double Right()
	{
		if (IsEmpty())
		{
			return double.NegativeInfinity;
		}
		return MinX + SpanX;
	}

	/// <summary>
	/// An empty rectangle returns the unset extent instead of its infinite spans.
	/// </summary>
	public Extent Size()
	{
		if (IsEmpty())
		{
			return Extent.GetUnset();
		}
		return new Extent(SpanX, SpanY);
	}

	/// <summary>
	/// An undefined size empties even a non-empty rectangle; otherwise an empty rectangle cannot be
	/// resized.
	/// </summary>
	public void SetSize(Extent size)
	{
		if (size.IsUndefined())
		{
			this = EmptyRect;
			return;
		}
		if (!IsEmpty())
		{
			SpanX = size.aspb;
			SpanY = size.aspc;
			return;
		}
		throw new InvalidOperationException(StringResolver.Decode(-75899344));
	}

	public double Top()
	{
		return MinY;
	}

	public PointD TopLeftPoint()
	{
		return new PointD(Left(), Top());
	}

	public PointD TopRight()
	{
		return new PointD(Right(), Top());
	}

	public double Width()
	{
		return SpanX;
	}

	public void SetWidth(double width)
	{
		if (IsEmpty())
		{
			throw new InvalidOperationException(StringResolver.Decode(-75899344));
		}
		if (width >= 0.0)
		{
			SpanX = width;
			return;
		}
		throw new ArgumentException(StringResolver.Decode(-75898889));
	}

	public double X()
	{
		return MinX;
	}

	public void SetLeft(double x)
	{
		if (!IsEmpty())
		{
			MinX = x;
			return;
		}
		throw new InvalidOperationException(StringResolver.Decode(-75899344));
	}

	public double Y()
	{
		return MinY;
	}

	public void SetY(double y)
	{
		if (!IsEmpty())
		{
			MinY = y;
			return;
		}
		throw new InvalidOperationException(StringResolver.Decode(-75899344));
	}

	/// <summary>
	/// Each double is truncated toward zero by the int cast; for example, X 2.9 becomes 2.
	/// </summary>
	public static implicit operator Rectangle(DoubleRect rect)
	{
		return new Rectangle((int)rect.X(), (int)rect.Y(), (int)rect.Width(), (int)rect.Height());
	}

	public static implicit operator RectangleF(DoubleRect rect)
	{
		return new RectangleF((float)rect.X(), (float)rect.Y(), (float)rect.Width(), (float)rect.Height());
	}

	public bool ContainsPoint(PointD point)
	{
		return ContainsXY(point.X, point.Y);
	}

	public bool ContainsXY(double x, double y)
	{
		if (IsEmpty())
		{
			return false;
		}
		return ContainsCoordinates(x, y);
	}

	public bool Contains(DoubleRect rect)
	{
		if (IsEmpty())
		{
			return false;
		}
		if (rect.IsEmpty())
		{
			return false;
		}
		if (MinX <= rect.MinX && MinY <= rect.MinY && MinX + SpanX >= rect.MinX + rect.SpanX)
		{
			return MinY + SpanY >= rect.MinY + rect.SpanY;
		}
		return false;
	}

	/// <summary>
	/// Edges are inclusive. The test x - SpanX &lt;= MinX is the same as x &lt;= MinX + SpanX, so a
	/// point on the right or bottom border counts as inside.
	/// </summary>
	private bool ContainsCoordinates(double x, double y)
	{
		if (x >= MinX && x - SpanX <= MinX && y >= MinY)
		{
			return y - SpanY <= MinY;
		}
		return false;
	}

	private static DoubleRect CreateEmpty()
	{
		DoubleRect result = new DoubleRect
		{
			MinX = double.PositiveInfinity,
			MinY = double.PositiveInfinity,
			SpanX = double.NegativeInfinity,
			SpanY = double.NegativeInfinity
		};
		return result;
	}

	/// <summary>
	/// All empty rectangles are equal whatever their fields hold. Non-empty ones compare each field
	/// with double.Equals, which also treats two NaNs as equal.
	/// </summary>
	public static bool AreEqual(DoubleRect first, DoubleRect second)
	{
		if (!first.IsEmpty())
		{
			if (!first.X().Equals(second.X()))
			{
				return false;
			}
			if (!first.Y().Equals(second.Y()))
			{
				return false;
			}
			if (!first.Width().Equals(second.Width()))
			{
				return false;
			}
			return first.Height().Equals(second.Height());
		}
		return second.IsEmpty();
	}

	public override bool Equals(object obj)
	{
		if (obj == null || !(obj is DoubleRect))
		{
			return false;
		}
		DoubleRect other = (DoubleRect)obj;
		return AreEqual(this, other);
	}

	public bool IsEqualTo(DoubleRect other)
	{
		return AreEqual(this, other);
	}

	/// <summary>
	/// Returns 0 for every empty rectangle, in line with AreEqual treating all of them as one
	/// value.
	/// </summary>
	public override int GetHashCode()
	{
		if (IsEmpty())
		{
			return 0;
		}
		double x = X();
		double y = Y();
		double width = Width();
		double height = Height();
		return x.GetHashCode() ^ y.GetHashCode() ^ width.GetHashCode() ^ height.GetHashCode();
	}

	public void InflateBySize(Extent size)
	{
		Inflate(size.aspb, size.aspc);
	}

	/// <summary>
	/// Grows by the given amounts on every side, so each span gains twice the amount: a 10x4 box at
	/// (0,0) inflated by (1,2) becomes 12x8 at (-1,-2). Negative amounts shrink it, and a span that
	/// drops below zero collapses it to the empty value.
	/// </summary>
	public void Inflate(double width, double height)
	{
		if (!IsEmpty())
		{
			MinX -= width;
			MinY -= height;
			SpanX += width;
			SpanX += width;
			SpanY += height;
			SpanY += height;
			if (SpanX < 0.0 || SpanY < 0.0)
			{
				this = EmptyRect;
			}
			return;
		}
		throw new InvalidOperationException(StringResolver.Decode(-75898988));
	}

	public static DoubleRect Inflated(DoubleRect rect, Extent size)
	{
		rect.Inflate(size.aspb, size.aspc);
		return rect;
	}

	public static DoubleRect Inflated(DoubleRect rect, double width, double height)
	{
		rect.Inflate(width, height);
		return rect;
	}

	/// <summary>
	/// Keeps only the overlap: horizontal ranges [0,10] and [5,15] give left 5 and width 10 - 5 =
	/// 5. Rectangles that only touch give a zero span; disjoint ones make this rectangle empty.
	/// </summary>
	public void Intersect(DoubleRect rect)
	{
		if (IntersectsWith(rect))
		{
			double left = Math.Max(Left(), rect.Left());
			double top = Math.Max(Top(), rect.Top());
			SpanX = Math.Max(Math.Min(Right(), rect.Right()) - left, 0.0);
			SpanY = Math.Max(Math.Min(Bottom(), rect.Bottom()) - top, 0.0);
			MinX = left;
			MinY = top;
		}
		else
		{
			this = Empty();
		}
	}

	public static DoubleRect Intersect(DoubleRect first, DoubleRect second)
	{
		first.Intersect(second);
		return first;
	}

	/// <summary>
	/// Edges are inclusive, so rectangles that share only a border count as intersecting.
	/// </summary>
	public bool IntersectsWith(DoubleRect rect)
	{
		if (IsEmpty() || rect.IsEmpty())
		{
			return false;
		}
		if (!(rect.Left() <= Right()))
		{
			return false;
		}
		if (!(rect.Right() >= Left()))
		{
			return false;
		}
		if (rect.Top() <= Bottom())
		{
			return rect.Bottom() >= Top();
		}
		return false;
	}

	public void Offset(Vector2D offset)
	{
		if (!IsEmpty())
		{
			MinX += offset.X;
			MinY += offset.asyg;
			return;
		}
		throw new InvalidOperationException(StringResolver.Decode(-75898988));
	}

	public void Offset(double offsetX, double offsetY)
	{
		if (!IsEmpty())
		{
			MinX += offsetX;
			MinY += offsetY;
			return;
		}
		throw new InvalidOperationException(StringResolver.Decode(-75898988));
	}

	public static DoubleRect Offset(DoubleRect rect, Vector2D offset)
	{
		rect.Offset(offset.GetX(), offset.GetY());
		return rect;
	}

	public static DoubleRect Offset(DoubleRect rect, double offsetX, double offsetY)
	{
		rect.Offset(offsetX, offsetY);
		return rect;
	}

	/// <summary>
	/// Unlike AreEqual, this compares the raw fields directly; two empty values match because both
	/// hold the same infinities.
	/// </summary>
	public static bool operator ==(DoubleRect first, DoubleRect second)
	{
		if (first.X() == second.X() && first.Y() == second.Y() && first.Width() == second.Width())
		{
			return first.Height() == second.Height();
		}
		return false;
	}

	public static bool operator !=(DoubleRect first, DoubleRect second)
	{
		return !(first == second);
	}

	/// <summary>
	/// Scales the origin and the spans. A negative factor flips the span, so the origin moves to
	/// the other edge to keep the span non-negative. Example: MinX 2, SpanX 3 and scaleX -1 give
	/// MinX -2 and SpanX -3, then MinX -5 and SpanX 3, covering -5 to -2. An empty rectangle is
	/// left unchanged.
	/// </summary>
	public void Scale(double scaleX, double scaleY)
	{
		if (!IsEmpty())
		{
			MinX *= scaleX;
			MinY *= scaleY;
			SpanX *= scaleX;
			SpanY *= scaleY;
			if (scaleX < 0.0)
			{
				MinX += SpanX;
				SpanX *= -1.0;
			}
			if (scaleY < 0.0)
			{
				MinY += SpanY;
				SpanY *= -1.0;
			}
		}
	}

	/// <summary>
	/// The format and provider are ignored.
	/// </summary>
	string IFormattable.ToString(string format, IFormatProvider provider)
	{
		return ToString();
	}

	/// <summary>
	/// Grows to cover both rectangles. An empty argument leaves this one unchanged, and an empty
	/// receiver simply takes the argument. An infinite span on either side stays infinite.
	/// </summary>
	public void Union(DoubleRect rect)
	{
		if (!IsEmpty())
		{
			if (!rect.IsEmpty())
			{
				double left = Math.Min(Left(), rect.Left());
				double top = Math.Min(Top(), rect.Top());
				if (rect.Width() == double.PositiveInfinity || Width() == double.PositiveInfinity)
				{
					SpanX = double.PositiveInfinity;
				}
				else
				{
					double right = Math.Max(Right(), rect.Right());
					SpanX = Math.Max(right - left, 0.0);
				}
				if (rect.Height() == double.PositiveInfinity || Height() == double.PositiveInfinity)
				{
					SpanY = double.PositiveInfinity;
				}
				else
				{
					double bottom = Math.Max(Bottom(), rect.Bottom());
					SpanY = Math.Max(bottom - top, 0.0);
				}
				MinX = left;
				MinY = top;
			}
		}
		else
		{
			this = rect;
		}
	}

	public static DoubleRect Union(DoubleRect first, DoubleRect second)
	{
		first.Union(second);
		return first;
	}

	/// <summary>
	/// The point becomes a zero-size rectangle, so an empty rectangle turns into exactly that
	/// point.
	/// </summary>
	public void IncludePoint(PointD point)
	{
		Union(new DoubleRect(point, point));
	}

	public static DoubleRect IncludePoint(DoubleRect rect, PointD point)
	{
		rect.Union(new DoubleRect(point, point));
		return rect;
	}
}
