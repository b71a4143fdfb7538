/// <summary>
/// Converts rows of Y, Cb and Cr samples into packed three-byte RGB rows, using precomputed
/// fixed-point chroma tables and a lookup table from the shared DecoderContext. The constructor
/// picks single-row or two-row mode from context.ajqm and builds the tables, and Reset restarts the
/// row countdown. Transform is then called repeatedly and advances the caller's input and output
/// row indices by reference. In two-row mode each chroma row serves two luma rows, and each chroma
/// sample serves two adjacent luma samples. A converted row that does not fit the caller's output
/// waits in a spare buffer until the next call.
/// </summary>
internal sealed class YCbCrConverter : StreamCodec
{
	private DecoderContext _context;

	/// <summary>
	/// True when context.ajqm is 2: one input row index then covers luma rows 2n and 2n+1 but only
	/// chroma row n.
	/// </summary>
	private bool _twoRowsPerInput;

	private int[] _crToRed;

	private int[] _cbToBlue;

	private int[] _crToGreen;

	private int[] _cbToGreen;

	/// <summary>
	/// Receives the bottom row of a pair when the caller's output has room for only one row;
	/// _spareRowPending records that it must still be emitted.
	/// </summary>
	private byte[] _spareRow;

	private bool _spareRowPending;

	private int _rowWidth;

	/// <summary>
	/// Output rows still to produce. It is set from context.ajpi only in Reset, so Reset must run
	/// before the first Transform in two-row mode.
	/// </summary>
	private int _rowsLeft;

	public YCbCrConverter(DecoderContext context)
	{
		this._context = context;
		this.Finished = false;
		// Width in bytes used only to size the spare row and to copy it into the output.
		this._rowWidth = context.ajph * context.ajpj;
		if (context.ajqm == 2)
		{
			this._twoRowsPerInput = true;
			this._spareRow = new byte[this._rowWidth];
		}
		else
		{
			this._twoRowsPerInput = false;
		}
		this.BuildTables();
	}

	public override void Reset()
	{
		this._spareRowPending = false;
		this._rowsLeft = this._context.ajpi;
	}

	/// <summary>
	/// Dispatches on the mode fixed at construction; each call consumes at most one input row and
	/// produces one or two output rows.
	/// </summary>
	public override void Transform(LookupTable[] input, ref int inputRow, int inputRowCount, byte[][] output, ref int outputRow, int outputRowCount)
	{
		if (this._twoRowsPerInput)
		{
			this.ConvertRowPair(input, ref inputRow, output, ref outputRow, outputRowCount);
			return;
		}
		this.ConvertSingleRow(input, ref inputRow, output, ref outputRow);
	}

	private void ConvertSingleRow(LookupTable[] input, ref int inputRow, byte[][] output, ref int outputRow)
	{
		this.ConvertRow(input, inputRow, output, outputRow);
		outputRow++;
		inputRow++;
	}

	private void ConvertRowPair(LookupTable[] input, ref int inputRow, byte[][] output, ref int outputRow, int outputRowCount)
	{
		int rows;
		if (this._spareRowPending)
		{
			// A pending spare row is flushed first, producing one output row without reading any
			// input.
			BitMath.CopyByteRows(new byte[][] { this._spareRow }, 0, output, outputRow, 1, this._rowWidth);
			rows = 1;
			this._spareRowPending = false;
		}
		else
		{
			// The row count is capped by the rows left in the image and by the room left in the
			// caller's output (outputRowCount minus outputRow). For example, outputRow 9 of 10
			// leaves room for 1, so only the top row lands in output and the bottom row goes to
			// _spareRow.
			rows = 2;
			if (rows > this._rowsLeft)
			{
				rows = this._rowsLeft;
			}
			outputRowCount -= outputRow;
			if (rows > outputRowCount)
			{
				rows = outputRowCount;
			}
			byte[][] target = new byte[2][];
			target[0] = output[outputRow];
			if (rows > 1)
			{
				target[1] = output[outputRow + 1];
			}
			else
			{
				target[1] = this._spareRow;
				this._spareRowPending = true;
			}
			this.ConvertTwoRows(input, inputRow, target);
		}
		outputRow += rows;
		this._rowsLeft -= rows;
		// inputRow advances only once both rows of the pair have been emitted, so the call that
		// flushes the spare row is the one that moves on to the next input row.
		if (!this._spareRowPending)
		{
			inputRow++;
		}
	}

	/// <summary>
	/// Each chroma sample is shared by two horizontally adjacent luma samples. The red, green and
	/// blue offsets are computed once per pair and added to each luma value.
	/// </summary>
	private void ConvertRow(LookupTable[] input, int inputRow, byte[][] output, int outputRow)
	{
		int lumaIndex = 0;
		int cbIndex = 0;
		int crIndex = 0;
		int outIndex = 0;
		byte[] rangeLimit = this._context.ajqp;
		int rangeOffset = this._context.ajqq;
		int luma;
		int red;
		int green;
		int blue;
		for (int pairs = this._context.ajph >> 1; pairs > 0; pairs--)
		{
			int cb = input[1][inputRow][cbIndex];
			cbIndex++;
			int cr = input[2][inputRow][crIndex];
			crIndex++;
			red = this._crToRed[cr];
			// Green adds both chroma contributions in 16.16 fixed point before a single shift, so
			// rounding happens once; the 32768 half-unit bias is already folded into _cbToGreen.
			green = BitMath.ShiftRight(this._cbToGreen[cb] + this._crToGreen[cr], 16);
			blue = this._cbToBlue[cb];
			luma = input[0][inputRow][lumaIndex];
			lumaIndex++;
			// luma plus offset, shifted by context.ajqq, indexes context.ajqp, so negative sums
			// remain valid indices as long as they are not below -ajqq.
			output[outputRow][outIndex] = rangeLimit[rangeOffset + luma + red];
			output[outputRow][outIndex + 1] = rangeLimit[rangeOffset + luma + green];
			output[outputRow][outIndex + 2] = rangeLimit[rangeOffset + luma + blue];
			outIndex += 3;
			luma = input[0][inputRow][lumaIndex];
			lumaIndex++;
			output[outputRow][outIndex] = rangeLimit[rangeOffset + luma + red];
			output[outputRow][outIndex + 1] = rangeLimit[rangeOffset + luma + green];
			output[outputRow][outIndex + 2] = rangeLimit[rangeOffset + luma + blue];
			outIndex += 3;
		}
		// An odd sample count leaves one last luma sample, which takes the next chroma sample on
		// its own.
		if ((this._context.ajph & 1) != 0)
		{
			int cb = input[1][inputRow][cbIndex];
			int cr = input[2][inputRow][crIndex];
			red = this._crToRed[cr];
			green = BitMath.ShiftRight(this._cbToGreen[cb] + this._crToGreen[cr], 16);
			blue = this._cbToBlue[cb];
			luma = input[0][inputRow][lumaIndex];
			output[outputRow][outIndex] = rangeLimit[rangeOffset + luma + red];
			output[outputRow][outIndex + 1] = rangeLimit[rangeOffset + luma + green];
			output[outputRow][outIndex + 2] = rangeLimit[rangeOffset + luma + blue];
		}
	}

	private void ConvertTwoRows(LookupTable[] input, int inputRow, byte[][] output)
	{
		// Luma rows are addressed at twice the input row, chroma at the input row itself; for
		// inputRow 3, luma rows 6 and 7 share chroma row 3.
		int topRow = inputRow * 2;
		int bottomRow = inputRow * 2 + 1;
		int topIndex = 0;
		int bottomIndex = 0;
		int cbIndex = 0;
		int crIndex = 0;
		int topOut = 0;
		int bottomOut = 0;
		byte[] rangeLimit = this._context.ajqp;
		int rangeOffset = this._context.ajqq;
		int luma;
		int red;
		int green;
		int blue;
		// Each chroma sample colours a 2x2 block: two pixels in the top output row and two in the
		// bottom.
		for (int pairs = this._context.ajph >> 1; pairs > 0; pairs--)
		{
			int cb = input[1][inputRow][cbIndex];
			cbIndex++;
			int cr = input[2][inputRow][crIndex];
			crIndex++;
			red = this._crToRed[cr];
			green = BitMath.ShiftRight(this._cbToGreen[cb] + this._crToGreen[cr], 16);
			blue = this._cbToBlue[cb];
			luma = input[0][topRow][topIndex];
			topIndex++;
			output[0][topOut] = rangeLimit[rangeOffset + luma + red];
			output[0][topOut + 1] = rangeLimit[rangeOffset + luma + green];
			output[0][topOut + 2] = rangeLimit[rangeOffset + luma + blue];
			topOut += 3;
			luma = input[0][topRow][topIndex];
			topIndex++;
			output[0][topOut] = rangeLimit[rangeOffset + luma + red];
			output[0][topOut + 1] = rangeLimit[rangeOffset + luma + green];
			output[0][topOut + 2] = rangeLimit[rangeOffset + luma + blue];
			topOut += 3;
			luma = input[0][bottomRow][bottomIndex];
			bottomIndex++;
			output[1][bottomOut] = rangeLimit[rangeOffset + luma + red];
			output[1][bottomOut + 1] = rangeLimit[rangeOffset + luma + green];
			output[1][bottomOut + 2] = rangeLimit[rangeOffset + luma + blue];
			bottomOut += 3;
			luma = input[0][bottomRow][bottomIndex];
			bottomIndex++;
			output[1][bottomOut] = rangeLimit[rangeOffset + luma + red];
			output[1][bottomOut + 1] = rangeLimit[rangeOffset + luma + green];
			output[1][bottomOut + 2] = rangeLimit[rangeOffset + luma + blue];
			bottomOut += 3;
		}
		// With an odd width, the last column gets one pixel in each of the two output rows.
		if ((this._context.ajph & 1) != 0)
		{
			int cb = input[1][inputRow][cbIndex];
			int cr = input[2][inputRow][crIndex];
			red = this._crToRed[cr];
			green = BitMath.ShiftRight(this._cbToGreen[cb] + this._crToGreen[cr], 16);
			blue = this._cbToBlue[cb];
			luma = input[0][topRow][topIndex];
			output[0][topOut] = rangeLimit[rangeOffset + luma + red];
			output[0][topOut + 1] = rangeLimit[rangeOffset + luma + green];
			output[0][topOut + 2] = rangeLimit[rangeOffset + luma + blue];
			luma = input[0][bottomRow][bottomIndex];
			output[1][bottomOut] = rangeLimit[rangeOffset + luma + red];
			output[1][bottomOut + 1] = rangeLimit[rangeOffset + luma + green];
			output[1][bottomOut + 2] = rangeLimit[rangeOffset + luma + blue];
		}
	}

	private void BuildTables()
	{
		// Tables are indexed by the raw sample 0 to 255, while value runs from -128 to 127, so
		// chroma is centred on zero.
		this._crToRed = new int[256];
		this._cbToBlue = new int[256];
		this._crToGreen = new int[256];
		this._cbToGreen = new int[256];
		int index = 0;
		int value = -128;
		while (index <= 255)
		{
			// Red and blue are rounded to whole numbers here. For example, Cr 255 gives value 127,
			// ToFixed(1.402) is 91881, and 91881*127+32768 is 11701655, which the 16-bit shift
			// turns into 178.
			this._crToRed[index] = BitMath.ShiftRight(YCbCrConverter.ToFixed(1.402) * value + 32768, 16);
			this._cbToBlue[index] = BitMath.ShiftRight(YCbCrConverter.ToFixed(1.772) * value + 32768, 16);
			// The green terms stay in 16.16 form so the converters can add them before rounding;
			// only _cbToGreen carries the 32768 bias, so it is applied exactly once.
			this._crToGreen[index] = -YCbCrConverter.ToFixed(0.71414) * value;
			this._cbToGreen[index] = -YCbCrConverter.ToFixed(0.34414) * value + 32768;
			index++;
			value++;
		}
	}

	private static int ToFixed(double value)
	{
		// Scales to 16.16 fixed point, rounding by adding 0.5 before truncation; 1.402 becomes
		// 91881.
		return (int)(value * 65536.0 + 0.5);
	}
}
