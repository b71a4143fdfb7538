/*
 * Layout cell with an origin and a maximum width and height, holding child nodes and supplying
 * fixed values for some entry keys. The constructor clamps both limits to at least 1, and
 * SetOrigin moves the cell and shrinks its height to fit under a limit. ResolveSource hands out a
 * pending SolidBrush from lze, or else a new SolidBrush wrapping this cell. Clone copies the
 * position, the limits and the entry map, and copies the child list only on request.
 */
using System;
using System.Collections.Generic;

internal sealed class CellLayout : ShapeBase<CellLayout>
{
	private static readonly DrawableBase scaleEntry = new HalfScale(0.5f);

	private int originX;

	private int originY;

	private int maxWidth;

	private int maxHeight;

	protected internal ConfigurationBuilder descriptor;

	public CellLayout(int maxWidth, int maxHeight)
	{
		this.maxWidth = Math.Max(maxWidth, 1);
		this.maxHeight = Math.Max(maxHeight, 1);
	}

	public override IIterator ResolveSource()
	{
		// If lze is a SolidBrush it is returned and lze advances to hry's result, so repeated
		// calls consume it. Any other kind is logged and a new proxy is built instead.
		SolidBrush brush = null;
		if (lze != null)
		{
			if (lze is SolidBrush)
			{
				brush = (SolidBrush) lze;
				lze = lze.hry();
			}
			else
			{
				LogFactory.pee(typeof(IProbe)).hgh(StringTable.qdu(-1702893968));
			}
		}
		if (brush != null)
		{
			return brush;
		}
		return CreateProxy();
	}

	public int GetOriginX()
	{
		return originX;
	}

	public int GetOriginY()
	{
		return originY;
	}

	public int GetMaxWidth()
	{
		return maxWidth;
	}

	public int GetMaxHeight()
	{
		return maxHeight;
	}

	public CellLayout AddItem(IShape item)
	{
		lzf.Add((INode) item);
		return this;
	}

	public CellLayout AddItem(Marker2 item)
	{
		lzf.Add((INode) item);
		return this;
	}

	/// <summary>
	/// The entry dictionary and lzg are copied into new collections, but the items in them are
	/// shared. Without withItems the copy keeps whatever lzf a new cell starts with.
	/// </summary>
	public CellLayout Clone(bool withItems)
	{
		CellLayout copy = new CellLayout(maxWidth, maxHeight);
		copy.originX = originX;
		copy.originY = originY;
		copy.aakm = new Dictionary<int, object>(aakm);
		if (lzg != null)
		{
			copy.lzg = new ItemList2<pd>(lzg);
		}
		if (withItems)
		{
			copy.lzf = new List<INode>(lzf);
		}
		return copy;
	}

	/// <summary>
	/// Key 9 returns one shared HalfScale of 0.5 and keys 47 to 50 return Dimension.pth(2f); other
	/// keys go to the base. T1 must fit the returned object, or the cast throws
	/// InvalidCastException.
	/// </summary>
	public override T1 GetEntry<T1>(int key)
	{
		if (key == 9)
		{
			return (T1) (object) scaleEntry;
		}
		if (key >= 47 && key <= 50)
		{
			return (T1) (object) Dimension.pth(2f);
		}
		return base.GetEntry<T1>(key);
	}

	public override string ToString()
	{
		return MessageFormatter.abzr(StringTable.qdu(-1702894135), new object[] { originX, originY, maxWidth, maxHeight });
	}

	public override FluentBuilderBase GetDescriptor()
	{
		if (descriptor == null)
		{
			descriptor = new ConfigurationBuilder(StringTable.qdu(-1702974626));
		}
		return descriptor;
	}

	protected internal override IIterator CreateProxy()
	{
		return new SolidBrush(this);
	}

	/// <summary>
	/// Height becomes the smaller of its current value and limit minus y. Example: maxHeight 100, y
	/// 30 and limit 80 give 50. Unlike the constructor this does not clamp to 1, so a y at or past
	/// limit leaves a height of zero or less.
	/// </summary>
	protected internal CellLayout SetOrigin(int x, int y, int limit)
	{
		originX = x;
		originY = y;
		maxHeight = Math.Min(maxHeight, limit - originY);
		return this;
	}
}
