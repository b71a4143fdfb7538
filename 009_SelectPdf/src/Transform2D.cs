/*
 * Keeps a 2D affine matrix together with running totals of the translate, scale, rotate and shear
 * amounts applied to it. Each operation builds a small System.Drawing matrix and multiplies it
 * into the stored one in the default prepend order, so the newest operation applies to points
 * before the earlier ones. The totals are plain sums kept beside the matrix; Combine and the
 * Matrix setter change the matrix without touching them. Static helpers convert between degrees
 * and radians and format numbers as invariant-culture text.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Globalization;
using System.Text;

internal sealed class Transform2D
{
	public Transform2D()
	{
		// Starts from the identity matrix, and every running total starts at zero.
		this.matrix = new Matrix(1f, 0f, 0f, 1f, 0f, 0f);
	}

	public float TranslateX()
	{
		return this.translateX;
	}

	public void TranslateX(float value)
	{
		if (this.translateX != value)
		{
			this.translateX = value;
		}
	}

	public float TranslateY()
	{
		return this.translateY;
	}

	public void TranslateY(float value)
	{
		if (this.translateY != value)
		{
			this.translateY = value;
		}
	}

	public float ScaleX()
	{
		return this.scaleX;
	}

	public void ScaleX(float value)
	{
		if (this.scaleX != value)
		{
			this.scaleX = value;
		}
	}

	public float ScaleY()
	{
		return this.scaleY;
	}

	public void ScaleY(float value)
	{
		if (this.scaleY != value)
		{
			this.scaleY = value;
		}
	}

	public float Rotation()
	{
		return this.rotation;
	}

	public void Rotation(float value)
	{
		if (this.rotation != value)
		{
			this.rotation = value;
		}
	}

	public float ShearX()
	{
		return this.shearX;
	}

	public void ShearX(float value)
	{
		if (this.shearX != value)
		{
			this.shearX = value;
		}
	}

	public float ShearY()
	{
		return this.shearY;
	}

	public void ShearY(float value)
	{
		if (this.shearY != value)
		{
			this.shearY = value;
		}
	}

	/// <summary>
	/// Returns the live matrix, so any change a caller makes to it changes this transform.
	/// </summary>
	protected internal Matrix Matrix()
	{
		return this.matrix;
	}

	protected internal void Matrix(Matrix value)
	{
		if (this.matrix != value)
		{
			this.matrix = value;
		}
	}

	public void Translate(float x, float y)
	{
		Matrix matrix = new Matrix(1f, 0f, 0f, 1f, x, y);
		this.matrix.Multiply(matrix);
		matrix.Dispose();
		this.translateX += x;
		this.translateY += y;
	}

	public void Translate(SizeF value)
	{
		this.Translate(value.Width, value.Height);
	}

	public void Scale(float width, float height)
	{
		Matrix matrix = new Matrix(width, 0f, 0f, height, 0f, 0f);
		this.matrix.Multiply(matrix);
		matrix.Dispose();
		this.scaleX += width;
		this.scaleY += height;
	}

	public void Scale(SizeF value)
	{
		this.Scale(value.Width, value.Height);
	}

	public void Rotate(float value)
	{
		// Angles are in degrees. For example, 90 gives cos 0 and sin 1, so the multiplied matrix
		// is (0, 1, -1, 0, 0, 0).
		double angle = ToRadians(value);
		float cos = (float)Math.Cos(angle);
		float sin = (float)Math.Sin(angle);
		Matrix matrix = new Matrix(cos, sin, -sin, cos, 0f, 0f);
		this.matrix.Multiply(matrix);
		matrix.Dispose();
		this.rotation += value;
	}

	public void Shear(float widthSkew, float heightSkew)
	{
		// Each skew angle in degrees becomes its tangent. An angle of 45 puts 1 in the matching
		// off-diagonal element, and 0 leaves that element unchanged.
		float num = (float)Math.Tan(ToRadians(widthSkew));
		float num2 = (float)Math.Tan(ToRadians(heightSkew));
		using (Matrix matrix = new Matrix(1f, num, num2, 1f, 0f, 0f))
		{
			this.matrix.Multiply(matrix);
		}
		this.shearX += widthSkew;
		this.shearY += heightSkew;
	}

	public void Shear(SizeF value)
	{
		this.Shear(value.Width, value.Height);
	}

	public override string ToString()
	{
		StringBuilder stringBuilder = new StringBuilder();
		// Writes all six matrix elements with ten decimals in invariant culture, each followed by
		// a space, so the text ends with a trailing space.
		char value = ' ';
		int i = 0;
		int num = this.matrix.Elements.Length;
		while (i < num)
		{
			stringBuilder.Append(this.matrix.Elements[i].ToString("0.0000000000", CultureInfo.InvariantCulture));
			stringBuilder.Append(value);
			i++;
		}
		return stringBuilder.ToString();
	}

	protected internal void Combine(Transform2D other)
	{
		this.matrix.Multiply(other.Matrix());
	}

	public static double ToRadians(float angle)
	{
		// Example: 180 degrees gives about 3.14159 radians.
		double num = 0.017453292519943295;
		return num * angle;
	}

	public static double ToDegrees(float radian)
	{
		double num = 57.29577951308232;
		return num * radian;
	}

	private static bool IsInteger(double value)
	{
		double num = Math.Round(value, 0);
		return num - value == 0.0;
	}

	public static string FormatNumber(float value)
	{
		// Whole values print without decimals: 2 gives "2", while 2.5 gives "2.5000000000".
		if (!Transform2D.IsInteger((double)value))
		{
			return value.ToString("0.0000000000", CultureInfo.InvariantCulture);
		}
		return value.ToString("0", CultureInfo.InvariantCulture);
	}

	private Matrix matrix;

	private float translateX;

	private float translateY;

	private float scaleX;

	private float scaleY;

	private float rotation;

	private float shearX;

	private float shearY;
}
