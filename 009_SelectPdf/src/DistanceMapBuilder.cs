/// <summary>
/// Fills a per-layer integer mask for a tile, writing the given value into cells covered by each
/// region token of that layer. When the node has neighbours, it widens the marks with a
/// moving-maximum pass over rows and then over columns. FillResultTile builds a layer's mask once,
/// guarded by the inherited prepared flags, then copies the target's window out of it. The mask,
/// maxima and line buffers are reused across calls and reallocated only when too small.
/// </summary>
internal sealed class DistanceMapBuilder : TransformBase {
	private WrapperBase source;

	/// <summary>
	/// One row-major mask per layer, with the node width as the stride.
	/// </summary>
	private int[][] masks;

	/// <summary>
	/// Window maxima for cells at even absolute positions of the current row or column; oddMaxima
	/// holds the odd ones.
	/// </summary>
	private int[] evenMaxima;

	private int[] oddMaxima;

	/// <summary>
	/// One row or column copied out with zero padding on both sides, so windows near the edges read
	/// zeros instead of running off the array.
	/// </summary>
	private int[] lineBuffer;

	/// <summary>
	/// Reflects only the most recent BuildTileMask call; FillResultTile keeps it per layer in
	/// layerCoverage.
	/// </summary>
	private bool hasCoverage;

	/// <summary>
	/// Coverage of each layer's mask; FillResultTile returns false without copying when it is clear.
	/// </summary>
	private bool[] layerCoverage;

	public DistanceMapBuilder(CoordinateToken[] regionList, int layerCount, WrapperBase bounds)
		: base(regionList, layerCount)
	{
		masks = new int[layerCount][];
		layerCoverage = new bool[layerCount];
		source = bounds;
	}

	internal override bool FillResultTile(IntMatrix target, QuadTreeNode node, int value, int layer)
	{
		int left = target.X;
		int top = target.Y;
		int width = target.Width;
		int height = target.Height;
		int stride = node.Width;
		int[] output = (int[])target.GetValue();
		if (!prepared[layer])
		{
			BuildTileMask(node, value, layer);
			layerCoverage[layer] = hasCoverage;
			prepared[layer] = true;
		}
		if (!layerCoverage[layer])
		{
			return false;
		}
		int[] mask = masks[layer];
		// Copies backwards from the bottom-right target cell. Example: stride 10 with a 3x2 target
		// at (2,1) starts at (1+2-1)*10+2+3-1 = 24, writing output index 5. After three cells the
		// index is 21; minus rowSkip 7 it is 14, the right cell of row 1.
		int sourceIndex = (top + height - 1) * stride + left + width - 1;
		int targetIndex = width * height - 1;
		int rowSkip = stride - width;
		for (int row = height; row > 0; row--)
		{
			for (int column = width; column > 0; column--)
			{
				output[targetIndex] = mask[sourceIndex];
				sourceIndex--;
				targetIndex--;
			}
			sourceIndex -= rowSkip;
		}
		return true;
	}

	public override string ToString()
	{
		return StringResolver.Decode(-75510398);
	}

	internal override void BuildTileMask(QuadTreeNode node, int value, int layer)
	{
		CoordinateToken[] tokens = regions;
		int tileX = node.CellX;
		int tileY = node.CellY;
		int width = node.Width;
		int height = node.Height;
		// The longest side sizes both parity buffers and the line buffer.
		int largest = width > height ? width : height;
		int[] mask;
		if (masks[layer] == null || masks[layer].Length < width * height)
		{
			masks[layer] = new int[width * height];
			mask = masks[layer];
		}
		else
		{
			mask = masks[layer];
			for (int k = width * height - 1; k >= 0; k--)
			{
				mask[k] = 0;
			}
		}
		// (largest+1)/2 fits the larger parity class; for example, a side of 7 has 4 cells of one
		// parity and 3 of the other.
		if (evenMaxima == null || evenMaxima.Length < (largest + 1) / 2)
		{
			evenMaxima = new int[(largest + 1) / 2];
		}
		if (oddMaxima == null || oddMaxima.Length < (largest + 1) / 2)
		{
			oddMaxima = new int[(largest + 1) / 2];
		}
		hasCoverage = false;
		// Every token writes the same value into the cells it covers, so the visiting order does
		// not change the mask.
		for (int index = tokens.Length - 1; index >= 0; index--)
		{
			if (tokens[index].Kind != layer)
			{
				continue;
			}
			if (tokens[index].IsSimple)
			{
				// Uses the source wrapper's extent rather than the token's; Right and Bottom act
				// as width and height.
				int left = source.Index();
				int top = source.Position();
				int right = left + source.Right() - 1;
				int bottom = top + source.Bottom() - 1;
				if (left <= tileX + width && top <= tileY + height && right >= tileX && bottom >= tileY)
				{
					left -= tileX;
					right -= tileX;
					top -= tileY;
					bottom -= tileY;
					int skipX = 0;
					int skipY = 0;
					// skipX and skipY count the clipped cells, so samples are read from the
					// matching offset.
					if (left < 0)
					{
						skipX = -left;
						left = 0;
					}
					if (top < 0)
					{
						skipY = -top;
						top = 0;
					}
					// Clips the far edge. Example: width 8 and left 5 give spanX 3 when right is
					// 10, and 2 when right is 6.
					int spanX = right > width - 1 ? width - left : right + 1 - left;
					int spanY = bottom > height - 1 ? height - top : bottom + 1 - top;
					IntMatrix rowData = new IntMatrix();
					// A sample counts as covered when it differs from the negated EmptyValue; hits
					// records whether any did.
					int empty = -ChunkBuffer.EmptyValue;
					int hits = 0;
					rowData.X = skipX;
					rowData.Width = spanX;
					rowData.Height = 1;
					int position = (top + spanY - 1) * width + left + spanX - 1;
					int rowSkip = width - spanX;
					for (int row = spanY; row > 0; row--)
					{
						// rowData is aimed at the source row that matches this mask row, and its
						// samples are read at column - 1 within the span.
						rowData.Y = skipY + row - 1;
						int[] data = rowData.Data();
						for (int column = spanX; column > 0; column--)
						{
							if (data[column - 1] != empty)
							{
								mask[position] = value;
								hits++;
							}
							position--;
						}
						position -= rowSkip;
					}
					if (hits != 0)
					{
						hasCoverage = true;
					}
				}
			}
			else if (tokens[index].IsExtended)
			{
				int left = tokens[index].Left;
				int top = tokens[index].Top;
				int right = tokens[index].Right + left - 1;
				int bottom = tokens[index].Bottom + top - 1;
				if (left <= tileX + width && top <= tileY + height && right >= tileX && bottom >= tileY)
				{
					// Coverage is set on any overlap, even when clipping leaves an empty span.
					hasCoverage = true;
					left -= tileX;
					right -= tileX;
					top -= tileY;
					bottom -= tileY;
					left = left < 0 ? 0 : left;
					top = top < 0 ? 0 : top;
					int spanX = right > width - 1 ? width - left : right + 1 - left;
					int spanY = bottom > height - 1 ? height - top : bottom + 1 - top;
					int position = (top + spanY - 1) * width + left + spanX - 1;
					int rowSkip = width - spanX;
					for (int row = spanY; row > 0; row--)
					{
						for (int column = spanX; column > 0; column--)
						{
							mask[position] = value;
							position--;
						}
						position -= rowSkip;
					}
				}
			}
			else
			{
				// Marks cells strictly within radius Z by squared distance. Example: centre (2,2)
				// and radius 2 mark (2,1) because 1 < 4, but not (2,0), since 4 is not less than
				// 4.
				int centerX = tokens[index].X - tileX;
				int centerY = tokens[index].Y - tileY;
				int radius = tokens[index].Z;
				int position = height * width - 1;
				for (int row = height - 1; row >= 0; row--)
				{
					for (int column = width - 1; column >= 0; column--)
					{
						if ((column - centerX) * (column - centerX) + (row - centerY) * (row - centerY) < radius * radius)
						{
							mask[position] = value;
							hasCoverage = true;
						}
						position--;
					}
				}
			}
		}
		if (node.HasNeighbors)
		{
			IDeviceCapabilities first = node.GetLastPoint();
			IDeviceCapabilities second = node.GetFirstPoint();
			// The line buffer must hold the longest side plus the largest lead or trail sum of
			// either direction. Example: sides 6 and 4 with sums 2 and 3 give 9 slots.
			int firstLead = first.GetOffsetX() + first.GetOffsetY();
			int firstTrail = first.GetLeftMargin() + first.GetRightMargin();
			int secondLead = second.GetOffsetX() + second.GetOffsetY();
			int secondTrail = second.GetLeftMargin() + second.GetRightMargin();
			firstLead = firstLead > firstTrail ? firstLead : firstTrail;
			secondLead = secondLead > secondTrail ? secondLead : secondTrail;
			firstLead = firstLead > secondLead ? firstLead : secondLead;
			lineBuffer = new int[largest + firstLead];
			if (hasCoverage)
			{
				ApplyMaxFilter(node, width, height, layer);
			}
		}
	}

	/// <summary>
	/// Filters each row, then each column, of the node's window. Cells at even and odd absolute
	/// positions use separate lead and trail lengths, taken from the first capability object for
	/// rows and the last for columns. All maxima for a line are computed before any are written
	/// back, so windows read unfiltered values. The pass then repeats on the four neighbours.
	/// </summary>
	private void ApplyMaxFilter(QuadTreeNode node, int stride, int rows, int layer)
	{
		int originX = node.OriginX;
		int originY = node.OriginY;
		int width = node.Width;
		int height = node.Height;
		int maximum = 0;
		int[] mask = masks[layer];
		int[] evenValues = evenMaxima;
		int[] oddValues = oddMaxima;
		int[] line = lineBuffer;
		if (!node.HasNeighbors)
		{
			return;
		}
		IDeviceCapabilities horizontal = node.GetFirstPoint();
		int evenLead = horizontal.GetOffsetX();
		int oddLead = horizontal.GetLeftMargin();
		int evenTrail = horizontal.GetOffsetY();
		int oddTrail = horizontal.GetRightMargin();
		int evenWindow = evenLead + evenTrail + 1;
		int oddWindow = oddLead + oddTrail + 1;
		// Parity is 1 when the node starts at an odd absolute column. With an odd width, the class
		// holding the first cell gets the extra slot: width 5 at an even CellX gives even slots
		// 0..2 and odd slots 0..1.
		int parity = node.CellX % 2;
		int evenLast;
		int oddLast;
		if (node.Width % 2 == 0)
		{
			evenLast = width / 2 - 1;
			oddLast = evenLast;
		}
		else if (parity == 0)
		{
			evenLast = (width + 1) / 2 - 1;
			oddLast = width / 2 - 1;
		}
		else
		{
			oddLast = (width + 1) / 2 - 1;
			evenLast = width / 2 - 1;
		}
		// The edges are zeroed once per pass; each row copy then overwrites the middle.
		int padding = evenLead > oddLead ? evenLead : oddLead;
		int tail = evenTrail > oddTrail ? evenTrail : oddTrail;
		for (int k = padding - 1; k >= 0; k--)
		{
			line[k] = 0;
		}
		for (int k = padding + width - 1 + tail; k >= width; k--)
		{
			line[k] = 0;
		}
		// Example: stride 10, origin (0,0), width 4 and height 3 give 33; the decrement makes the
		// first row end at 23.
		int rowEnd = (originY + height) * stride + originX + width - 1;
		for (int row = height - 1; row >= 0; row--)
		{
			rowEnd -= stride;
			int from = rowEnd;
			int to = width - 1 + padding;
			for (int count = width; count > 0; count--)
			{
				line[to] = mask[from];
				from--;
				to--;
			}
			// Window for even slot s reads line positions parity+2s-evenLead through
			// parity+2s+evenTrail, shifted by padding. Example: padding 1, parity 0, slot 2,
			// evenTrail 1 starts at 6.
			int start = padding + parity + 2 * evenLast + evenTrail;
			for (int slot = evenLast; slot >= 0; slot--)
			{
				int cursor = start;
				for (int step = evenWindow; step > 0; step--)
				{
					int sample = line[cursor];
					if (sample > maximum)
					{
						maximum = sample;
					}
					cursor--;
				}
				evenValues[slot] = maximum;
				// maximum restarts at 0, so no stored result is below 0.
				maximum = 0;
				start -= 2;
			}
			start = padding - parity + 2 * oddLast + 1 + oddTrail;
			for (int slot = oddLast; slot >= 0; slot--)
			{
				int cursor = start;
				for (int step = oddWindow; step > 0; step--)
				{
					int sample = line[cursor];
					if (sample > maximum)
					{
						maximum = sample;
					}
					cursor--;
				}
				oddValues[slot] = maximum;
				maximum = 0;
				start -= 2;
			}
			from = rowEnd;
			for (int slot = oddLast; slot >= 0; slot--)
			{
				mask[from] = oddValues[slot];
				from--;
			}
			for (int slot = evenLast; slot >= 0; slot--)
			{
				mask[from] = evenValues[slot];
				from--;
			}
		}
		// Same scheme along columns, using the last capability object, CellY parity and stride
		// steps.
		IDeviceCapabilities vertical = node.GetLastPoint();
		evenLead = vertical.GetOffsetX();
		oddLead = vertical.GetLeftMargin();
		evenTrail = vertical.GetOffsetY();
		oddTrail = vertical.GetRightMargin();
		evenWindow = evenLead + evenTrail + 1;
		oddWindow = oddLead + oddTrail + 1;
		parity = node.CellY % 2;
		if (node.Height % 2 == 0)
		{
			evenLast = height / 2 - 1;
			oddLast = evenLast;
		}
		else if (node.CellY % 2 == 0)
		{
			evenLast = (height + 1) / 2 - 1;
			oddLast = height / 2 - 1;
		}
		else
		{
			oddLast = (height + 1) / 2 - 1;
			evenLast = height / 2 - 1;
		}
		padding = evenLead > oddLead ? evenLead : oddLead;
		tail = evenTrail > oddTrail ? evenTrail : oddTrail;
		for (int k = padding - 1; k >= 0; k--)
		{
			line[k] = 0;
		}
		for (int k = padding + height - 1 + tail; k >= height; k--)
		{
			line[k] = 0;
		}
		int columnEnd = (originY + height - 1) * stride + originX + width;
		for (int column = width - 1; column >= 0; column--)
		{
			columnEnd--;
			int from = columnEnd;
			int to = height - 1 + padding;
			for (int count = height; count > 0; count--)
			{
				line[to] = mask[from];
				from -= stride;
				to--;
			}
			int start = padding + parity + 2 * evenLast + evenTrail;
			for (int slot = evenLast; slot >= 0; slot--)
			{
				int cursor = start;
				for (int step = evenWindow; step > 0; step--)
				{
					int sample = line[cursor];
					if (sample > maximum)
					{
						maximum = sample;
					}
					cursor--;
				}
				evenValues[slot] = maximum;
				maximum = 0;
				start -= 2;
			}
			start = padding - parity + 2 * oddLast + 1 + oddTrail;
			for (int slot = oddLast; slot >= 0; slot--)
			{
				int cursor = start;
				for (int step = oddWindow; step > 0; step--)
				{
					int sample = line[cursor];
					if (sample > maximum)
					{
						maximum = sample;
					}
					cursor--;
				}
				oddValues[slot] = maximum;
				maximum = 0;
				start -= 2;
			}
			from = columnEnd;
			for (int slot = oddLast; slot >= 0; slot--)
			{
				mask[from] = oddValues[slot];
				from -= stride;
			}
			for (int slot = evenLast; slot >= 0; slot--)
			{
				mask[from] = evenValues[slot];
				from -= stride;
			}
		}
		// Each neighbour is filtered with its own geometry but the same mask and buffers; a node
		// without neighbours returns at the top.
		if (node.HasNeighbors)
		{
			ApplyMaxFilter(node.SouthNeighbor(), stride, rows, layer);
			ApplyMaxFilter(node.WestNeighbor(), stride, rows, layer);
			ApplyMaxFilter(node.EastNeighbor(), stride, rows, layer);
			ApplyMaxFilter(node.NorthNeighbor(), stride, rows, layer);
		}
	}
}
