/*
 * Holds a grid of integer cells stored row by row in one flat array, with each row as wide as the
 * stride. It can be built empty from a row width and row count, or as an independent copy of
 * another matrix. GetValue, SetValue and Data all hand over the same array without copying it.
 */
using System;

/// <summary>
/// Holds a block of integer cells.
/// </summary>
internal sealed class IntMatrix : PixelFormat2
{
	/// <summary>
	/// Contains the array of data.
	/// </summary>
	public int[] Cells;

	/// <summary>
	/// Initializes a new instance of the IntMatrix class.
	/// </summary>
	public IntMatrix(int pos, int offset, int type, int row)
	{
		arfx = pos;
		arfy = offset;
		stride = type;
		arga = row;
		argb = 0;
		bytesPerPixel = type;
		// type serves as both the stride and the row width, so the array holds type * row cells.
		// For type 3 and row 4 that is 12 zeros.
		Cells = new Int32[type * row];
	}

	/// <summary>
	/// Initializes a new instance of the IntMatrix class from another one.
	/// </summary>
	/// <param name="source">Matrix data will be duplicated</param>
	public IntMatrix(IntMatrix source)
	{
		arfx = source.arfx;
		arfy = source.arfy;
		stride = source.stride;
		arga = source.arga;
		argb = 0;

		bytesPerPixel = stride;
		Cells = new Int32[stride * arga];

		// Copies one row at a time, reading at the source's row pitch and writing at this one's,
		// so the new array shares no storage with the source.
		for (int i = 0; i < arga; i++)
		{
			System.Array.Copy(source.Cells, i * (source.bytesPerPixel),
							Cells, i * (bytesPerPixel), stride);
		}
	}

	public override int GetKind()
	{
		return 3;
	}

	public override object GetValue()
	{
		return this.Cells;
	}

	public override void SetValue(object value)
	{
		Cells = (int[])value;
	}

	public int[] Data()
	{
		return this.Cells;
	}

	public void Data(int[] value)
	{
		Cells = value;
	}

	public override string ToString()
	{
		string str = base.ToString();
		if (Cells != null)
		{
			str = str + StringResolver.Decode(-75526971) + Cells.Length + StringResolver.Decode(-75526954);
		}
		return str;
	}
}
