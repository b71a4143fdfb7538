/*
 * Wraps a System.Drawing 2D matrix as a mutable transform: each Translate, Scale, Rotate, Shear,
 * Skew or Multiply call changes the held matrix in place, and ToString prints its six elements.
 * GetMatrix hands out the live matrix, so changes made through it show here, while DeepClone
 * copies the matrix so a clone never shares it.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Text;

internal sealed class MatrixTransform3 : ICloneable
{
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private Matrix transform;

	public MatrixTransform3()
	{
		transform = new Matrix(1f, 0f, 0f, 1f, 0f, 0f);
	}

	/// <summary>
	/// The flag's value is never read: this constructor always starts with y negated, which flips
	/// the vertical axis.
	/// </summary>
	internal MatrixTransform3(bool flip)
	{
		transform = new Matrix(1f, 0f, 0f, -1f, 0f, 0f);
	}

	public float OffsetX()
	{
		var offsetX = transform.OffsetX;
		return offsetX;
	}

	public float OffsetY()
	{
		var offsetY = transform.OffsetY;
		return offsetY;
	}

	protected internal Matrix GetMatrix()
	{
		var result = transform;
		return result;
	}

	protected internal void SetMatrix(Matrix value)
	{
		if (transform != value)
		{
			transform = value;
		}
	}

	public void Translate(SizeF offset)
	{
		Translate(offset.Width, offset.Height);
	}

	public void Translate(float dx, float dy)
	{
		// Matrix methods called without an order prepend, so the new operation applies before the
		// ones already held.
		transform.Translate(dx, dy);
	}

	public void Scale(SizeF factor)
	{
		Scale(factor.Width, factor.Height);
	}

	public void Scale(float sx, float sy)
	{
		transform.Scale(sx, sy);
	}

	public void Rotate(float angle)
	{
		transform.Rotate(angle);
	}

	public void Skew(SizeF angles)
	{
		Skew(angles.Width, angles.Height);
	}

	public void Skew(float xAngle, float yAngle)
	{
		// Each angle's tangent goes into a shear entry, xAngle into m12 and yAngle into m21, so
		// Skew(45, 0) sets m12 to about 1.
		var x = (float)Math.Tan(ToRadians(xAngle));
		var y = (float)Math.Tan(ToRadians(yAngle));
		using (var matrix = new Matrix(1f, x, y, 1f + 0f, 0f, 0f))
		{
			transform.Multiply(matrix);
		}
	}

	public void Shear(float shearX, float shearY)
	{
		transform.Shear(shearX, shearY);
	}

	public void RotateAt(float angle, PointF point)
	{
		transform.RotateAt(angle, point);
	}

	public override string ToString()
	{
		var stringBuilder = new StringBuilder();
		var c = ' ';
		for (int i = 0, num = transform.Elements.Length; i < num; i++)
		{
			// Every element is followed by a space, the last one included.
			stringBuilder.Append(NumericValue.FormatFloat(transform.Elements[i]));
			stringBuilder.Append(c);
		}
		return stringBuilder.ToString();
	}

	protected internal void Multiply(MatrixTransform3 other)
	{
		transform.Multiply(other.GetMatrix());
	}

	public static double ToRadians(float degrees)
	{
		// Degrees are multiplied by π/180, so 180 gives about 3.14159.
		var num = 0.017453292519943295;
		var num2 = degrees;
		var result = num * num2;
		return result;
	}

	public static double ToDegrees(float radians)
	{
		var num = 57.29577951308232;
		var num2 = radians;
		var result = num * num2;
		return result;
	}

	internal MatrixTransform3 DeepClone()
	{
		var clone = MemberwiseClone() as MatrixTransform3;
		var matrix = transform.Clone();
		clone.transform = matrix;
		return clone;
	}

	object ICloneable.Clone()
	{
		return DeepClone();
	}
}
