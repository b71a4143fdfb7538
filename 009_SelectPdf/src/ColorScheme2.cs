/*
 * Turns a single gray component into an RGB colour using a gamma curve and the CIE L* lightness
 * formula. Load fills Decode, Range and Y from a dictionary at index 1 of the given array,
 * supplied directly or through a reference. Parse then raises the component to the power Y, blends
 * between Range[1] and Decode[1], and uses the resulting lightness for all three channels. Parse
 * relies on Y and Decode being set; only Range has a default.
 */
#nullable enable
using System;

internal sealed class ColorScheme2 : ContextHolder
{
	private ObjectArray2? primaryContext;
	private ObjectArray2? secondaryContext;
	private NumericValue? gamma;

	[System.Runtime.CompilerServices.SpecialName]
	internal override int GetCount() => 1;

	[System.Runtime.CompilerServices.SpecialName]
	internal override ObjectArray2? PrimaryContext()
	{
		return primaryContext;
	}

	[System.Runtime.CompilerServices.SpecialName]
	internal override void PrimaryContext(ObjectArray2 value)
	{
		primaryContext = value;
	}

	[System.Runtime.CompilerServices.SpecialName]
	internal override ObjectArray2? SecondaryContext()
	{
		// The default Range of three zeros is created on first read and kept for later calls.
		if (secondaryContext is not null) return secondaryContext;
		var value = new ObjectArray2();
		value.Add(new NumericValue(0));
		value.Add(new NumericValue(0));
		value.Add(new NumericValue(0));
		secondaryContext = new ObjectArray2(value);

		return secondaryContext;
	}

	[System.Runtime.CompilerServices.SpecialName]
	internal override void SecondaryContext(ObjectArray2? value)
	{
		secondaryContext = value;
	}

	internal NumericValue? Gamma()
	{
		return gamma;
	}

	internal void Gamma(NumericValue value)
	{
		gamma = value;
	}

	internal override System.Drawing.Color Parse(string[] c)
	{
		return ColorParser.FromDoubleArray(ComputeComponents(c));
	}

	internal override System.Drawing.Color Parse(byte[] c, int tint)
	{
		var num = tint;
		return ColorParser.FromBytesScaled(c, num);
	}

	internal override System.Drawing.Brush Parse(string[] decode, PropertyBag renderingIntent)
	{
		using var pen = new System.Drawing.Pen(Parse(decode));
		return pen.Brush;
	}

	private double[] ComputeComponents(string[] decode)
	{
		// The component is raised to Y and blended from Range[1] toward Decode[1], then converted
		// by max(116·cbrt(v) − 16, 0) / 100. For example, Range[1]=0, Decode[1]=1, x=0.5 and Y=1
		// give v=0.5, cbrt≈0.7937, and about 0.7607 for each channel.
		var num = (SecondaryContext()![1] as NumericValue)!.FloatValue();
		// An unparsable first component leaves x at 0, which gives Range[1] before the lightness
		// step; with Range[1]=0 the result is clamped to 0.
		float.TryParse(decode[0], System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out var x);
		var num2 = (float) Math.Pow(x, gamma!.FloatValue());
		var num3 = Math.Max(116.0 * Math.Pow(num + ((PrimaryContext()![1] as NumericValue)!.FloatValue() - num) * num2, 0.3333333333333333) - 16.0, 0.0) / 100.0;
		double[] result =
		{
			(float)num3,
			(float)num3,
			(float)num3
		};
		return result;
	}

	internal void Load(ObjectArray2 value)
	{
		// A missing key leaves the matching field unchanged. A present key whose value has the
		// wrong type sets the field to null. A value at index 1 that is neither a reference to a
		// dictionary nor a dictionary changes nothing.
		if (value[1] is ValueReference)
		{
			ValueReference? reference = value[1] as ValueReference;
			if (reference is not null && reference.GetValue() is PropertyBag3 dictionary)
			{
				if (dictionary.ContainsKey2("Decode"))
				{
					primaryContext = dictionary.GetValue("Decode") as ObjectArray2;
				}

				if (dictionary.ContainsKey2("Range"))
				{
					secondaryContext = dictionary.GetValue("Range") as ObjectArray2;
				}

				if (dictionary.ContainsKey2("Y"))
				{
					gamma = dictionary.GetValue("Y") as NumericValue;
				}
			}
		}
		else
		{
			if (!(value[1] is PropertyBag3))
			{
				return;
			}

			PropertyBag3? dictionary = value[1] as PropertyBag3;
			if (dictionary is not null && dictionary.ContainsKey2("Decode"))
			{
				primaryContext = dictionary.GetValue("Decode") as ObjectArray2;
			}

			if (dictionary?.ContainsKey2("Range") == true)
			{
				secondaryContext = dictionary.GetValue("Range") as ObjectArray2;
			}

			if (dictionary is not null && dictionary.ContainsKey2("Y"))
			{
				gamma = dictionary.GetValue("Y") as NumericValue;
			}
		}
	}
}
