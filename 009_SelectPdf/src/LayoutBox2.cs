/*
 * Mutable holder for a box's bounds, its BoundsHolder3 and a size, each with a plain getter and
 * setter; Size is also public.
 */
using System.Drawing;

internal sealed class LayoutBox2
{
		private RectangleF bounds;

		private BoundsHolder3 style;

		public float Size;

		public RectangleF GetBounds()
		{
			return bounds;
		}

		public void SetBounds(RectangleF value)
		{
			bounds = value;
		}

		public BoundsHolder3 GetStyle()
		{
			return style;
		}

		public void SetStyle(BoundsHolder3 value)
		{
			style = value;
		}

		public float GetSize()
		{
			return Size;
		}

		public void SetSize(float value)
		{
			Size = value;
		}
	}
