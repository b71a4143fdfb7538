/*
 * Reads a shading dictionary: two optional arrays, a function dictionary turned into a
 * RangeMapper, and an optional three-component tint. ColorAt passes one position through the
 * mapper and then through the brush's conversions to produce a Color. The getters and setters
 * expose these fields to subclasses and callers.
 */
using System.Drawing;

internal abstract class ColorizedNode : BrushBase
{
	private ObjectArray2 firstValues;

	private ObjectArray2 secondValues;

	private RangeMapper mapper;

	private ObjectArray2 inputRange;

	private Color tint;

	public ColorizedNode(PropertyBag3 properties)
		: base(properties)
	{
		// If a key is absent, or its value is not an array, the field stays null.
		firstValues = properties.GetEntries().ContainsKey(new PdfName(StringResolver.Decode(-75624848))) ? (properties.GetEntries()[new PdfName(StringResolver.Decode(-75624848))] as ObjectArray2) : null;
		secondValues = properties.GetEntries().ContainsKey(new PdfName(StringResolver.Decode(-75624857))) ? (properties.GetEntries()[new PdfName(StringResolver.Decode(-75624857))] as ObjectArray2) : null;
		mapper = RangeMapper.CreateFrom(GetFunction(properties));
		tint = ReadTint(properties);
	}

	internal Color GetTint()
	{
		return tint;
	}

	internal void SetTint(Color value)
	{
		tint = value;
	}

	internal ObjectArray2 GetFirstValues()
	{
		return firstValues;
	}

	internal void SetFirstValues(ObjectArray2 value)
	{
		firstValues = value;
	}

	internal ObjectArray2 GetSecondValues()
	{
		return secondValues;
	}

	internal void SetSecondValues(ObjectArray2 value)
	{
		secondValues = value;
	}

	internal ObjectArray2 GetInputRange()
	{
		// Each call refreshes the cached field from the mapper, so the value always follows the
		// current mapper.
		inputRange = GetMapper().GetInputRange();
		return inputRange;
	}

	internal void SetInputRange(ObjectArray2 value)
	{
		inputRange = GetMapper().GetInputRange();
	}

	internal RangeMapper GetMapper()
	{
		return mapper;
	}

	internal void SetMapper(RangeMapper value)
	{
		mapper = value;
	}

	private PropertyBag3 GetFunction(PropertyBag3 properties)
	{
		if (properties.GetEntries().ContainsKey(new PdfName(StringResolver.Decode(-75622504))))
		{
			// A direct dictionary is used as is; otherwise the entry is resolved as a reference.
			// Null is returned when the key is absent or the entry resolves to something other
			// than a dictionary.
			PropertyBag3 result = (properties.GetEntries()[new PdfName(StringResolver.Decode(-75622504))] as PropertyBag3) ?? ((properties.GetEntries()[new PdfName(StringResolver.Decode(-75622504))] as ValueReference)?.GetValue() as PropertyBag3);
			if (result != null)
			{
				return result;
			}
		}
		return null;
	}

	protected Color ColorAt(double position)
	{
		// The mapper is given a one-element input array.
		double[] array = GetMapper().Apply(new double[1] { position });
		return GetBrush().__n69a6ff9c2a2c30d3e31061d6(GetBrush().ite(array));
	}

	private Color ReadTint(PropertyBag3 properties)
	{
		if (properties.GetEntries().ContainsKey(new PdfName(StringResolver.Decode(-75622405))))
		{
			ObjectArray2 values = properties.GetEntries()[new PdfName(StringResolver.Decode(-75622405))] as ObjectArray2;
			// Each 0–1 component is scaled to 0–255 and truncated, so 0.5 gives 127. Alpha is
			// always 255.
			return Color.FromArgb(255, (int)((values[0] as NumericValue).FloatValue() * 255f), (int)((values[1] as NumericValue).FloatValue() * 255f), (int)((values[2] as NumericValue).FloatValue() * 255f));
		}
		// Without the key, the tint is fully transparent.
		return Color.Transparent;
	}
}
