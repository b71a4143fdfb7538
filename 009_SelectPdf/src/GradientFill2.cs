/*
 * Holds the settings for a two-colour linear gradient: start and end colours, a gradient mode,
 * gamma-correction and angle-scaling flags, an optional transform matrix and a bounding rectangle.
 * The setters only assign on change and have no other effect, except SetTransform, which switches
 * both flags on whenever a non-null matrix is set. The matrix constructor relies on this, so a
 * gradient built from a matrix always starts with both flags on.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;

internal sealed class GradientFill2 : IGradientBrush, IGradientBrush2
{
	private Color startColor;

	private Color endColor;

	private bool angleScalable;

	private bool gammaCorrection;

	private LinearGradientMode gradientMode;

	private Matrix transform;

	private RectangleF bounds;

	public Color StartColor
	{
		get
		{
			return startColor;
		}
		set
		{
			if (startColor != value)
			{
				startColor = value;
			}
		}
	}

	/// <summary>
	/// ToArgb packs alpha, red, green and blue into one int. SetStartArgb rebuilds the colour from
	/// it, which keeps the channels but not a named colour's identity, so the result can compare
	/// unequal to the original in the setter's != test.
	/// </summary>
	public int GetStartArgb()
	{
		return startColor.ToArgb();
	}

	public void SetStartArgb(int argb)
	{
		startColor = Color.FromArgb(argb);
	}

	public Color EndColor
	{
		get
		{
			return endColor;
		}
		set
		{
			if (endColor != value)
			{
				endColor = value;
			}
		}
	}

	public int GetEndArgb()
	{
		return endColor.ToArgb();
	}

	public void SetEndArgb(int argb)
	{
		endColor = Color.FromArgb(argb);
	}

	public LinearGradientMode GradientMode
	{
		get
		{
			return gradientMode;
		}
		set
		{
			if (gradientMode != value)
			{
				gradientMode = value;
			}
		}
	}

	public bool GammaCorrection
	{
		get
		{
			return gammaCorrection;
		}
		set
		{
			if (value != gammaCorrection)
			{
				gammaCorrection = value;
			}
		}
	}

	public bool AngleScalable
	{
		get
		{
			return angleScalable;
		}
		set
		{
			if (value != angleScalable)
			{
				angleScalable = value;
			}
		}
	}

	internal Matrix GetTransform()
	{
		return transform;
	}

	internal void SetTransform(Matrix matrix)
	{
		// Setting the matrix already held changes nothing, and setting null keeps the flags as
		// they were.
		if (transform != matrix)
		{
			transform = matrix;
			if (matrix != null)
			{
				GammaCorrection = true;
				AngleScalable = true;
			}
		}
	}

	public SizeF BoundsSize
	{
		get
		{
			return bounds.Size;
		}
		set
		{
			// bounds is a field, so assigning Size on it updates the stored rectangle in place and
			// keeps Location.
			if (bounds.Size != value)
			{
				bounds.Size = value;
			}
		}
	}

	public PointF BoundsLocation
	{
		get
		{
			return bounds.Location;
		}
		set
		{
			if (bounds.Location != value)
			{
				bounds.Location = value;
			}
		}
	}

	public RectangleF Bounds
	{
		get
		{
			return bounds;
		}
		set
		{
			if (bounds != value)
			{
				bounds = value;
			}
		}
	}

	public GradientFill2(LinearGradientMode mode, Color start, Color end)
	{
		gradientMode = mode;
		startColor = start;
		endColor = end;
		angleScalable = false;
		gammaCorrection = false;
	}

	public GradientFill2(LinearGradientMode mode, Color start, Color end, bool useGammaCorrection, bool scaleAngle)
	{
		gradientMode = mode;
		startColor = start;
		endColor = end;
		angleScalable = scaleAngle;
		gammaCorrection = useGammaCorrection;
	}

	/// <summary>
	/// Chains to the first constructor with Horizontal mode and both flags off, then throws on a
	/// null matrix before SetTransform turns the flags on.
	/// </summary>
	internal GradientFill2(Matrix matrix, Color start, Color end)
		: this(LinearGradientMode.Horizontal, start, end)
	{
		if (matrix == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		SetTransform(matrix);
	}
}
