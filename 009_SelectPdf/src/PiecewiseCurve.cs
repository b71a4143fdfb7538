/// <summary>
/// Evaluates a one-input function made of several sub-functions. The input range is split at the
/// bounds values, and the sub-function whose piece covers the input is chosen. The input is
/// rescaled from that piece's interval onto the piece's pair of encode values, and the chosen
/// sub-function is applied to the result. The three arrays are read once, in the constructor, from
/// the function's dictionary.
/// </summary>
internal sealed class PiecewiseCurve : RangeMapper
{
	private ObjectArray2 encode;

	private ObjectArray2 bounds;

	private ObjectArray2 functions;

	internal ObjectArray2 GetEncode()
	{
		return encode;
	}

	internal void SetEncode(ObjectArray2 to)
	{
		encode = to;
	}

	internal ObjectArray2 GetBounds()
	{
		return bounds;
	}

	internal void SetBounds(ObjectArray2 to)
	{
		bounds = to;
	}

	internal ObjectArray2 GetFunctions()
	{
		return functions;
	}

	internal void SetFunctions(ObjectArray2 to)
	{
		functions = to;
	}

	public PiecewiseCurve(PropertyBag3 pdfFunction)
		: base(pdfFunction)
	{
		// Each array is looked up under a key produced by StringResolver. A missing key, or a
		// value that is not an ObjectArray2, leaves the field null.
		bounds = (pdfFunction.GetEntries().ContainsKey(new PdfName(StringResolver.Decode(-75622738))) ? (pdfFunction.GetEntries()[new PdfName(StringResolver.Decode(-75622738))] as ObjectArray2) : null);
		encode = (pdfFunction.GetEntries().ContainsKey(new PdfName(StringResolver.Decode(-75622725))) ? (pdfFunction.GetEntries()[new PdfName(StringResolver.Decode(-75622725))] as ObjectArray2) : null);
		functions = (pdfFunction.GetEntries().ContainsKey(new PdfName(StringResolver.Decode(-75622732))) ? (pdfFunction.GetEntries()[new PdfName(StringResolver.Decode(-75622732))] as ObjectArray2) : null);
	}

	protected override double[] __n71df7a205fa84117b9dbac0e(double[] arguments)
	{
		double input = arguments[0];
		int index;
		RangeMapper function = FindFunction(input, out index);
		double lower;
		// Piece i starts at bounds[i-1], or at the input range's low end when it is the first
		// piece. For example, with bounds [0.5], two functions and domain [0,1], an input of 0.7
		// gives index 1, so the piece runs from 0.5 to 1.
		if (index > 0)
		{
			lower = (GetBounds()[index - 1] as NumericValue).FloatValue();
		}
		else
		{
			lower = (this.GetInputRange()[0] as NumericValue).FloatValue();
		}
		double upper;
		// Piece i ends at bounds[i], or at the input range's high end when it is the last piece.
		if (index < GetFunctions().GetCount() - 1)
		{
			upper = (GetBounds()[index] as NumericValue).FloatValue();
		}
		else
		{
			upper = (this.GetInputRange()[1] as NumericValue).FloatValue();
		}
		// Encode holds two numbers per piece, so piece i uses entries 2i and 2i+1.
		double encodeLow = (GetEncode()[2 * index] as NumericValue).FloatValue();
		double encodeHigh = (GetEncode()[2 * index + 1] as NumericValue).FloatValue();
		return function.Apply(new double[1] { RangeMapper.Interpolate(input, lower, upper, encodeLow, encodeHigh) });
	}

	private RangeMapper FindFunction(double input, out int index)
	{
		// The first bound strictly greater than the input picks the piece, so an input equal to a
		// bound goes to the next piece. The scan depends on the bounds being in ascending order.
		for (int i = 0; i < GetBounds().GetCount(); i++)
		{
			double bound = (GetBounds()[i] as NumericValue).FloatValue();
			if (input < bound)
			{
				index = i;
				return RangeMapper.Create(GetFunctions()[i]);
			}
		}
		// An input at or above every bound falls to the last function.
		index = GetFunctions().GetCount() - 1;
		return RangeMapper.Create(GetFunctions()[index]);
	}
}
