/*
 * Holds a width, height and percentage whose setters reject out-of-range values with
 * ArgumentOutOfRangeException before storing them.
 */
using System;

internal sealed class Dimensions3 : OptionsBase
{
	private double width;

	private double height;

	private double percentage;

	public double Width()
	{
		return this.width;
	}

	public void Width(double value)
	{
		ShapeGeometry shapeGeometry = base.iwl() as ShapeGeometry;
		// When the ShapeGeometry from iwl() reports a non-null orientation array, its elements 0
		// and 1 are the inclusive width bounds; when it is null, any width is accepted.
		if (shapeGeometry.GetOrientation() != null && (value < shapeGeometry.GetOrientation()[0] || value > shapeGeometry.GetOrientation()[1]))
		{
			throw new ArgumentOutOfRangeException("SpecularExponent", "The value is out of the allowed range.");
		}
		this.width = value;
	}

	public double Height()
	{
		return this.height;
	}

	public void Height(double value)
	{
		ShapeGeometry shapeGeometry = base.iwl() as ShapeGeometry;
		// Height uses elements 2 and 3 of the same array as its inclusive bounds.
		if (shapeGeometry.GetOrientation() != null && (value < shapeGeometry.GetOrientation()[2] || value > shapeGeometry.GetOrientation()[3]))
		{
			throw new ArgumentOutOfRangeException("SpecularExponent", "The value is out of the allowed range.");
		}
		this.height = value;
	}

	public double Percentage()
	{
		return this.percentage;
	}

	public void Percentage(double value)
	{
		// Both ends are allowed: 0 and 100 pass, while 100.5 throws.
		if (value < 0.0 || value > 100.0)
		{
			throw new ArgumentOutOfRangeException("SpecularExponent", "The value is out of the allowed range.");
		}
		this.percentage = value;
	}
}
