/*
 * Abstract base for a table layout that answers bounds and offset queries by delegating to an
 * IVector table. Row2 serves as the limit passed to the limit-based queries. Subclasses supply
 * AreLinked, ComputeLimit and Position(int). The virtual members read Table and Graph on each
 * call, except ItemCount, which is counted once from Graph.Source at construction and not
 * refreshed.
 */
using System;
using System.Runtime.CompilerServices;

internal abstract class LayoutBase : NodeBase2, IOrdered, IBounds
{
	internal ParameterSet2 Graph;

	internal IVector Table;

	/// <summary>
	/// Set through SetLimit, which rejects negative values; it is the argument passed to Right,
	/// Bottom, Index and Position.
	/// </summary>
	internal int Row2;

	internal int ItemCount;

	public abstract bool AreLinked(int first, int second);

	public abstract int ComputeLimit(int index);

	public abstract int Position(int index);

	internal LayoutBase(IVector table, ParameterSet2 graph)
	{
		Table = table;
		Graph = graph;
		ItemCount = graph.Source.Count();
	}

	[SpecialName]
	public virtual void SetLimit(int limit)
	{
		if (limit < 0)
		{
			throw new ArgumentException(StringResolver.Decode(-75565349));
		}
		Row2 = limit;
	}

	[SpecialName]
	public virtual int MinX()
	{
		int capacity = Capacity();
		int minLevel = 10000;
		int count = Table.Count();
		for (int i = 0; i < count; i++)
		{
			int level = Table.Lookup(capacity, i).Level;
			if (level < minLevel)
			{
				minLevel = level;
			}
		}
		return Table.Compute(minLevel);
	}

	[SpecialName]
	public virtual int MinY()
	{
		int capacity = Capacity();
		int minLevel = 10000;
		int count = Table.Count();
		for (int i = 0; i < count; i++)
		{
			int level = Table.Lookup(capacity, i).Level;
			if (level < minLevel)
			{
				minLevel = level;
			}
		}
		return Table.Transform(minLevel);
	}

	[SpecialName]
	public virtual int Left()
	{
		return Table.Length();
	}

	[SpecialName]
	public virtual int Top()
	{
		return Table.Transform();
	}

	[SpecialName]
	public virtual int Right()
	{
		return Table.Count(Row2);
	}

	[SpecialName]
	public virtual int Bottom()
	{
		return Table.Normalize(Row2);
	}

	[SpecialName]
	public virtual int Columns()
	{
		return Table.Count();
	}

	[SpecialName]
	public virtual int Capacity()
	{
		return Table.Normalize();
	}

	[SpecialName]
	public virtual int Index()
	{
		return Table.Measure(Row2);
	}

	[SpecialName]
	public virtual int Position()
	{
		return Table.Flush(Row2);
	}

	[SpecialName]
	public virtual int Scale()
	{
		return Table.Apply();
	}

	[SpecialName]
	public virtual int Rows()
	{
		return Table.Lookup();
	}

	public virtual int GetFirstValueFor(int index)
	{
		return Table.Apply(index);
	}

	public virtual int GetSecondValueFor(int index)
	{
		return Table.Lookup(index);
	}

	/// <summary>
	/// Looks up the item at (row, column) first, so that its Level can be passed as the third
	/// argument.
	/// </summary>
	public virtual int GetFirstValueAt(int row, int column)
	{
		int level = Table.Lookup(row, column).Level;
		return Table.Compute(row, column, level);
	}

	public virtual int GetSecondValueAt(int row, int column)
	{
		int level = Table.Lookup(row, column).Level;
		return Table.Transform(row, column, level);
	}

	/// <summary>
	/// The second argument comes from Graph.Source's count for this index, not from Table.
	/// </summary>
	public virtual int GetPrimaryOffsetFor(int index)
	{
		int count = Graph.Source.Count(index);
		return Table.Compute(index, count);
	}

	public virtual int GetSecondaryOffsetFor(int index)
	{
		int count = Graph.Source.Count(index);
		return Table.Transform(index, count);
	}

	public virtual void SetPrimaryOffsetAt(int index, int offset)
	{
		Table.Apply(index, offset);
	}

	public virtual void Normalize()
	{
		Table.Reset();
	}

	public virtual IntPoint ResetPoint(IntPoint point)
	{
		return Table.Compute(point);
	}

	/// <summary>
	/// Reads the item's Level from the Capacity() row, the same row MinX scans, then queries Table
	/// with the column and that level.
	/// </summary>
	public virtual int GetSecondaryLimitFor(int column)
	{
		int capacity = Capacity();
		int level = Table.Lookup(capacity, column).Level;
		return Table.Count(column, level);
	}

	public virtual int GetColumnsFor(int column)
	{
		int capacity = Capacity();
		int level = Table.Lookup(capacity, column).Level;
		return Table.Normalize(column, level);
	}

	public virtual IntPoint SetPoint(IntPoint point)
	{
		return Table.Transform(point);
	}

	public virtual int Area()
	{
		return Table.Measure();
	}

	internal virtual QuadNode GetItem(int row, int column)
	{
		return Table.Lookup(row, column);
	}
}
