/*
 * Stores values for a rows-by-columns grid in layers: a grid-wide Tag, per-column values, per-row
 * values and per-cell values. CellTypes records, for each cell, which layer answers a read.
 * Setters raise a cell's type, and ReadCell follows that type to the matching layer, falling back
 * to the Tag when a column or row value is missing. DeepCopy duplicates the type matrix, row
 * values and cell dictionary, Rotate remaps them to swapped dimensions, and ParseIndexMask turns a
 * text list of indices and ranges into a bool array.
 */
using System;
using System.Collections.Generic;

internal class CellGrid
{
	internal int ValueKind;

	internal int RowCount;

	internal int ColumnCount;

	/// <summary>
	/// Per cell, type 0 reads the Tag, 1 the column value, 2 the row value and 3 the cell
	/// dictionary; any other value makes ReadCell throw.
	/// </summary>
	internal byte[][] CellTypes;

	internal object Tag;

	internal object[] ColumnValues;

	internal object[] RowValues;

	/// <summary>
	/// Keys are strings built from fixed text, the row and the column; Rotate and DeepCopy read
	/// them back as strings.
	/// </summary>
	internal Dictionary<object, object> CellValues;

	/// <summary>
	/// Every cell starts at type 0, and a kind outside 0 to 2 leaves ValueKind at 0.
	/// </summary>
	public CellGrid(int rows, int columns, byte kind)
	{
		RowCount = rows;
		ColumnCount = columns;
		CellTypes = new byte[rows][];
		for (int i = 0; i < rows; i++)
		{
			CellTypes[i] = new byte[columns];
		}
		switch (kind)
		{
		default:
			return;
		case 1:
			ValueKind = 1;
			return;
		case 0:
			ValueKind = 0;
			return;
		case 2:
			ValueKind = 2;
			return;
		}
	}

	public virtual CellGrid CloneGrid()
	{
		return (CellGrid)DeepCopy();
	}

	/// <summary>
	/// Tag and ColumnValues are shared with the original through the memberwise copy. The type
	/// matrix, row values and cell dictionary become new containers holding the same element
	/// references.
	/// </summary>
	public virtual object DeepCopy()
	{
		CellGrid copy = null;
		try
		{
			copy = (CellGrid)MemberwiseClone();
		}
		catch (Exception)
		{
		}
		copy.CellTypes = new byte[RowCount][];
		for (int i = 0; i < RowCount; i++)
		{
			copy.CellTypes[i] = new byte[ColumnCount];
		}
		for (int j = 0; j < RowCount; j++)
		{
			for (int k = 0; k < ColumnCount; k++)
			{
				copy.CellTypes[j][k] = CellTypes[j][k];
			}
		}
		if (RowValues != null)
		{
			copy.RowValues = new object[RowCount];
			for (int l = 0; l < RowCount; l++)
			{
				copy.RowValues[l] = RowValues[l];
			}
		}
		if (CellValues != null)
		{
			copy.CellValues = new Dictionary<object, object>();
			foreach (string key in CellValues.Keys)
			{
				object value = CellValues[key];
				copy.CellValues[key] = value;
			}
		}
		return copy;
	}

	public virtual void Rotate(IntPoint size)
	{
		// Swaps width and height. Each entry at linear position p moves to column*size.X +
		// (rotated.Y - row - 1), where row = p / rotated.X and column = p % rotated.X; with size
		// X=2, Y=3, position 4 moves to 1*2 + 0 = 2.
		IntPoint rotated = new IntPoint(size.Y, size.X);
		byte[][] types = new byte[RowCount][];
		for (int i = 0; i < rotated.Y; i++)
		{
			for (int j = 0; j < rotated.X; j++)
			{
				types[j * size.X + (rotated.Y - i - 1)] = CellTypes[i * rotated.X + j];
			}
		}
		CellTypes = types;
		if (RowValues != null)
		{
			object[] rowValues = new object[RowCount];
			for (int k = 0; k < rotated.Y; k++)
			{
				for (int l = 0; l < rotated.X; l++)
				{
					rowValues[l * size.X + (rotated.Y - k - 1)] = RowValues[k * rotated.X + l];
				}
			}
			RowValues = rowValues;
		}
		if (CellValues == null || CellValues.Count <= 0)
		{
			return;
		}
		Dictionary<object, object> cellValues = new Dictionary<object, object>();
		foreach (string key in CellValues.Keys)
		{
			object value = CellValues[key];
			// The number between the first 't' and the first 'c' in the key is read as the linear
			// position, and the part from 'c' onward is kept unchanged in the new key.
			int rowMarker = key.IndexOf('t');
			int columnMarker = key.IndexOf('c');
			int position = int.Parse(key.Substring(rowMarker + 1, columnMarker - (rowMarker + 1)));
			int column = position % rotated.X;
			int row = position / rotated.X;
			int index = column * size.X + (rotated.Y - row - 1);
			cellValues[StringResolver.Decode(-75685763) + index + key.Substring(columnMarker)] = value;
		}
		CellValues = cellValues;
	}

	public virtual void SetTag(object tag)
	{
		Tag = tag;
	}

	public virtual object GetTag()
	{
		return Tag;
	}

	/// <summary>
	/// Only type 0 cells are raised to 1, so cells that already hold a row or cell value keep
	/// answering from those.
	/// </summary>
	public virtual void SetColumnValue(int column, object value)
	{
		if (ColumnValues == null)
		{
			ColumnValues = new object[ColumnCount];
		}
		for (int i = 0; i < RowCount; i++)
		{
			if (CellTypes[i][column] < 1)
			{
				CellTypes[i][column] = 1;
			}
		}
		ColumnValues[column] = value;
	}

	public virtual object GetColumnValue(int column)
	{
		if (ColumnValues == null || ColumnValues[column] == null)
		{
			return GetTag();
		}
		return ColumnValues[column];
	}

	/// <summary>
	/// Types 0 and 1 are raised to 2, so a row value overrides an earlier column value but not a
	/// cell value, and a later SetColumnValue does not take those cells back.
	/// </summary>
	public virtual void SetRowValue(int row, object value)
	{
		if (RowValues == null)
		{
			RowValues = new object[RowCount];
		}
		for (int i = 0; i < ColumnCount; i++)
		{
			if (CellTypes[row][i] < 2)
			{
				CellTypes[row][i] = 2;
			}
		}
		RowValues[row] = value;
	}

	public virtual object GetRowValue(int row)
	{
		if (RowValues == null || RowValues[row] == null)
		{
			return GetTag();
		}
		return RowValues[row];
	}

	public virtual void SetCellValue(int row, int column, object value)
	{
		if (CellValues == null)
		{
			CellValues = new Dictionary<object, object>();
		}
		// A cell value always wins, whatever type the cell had before.
		CellTypes[row][column] = 3;
		CellValues[StringResolver.Decode(-75685763) + row.ToString() + StringResolver.Decode(-75684914) + column] = value;
	}

	public virtual object GetCellValue(int row, int column)
	{
		return ReadCell(row, column);
	}

	internal virtual object ReadCell(int row, int column)
	{
		switch (CellTypes[row][column])
		{
		case 1:
			return GetColumnValue(column);
		case 0:
			return GetTag();
		case 2:
			return GetRowValue(row);
		case 3:
			// Uses the same key format as SetCellValue; a type 3 cell with no entry throws
			// KeyNotFoundException from the dictionary.
			return CellValues[StringResolver.Decode(-75685763) + row.ToString() + StringResolver.Decode(-75684914) + column.ToString()];
		default:
			throw new ArgumentException(StringResolver.Decode(-75566973));
		}
	}

	public virtual byte GetCellType(int row, int column)
	{
		return CellTypes[row][column];
	}

	public virtual bool HasColumnValue(int column)
	{
		if (ColumnValues != null && ColumnValues[column] != null)
		{
			return true;
		}
		return false;
	}

	public virtual bool HasRowValue(int row)
	{
		if (RowValues != null && RowValues[row] != null)
		{
			return true;
		}
		return false;
	}

	public virtual bool HasCellValue(int row, int column)
	{
		object value;
		if (CellValues != null && CellValues.TryGetValue(StringResolver.Decode(-75685763) + row.ToString() + StringResolver.Decode(-75684914) + column.ToString(), out value) && value != null)
		{
			return true;
		}
		return false;
	}

	/// <summary>
	/// Parses a list such as "x1,3-5" with count 6 into true at 1, 3, 4 and 5. The first character
	/// is skipped, digits build a number, ',' closes an item and '-' opens a range that the next
	/// number closes. Each number must lie in 0 to count-1. Any other character, a separator with
	/// no number before it, or a missing final number throws ArgumentException.
	/// </summary>
	public static bool[] ParseIndexMask(string mask, int count)
	{
		int length = mask.Length;
		char current = mask[0];
		int number = -1;
		int previous = -1;
		bool inRange = false;
		bool[] result = new bool[count];
		for (int i = 1; i < length; i++)
		{
			current = mask[i];
			if (char.IsDigit(current))
			{
				if (number == -1)
				{
					number = 0;
				}
				number = number * 10 + (current - 48);
				continue;
			}
			if (number == -1 || (current != ',' && current != '-'))
			{
				throw new ArgumentException(StringResolver.Decode(-75509911) + mask);
			}
			if (number < 0 || number >= count)
			{
				throw new ArgumentException(StringResolver.Decode(-75566942) + mask + StringResolver.Decode(-75567014) + number);
			}
			if (current == ',')
			{
				if (inRange)
				{
					// Fills the interior of a range; both ends are set by result[number], one at
					// the '-' and one here.
					for (int j = previous + 1; j < number; j++)
					{
						result[j] = true;
					}
				}
				inRange = false;
			}
			else
			{
				inRange = true;
			}
			result[number] = true;
			previous = number;
			number = -1;
		}
		if (number < 0 || number >= count)
		{
			throw new ArgumentException(StringResolver.Decode(-75566942) + mask + StringResolver.Decode(-75567014) + number);
		}
		if (inRange)
		{
			for (int k = previous + 1; k < number; k++)
			{
				result[k] = true;
			}
		}
		result[number] = true;
		return result;
	}
}
