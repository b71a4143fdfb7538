/*
 * Holds a dash array and a scale value for stroking lines, built from a System.Drawing DashStyle
 * or from a given array. ToString writes the array and the scale in PDF syntax, with a separator
 * between them. Clone copies the array so the copy and the original can change independently.
 */
using System;
using System.Diagnostics;
using System.Drawing.Drawing2D;
using System.IO;

internal sealed class DashPattern : ICloneable
{
	public DashPattern(float[] pattern, float scale)
	{
		if (pattern == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		this.SetPattern(pattern);
		this.SetScale(scale);
	}

	public static DashPattern CreateDefault()
	{
		return DashPattern.CreateFromStyle(DashStyle.Solid, 1f);
	}

	public float GetScale()
	{
		return this.scale;
	}

	public void SetScale(float scale)
	{
		if (this.scale != scale)
		{
			this.scale = scale;
		}
	}

	public float[] GetPattern()
	{
		// Returns the stored array itself, so changes made by the caller alter this pattern.
		return this.pattern;
	}

	public void SetPattern(float[] pattern)
	{
		if (this.pattern != pattern)
		{
			this.pattern = pattern;
		}
	}

	public static float[] BuildPattern(DashStyle style, float width)
	{
		float[] result = null;
		switch (style)
		{
		// Solid and any other unlisted style give an empty array.
		default:
			result = new float[0];
			break;
		case DashStyle.Dash:
			result = new float[]
			{
				3f * width,
				3f * width
			};
			break;
		case DashStyle.DashDot:
			// Lengths scale with width; for width 2, DashDot gives 6, 2.6, 2, 2.6.
			result = new float[]
			{
				3f * width,
				1.3f * width,
				width,
				1.3f * width
			};
			break;
		case DashStyle.DashDotDot:
			result = new float[]
			{
				3f * width,
				1.3f * width,
				width,
				1.3f * width,
				width,
				1.3f * width
			};
			break;
		case DashStyle.Dot:
			result = new float[]
			{
				width,
				2.3f * width
			};
			break;
		}
		return result;
	}

	public static DashPattern CreateFromStyle(DashStyle style, float width)
	{
		return DashPattern.CreateFromPattern(DashPattern.BuildPattern(style, width));
	}

	public static DashPattern CreateFromPattern(float[] pattern)
	{
		// Patterns made from a style or from an array always start with scale 0.
		return DashPattern.CreateScaled(pattern, 0f);
	}

	public static DashPattern CreateScaled(float[] pattern, float scale)
	{
		if (pattern == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		return new DashPattern(pattern, scale);
	}

	public static float[] ScalePattern(float[] pattern, float factor)
	{
		if (pattern == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		// Returns a new array, so the input is left unchanged; factor 2 turns {3, 3} into {6, 6}.
		float[] array = new float[pattern.Length];
		for (int i = 0; i < pattern.Length; i++)
		{
			array[i] = pattern[i] * factor;
		}
		return array;
	}

	public override string ToString()
	{
		string result = string.Empty;
		using (MemoryStream memoryStream = new MemoryStream())
		{
			using (CompressingWriter writer = new CompressingWriter(memoryStream))
			{
				PdfArray.FromFloats(this.pattern).WriteTo(writer);
				writer.WriteString(StringResolver.Decode(-75665965));
				new DoubleOperand((double)this.scale).WriteTo(writer);
				writer.Flush();
				// The writer's bytes are decoded with the writer's own encoding to form the result
				// string.
				result = new string(writer.Encoding.GetChars(memoryStream.ToArray()));
			}
		}
		return result;
	}

	public object Clone()
	{
		DashPattern result = (DashPattern)base.MemberwiseClone();
		// MemberwiseClone alone would share the pattern array, so it is copied.
		float[] array = new float[this.pattern.Length];
		this.pattern.CopyTo(array, 0);
		result.pattern = array;
		return result;
	}

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private float[] pattern;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private float scale;
}
