/// <summary>
/// Fills rectangular regions of one colour kind into an integer bitmap. For each destination kind,
/// the regions are clipped to a mask cell once and cached as a SpanSet. Rasterize then writes the
/// source colour over each clipped span. The constructor counts regions per kind so that
/// CollectSpans can size its arrays before it filters.
/// </summary>
internal sealed class ScanlineRasterizer : TransformBase
{
	private int[] lefts;
	private int[] tops;
	private int[] rights;
	private int[] bottoms;
	private int[] counts;
	private SpanSet[] spanSets;
	private bool[] kindHasSpans;
	public ScanlineRasterizer(CoordinateToken[] rect, int totalColors) : base(rect, totalColors)
	{
		int length = rect.Length;
		this.counts = new int[totalColors];
		this.spanSets = new SpanSet[totalColors];
		this.kindHasSpans = new bool[totalColors];
		for (int i = length - 1; i >= 0; i--)
		{
			// Kind must be below totalColors, because it is used directly as an index.
			counts[rect[i].Kind]++;
		}
	}

	internal override bool Rasterize(IntMatrix bitmap, QuadTreeNode mask, int sourceColor, int destColor)
	{
		int column;
		int row;
		int spanWidth;
		int index;
		int rowSkip;
		SpanSet spans;
		int originX = bitmap.originX;
		int originY = bitmap.originY;
		int stride = bitmap.stride;
		int height = bitmap.height;
		int[] pixels = bitmap.Data();
		int left = 0;
		int top = 0;
		int right = 0;
		int bottom = 0;
		// Spans for each destination kind are collected only on the first call and reused after
		// that.
		if (!this.prepared[destColor])
		{
			this.CollectSpans(mask, sourceColor, destColor);
			this.prepared[destColor] = true;
		}
		if (!this.kindHasSpans[destColor])
		{
			return false;
		}
		// The SpanSet found for the bitmap origin holds span coordinates relative to its offset.
		// Subtracting that offset moves the origin into the same space.
		spans = (SpanSet)this.spanSets[destColor].Locate(originX, originY);
		int[] spanLefts = spans.Lefts;
		int[] spanTops = spans.Tops;
		int[] spanRights = spans.Rights;
		int[] spanBottoms = spans.Bottoms;
		originX -= spans.OffsetX;
		originY -= spans.OffsetY;
		for (int i = spanLefts.Length - 1; i >= 0; i--)
		{
			// Left and top are clamped to [0, stride] and [0, height], while right and bottom are
			// clamped to [-1, stride-1] and [-1, height-1].
			left = spanLefts[i] - originX;
			if (left < 0)
			{
				left = 0;
			}
			else if (left >= stride)
			{
				left = stride;
			}
			top = spanTops[i] - originY;
			if (top < 0)
			{
				top = 0;
			}
			else if (top >= height)
			{
				top = height;
			}
			right = spanRights[i] - originX;
			if (right < 0)
			{
				right = -1;
			}
			else if (right >= stride)
			{
				right = stride - 1;
			}
			bottom = spanBottoms[i] - originY;
			if (bottom < 0)
			{
				bottom = -1;
			}
			else if (bottom >= height)
			{
				bottom = height - 1;
			}
			// The fill starts at the bottom-right pixel and walks backwards. For example, with
			// stride 10, left 2, right 4, top 1 and bottom 3, the index starts at 34 and writes
			// 34, 33 and 32. It ends at 31, and subtracting rowSkip 7 reaches 24, the right end of
			// row 2.
			index = stride * bottom + right;
			spanWidth = right - left;
			rowSkip = stride - spanWidth - 1;
			for (row = bottom - top; row >= 0; row--)
			{
				for (column = spanWidth; column >= 0; column--)
				{
					pixels[index] = sourceColor;
					index--;
				}
				index -= rowSkip;
			}
		}
		return true;
	}

	/// <summary>
	/// Returns a string that represents the current object.
	/// </summary>
	/// <returns>
	/// A string that represents the current object.
	/// </returns>
	public override string ToString()
	{
		return StringResolver.Decode(-75510398);
	}

	internal override void CollectSpans(QuadTreeNode mask, int sourceColor, int destColor)
	{
		// The number of regions of this kind is an upper bound, since only regions that overlap
		// the cell are kept. The final count goes to SpanSet.
		int count = counts[destColor];
		lefts = new int[count];
		tops = new int[count];
		rights = new int[count];
		bottoms = new int[count];
		count = 0;
		int regionCount = base.regions.Length;
		int cellX = mask.CellX;
		int cellY = mask.CellY;
		int width = mask.Width;
		int height = mask.Height;
		CoordinateToken[] regions = base.regions;
		for (int i = regionCount - 1; i >= 0; i--)
		{
			if (regions[i].Kind == destColor)
			{
				int left = regions[i].Left;
				int top = regions[i].Top;
				// Right and Bottom are extents added to the origin, so Left 5 with Right 3 covers
				// columns 5 to 7.
				int right = regions[i].Right + left - 1;
				int bottom = regions[i].Bottom + top - 1;
				// Overlap test against the cell that spans cellX to cellX+width-1 and cellY to
				// cellY+height-1.
				if (left <= cellX + width - 1 && top <= cellY + height - 1 && right >= cellX && bottom >= cellY)
				{
					// The span is moved to cell-local coordinates, then clamped to the cell's
					// bounds.
					left -= cellX;
					right -= cellX;
					top -= cellY;
					bottom -= cellY;
					if (left < 0)
					{
						left = 0;
					}
					if (top < 0)
					{
						top = 0;
					}
					if (right > width - 1)
					{
						right = width - 1;
					}
					if (bottom > height - 1)
					{
						bottom = height - 1;
					}
					lefts[count] = left;
					tops[count] = top;
					rights[count] = right;
					bottoms[count] = bottom;
					count++;
				}
			}
		}
		if (count == 0)
		{
			hasSpans = false;
		}
		else
		{
			hasSpans = true;
		}
		kindHasSpans[destColor] = hasSpans;
		spanSets[destColor] = new SpanSet(mask, lefts, tops, rights, bottoms, count);
	}
}
