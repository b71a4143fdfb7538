/*
 * Reads a chain of shape records from a packet. For each record it copies the rows of the layout
 * item that the record refers to, moving every slot through the record's transform. Each ReadFrom
 * call replaces the earlier rows, and Rows returns the collected list.
 */
using System.Collections.Generic;
using System.Drawing;

internal sealed class RowTransformSource : LayoutItem
{
	[System.Runtime.CompilerServices.SpecialName]
	internal override IEnumerable<LayoutSlot[]> Rows()
	{
		return this.rows;
	}

	private static LayoutSlot TransformSlot(AffineMatrix2 a, LayoutSlot c)
	{
		LayoutSlot slot = new LayoutSlot(c.Level());
		// The new slot gets only the source slot's level and its transformed position.
		slot.Bounds(a.Transform(c.Bounds()));
		return slot;
	}

	private void AddTransformedRows(ShapeDataReader a)
	{
		// A record whose referenced item cannot be found under the owner adds no rows.
		LayoutItem item = this.GetOwner().FindItem(a.GetExtraMask());
		if (item == null)
		{
			return;
		}
		using (IEnumerator<LayoutSlot[]> enumerator = item.Rows().GetEnumerator())
		{
			while (enumerator.MoveNext())
			{
				LayoutSlot[] array = enumerator.Current;
				LayoutSlot[] array2 = new LayoutSlot[array.Length];
				int i = 0;
				while (i < array.Length)
				{
					array2[i] = RowTransformSource.TransformSlot(a.GetTransform(), array[i]);
					i++;
				}
				this.rows.Add(array2);
			}
		}
	}

	public override void ReadFrom(BinaryPacketReader a)
	{
		this.rows = new List<LayoutSlot[]>();
		ShapeDataReader shapeDataReader;
		// The loop runs at least once and continues while the last record read reports feature 5,
		// so the chain ends at the first record without it.
		do
		{
			shapeDataReader = new ShapeDataReader();
			shapeDataReader.Read(a);
			this.AddTransformedRows(shapeDataReader);
		}
		while (shapeDataReader.HasFeature(5));
	}

	private List<LayoutSlot[]> rows;
}
