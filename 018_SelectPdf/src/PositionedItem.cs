/*
 * Mutable record of one drag event: its DragEventType, its decimal X and Y position, an integer
 * modifiers value and its CoordinatePoint data. The setters store values without checks, and
 * nothing here interprets the modifiers value or converts the coordinates.
 */
using System;

internal sealed class PositionedItem
{
	private DragEventType type;

	private decimal x;

	private decimal y;

	private int modifiers;

	private CoordinatePoint data;

	public DragEventType Type
	{
		get
		{
			PositionedItem item = this;
			return item.type;
		}
		set
		{
			this.type = value;
		}
	}

	public decimal X
	{
		get
		{
			PositionedItem item = this;
			return item.x;
		}
		set
		{
			this.x = value;
		}
	}

	public decimal Y
	{
		get
		{
			PositionedItem item = this;
			return item.y;
		}
		set
		{
			this.y = value;
		}
	}

	public int Modifiers
	{
		get
		{
			PositionedItem item = this;
			return item.modifiers;
		}
		set
		{
			this.modifiers = value;
		}
	}

	public CoordinatePoint Data
	{
		get
		{
			PositionedItem item = this;
			return item.data;
		}
		set
		{
			this.data = value;
		}
	}
}
