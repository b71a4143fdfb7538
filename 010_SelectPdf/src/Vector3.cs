/*
 * Immutable three-component float vector; every operation returns a new instance. Transform
 * multiplies by a 3×3 matrix read as nine row-major elements, and the remaining operations are the
 * usual vector arithmetic.
 */
using System;

internal sealed class Vector3
{
	private readonly float[] values = new float[3];

	public Vector3(float x, float y, float z)
	{
		values[0] = x;
		values[1] = y;
		values[2] = z;
	}

	public float GetComponent(int index)
	{
		return values[index];
	}

	/// <summary>
	/// Row vector times matrix: each result component uses one matrix column, e.g. x uses elements
	/// 0, 3 and 6. With the identity matrix (1 at 0, 4 and 8) the vector comes back unchanged.
	/// </summary>
	public Vector3 Transform(Transform matrix)
	{
		float x = values[0] * matrix.GetElement(0) + values[1] * matrix.GetElement(3) + values[2] * matrix.GetElement(6);
		float y = values[0] * matrix.GetElement(1) + values[1] * matrix.GetElement(4) + values[2] * matrix.GetElement(7);
		float z = values[0] * matrix.GetElement(2) + values[1] * matrix.GetElement(5) + values[2] * matrix.GetElement(8);
		Vector3 result = new Vector3(x, y, z);
		return result;
	}

	public Vector3 Subtract(Vector3 other)
	{
		float x = values[0] - other.values[0];
		float y = values[1] - other.values[1];
		float z = values[2] - other.values[2];
		Vector3 result = new Vector3(x, y, z);
		return result;
	}

	/// <summary>
	/// Right-handed cross product: (1,0,0)×(0,1,0) gives (0,0,1).
	/// </summary>
	public Vector3 Cross(Vector3 other)
	{
		float x = values[1] * other.values[2] - values[2] * other.values[1];
		float y = values[2] * other.values[0] - values[0] * other.values[2];
		float z = values[0] * other.values[1] - values[1] * other.values[0];
		Vector3 result = new Vector3(x, y, z);
		return result;
	}

	/// <summary>
	/// A zero-length vector divides 0 by 0 and yields NaN components.
	/// </summary>
	public Vector3 Normalized()
	{
		float length = Magnitude();
		float x = values[0] / length;
		float y = values[1] / length;
		float z = values[2] / length;
		Vector3 result = new Vector3(x, y, z);
		return result;
	}

	public Vector3 Scale(float factor)
	{
		float x = values[0] * factor;
		float y = values[1] * factor;
		float z = values[2] * factor;
		Vector3 result = new Vector3(x, y, z);
		return result;
	}

	public float Dot(Vector3 other)
	{
		return values[0] * other.values[0] + values[1] * other.values[1] + values[2] * other.values[2];
	}

	public float Magnitude()
	{
		return (float)System.Math.Sqrt(SqrMagnitude());
	}

	public float SqrMagnitude()
	{
		return values[0] * values[0] + values[1] * values[1] + values[2] * values[2];
	}

	public override string ToString()
	{
		return values[0] + StringTable.Get(-1703388248) + values[1] + StringTable.Get(-1703388248) + values[2];
	}

	/// <summary>
	/// Built only from the component array, so vectors that are equal under Equals hash alike.
	/// </summary>
	public override int GetHashCode()
	{
		int result = 1;
		int prime = 31;
		int hash = prime * result + DataHelper.ArrayHashCode(values);
		return hash;
	}

	public override bool Equals(Object obj)
	{
		if (this == obj)
		{
			return true;
		}

		if (obj == null)
		{
			return false;
		}

		if (GetType() != obj.GetType())
		{
			return false;
		}

		Vector3 other = (Vector3)obj;
		// Compares components exactly in order, with no tolerance, so tiny float differences make
		// vectors unequal.
		if (!System.Linq.Enumerable.SequenceEqual(values, other.values))
		{
			return false;
		}

		return true;
	}
}
