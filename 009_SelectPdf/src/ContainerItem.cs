/*
 * Draws and refreshes the appearance of a list-selection field that may have several child
 * widgets. The constructor turns each entry of the PathPoints array into a child proxy whose index
 * matches its array position, and CreateAttribute keeps the two aligned by appending to both.
 * Initialize and OnLoaded walk that array by index, drawing the item list with its selected rows
 * highlighted through DrawContent, either once per child or once for the field itself.
 */
using System.Collections.Generic;
using System.Drawing;

internal sealed class ContainerItem : ListSelectionBase
{
	/// <summary>
	/// Child proxies kept at the same indexes as the PathPoints array; Initialize and OnLoaded look
	/// them up by that index.
	/// </summary>
	private ItemList7 children;

	internal ContainerItem(PropertyBag3 properties, DocumentWriter2 writer) : base(properties, writer)
	{
		ObjectArray2 points = this.PathPoints();
		this.children = new ItemList7();
		if (points != null)
		{
			for (int i = 0; i < points.GetCount(); i++)
			{
				PropertyBag3 bag = writer.WriteObject(points[i]) as PropertyBag3;
				CloneableBase item = new CloneableBase(this, i, bag);
				this.children.AddItem(item);
			}
		}
	}

	public bool Resizable()
	{
		return base.IsDirty();
	}

	public void Resizable(bool value)
	{
		base.SetDirty(value);
	}

	public bool MultiSelect()
	{
		return (this.GetExportFlags() & ControlStyle.MultiSelect) != 0;
	}

	public void MultiSelect(bool value)
	{
		if (value)
		{
			this.SetExportFlags(this.GetExportFlags() | ControlStyle.MultiSelect);
		}
		else
		{
			this.SetExportFlags(this.GetExportFlags() & ~ControlStyle.MultiSelect);
		}
	}

	public ItemList7 Children()
	{
		return this.children;
	}

	internal void SetChildren(ItemList7 value)
	{
		this.children = value;
	}

	internal override void Initialize()
	{
		base.Initialize();
		PdfPage3 page = new PdfPage3(base.Bounds().Size);
		ObjectArray2 points = this.PathPoints();
		// With zero or one entry the field is drawn once at its own bounds onto the owner's
		// current record; only two or more entries take the per-child path.
		if (points != null && points.GetCount() > 1)
		{
			for (int i = 0; i < points.GetCount(); i++)
			{
				ElementProxy result = this.Children()[i];
				page = new PdfPage3(result.GetSize());
				this.DrawContent(page.GetOrCreateWriter(), result);
				// A child whose cached entry or current record is missing still has its content
				// drawn, but that content is not placed on any page.
				if (result.ResolveCachedEntry() != null && result.ResolveCachedEntry().GetCurrentRecord() != null)
				{
					result.ResolveCachedEntry().GetCurrentRecord().DrawForm(page, result.GetBounds().Location);
				}
			}
		}
		else
		{
			this.DrawContent(page.GetOrCreateWriter(), null);
			this.GetOwner().GetCurrentRecord().DrawForm(page, base.Bounds().Location);
		}
	}

	internal override void OnLoaded()
	{
		base.OnLoaded();
		ObjectArray2 points = this.PathPoints();
		if (points != null)
		{
			for (int i = 0; i < points.GetCount(); i++)
			{
				PropertyBag3 bag = this.Resolver().WriteObject(points[i]) as PropertyBag3;
				this.RefreshAppearance(bag, this.Children()[i]);
			}
		}
		else
		{
			// Without a PathPoints array, the field's own resolved dictionary supplies the
			// appearance.
			PropertyBag3 node = this.ResolveNode(this.GetProperties(), this.Resolver());
			this.RefreshAppearance(node, null);
		}
	}

	internal PropertyNode CreateChild(PropertyBag3 properties, PdfPage4 page)
	{
		DocumentWriter2 writer = page.GetDocument().GetSession().GetWriter();
		ContainerItem item = new ContainerItem(properties, writer);
		item.SetOwner(page);
		item.SetName2(this.BuildPath());
		item.Context().SetDictionary(this.Context().GetDictionary().CreateCopy(writer) as PropertyBag3);
		return item;
	}

	internal PdfAnnotation Clone()
	{
		// MemberwiseClone shares every reference, so the properties, dictionary and child list are
		// replaced with copies to keep edits on the clone from reaching the original. The new
		// children still wrap the original's source dictionaries.
		ContainerItem copy = this.MemberwiseClone() as ContainerItem;
		copy.SetProperties(this.GetProperties().CreateCopy(this.Resolver()) as PropertyBag3);
		copy.Context().SetDictionary(this.Context().GetDictionary().CreateCopy(this.Resolver()) as PropertyBag3);
		copy.SetChildren(new ItemList7());
		for (int i = 0; i < this.Children().GetCount(); i++)
		{
			CloneableBase item = new CloneableBase(copy, i, this.Children()[i].GetSource());
			copy.Children().AddItem(item);
		}
		return copy;
	}

	internal override ElementProxy CreateAttribute(PropertyBag3 properties)
	{
		base.CreateAttribute(properties);
		CloneableBase item = new CloneableBase(this, this.children.GetCount(), properties);
		this.children.AddItem(item);
		// Creates the array on first use so the new child's reference lands at the same index as
		// its proxy.
		if (this.PathPoints() == null)
		{
			this.GetProperties()[StringResolver.Decode(-75619268)] = new ObjectArray2();
		}
		this.PathPoints().Add(new ValueReference(properties));
		return item;
	}

	private void RefreshAppearance(PropertyBag3 properties, ElementProxy proxy)
	{
		if (properties != null && properties.ContainsKey2(StringResolver.Decode(-75574937)))
		{
			PropertyBag3 appearance = this.Resolver().WriteObject(properties.GetValue(StringResolver.Decode(-75574937))) as PropertyBag3;
			if (appearance != null && appearance.ContainsKey2(StringResolver.Decode(-75685673)))
			{
				RectangleF rectangleF = (proxy == null) ? base.Bounds() : proxy.GetBounds();
				PdfPage3 page = new PdfPage3(rectangleF.Size, false);
				page.GetOrCreateWriter().GetOutput().BeginSection(StringResolver.Decode(-75525652));
				page.GetOrCreateWriter().ApplyPageRotation();
				this.DrawContent(page.GetOrCreateWriter(), proxy);
				page.GetOrCreateWriter().GetOutput().EndSection();
				// The old entry is removed and replaced with a reference to the freshly drawn
				// page, and the dictionary is then stored back under the outer key.
				appearance.Remove(StringResolver.Decode(-75685673));
				appearance.SetEntry(StringResolver.Decode(-75685673), new ValueReference(page));
				properties.SetEntry(StringResolver.Decode(-75574937), appearance);
			}
			// When the outer key exists but lacks the inner entry, nothing is drawn and the form
			// is not marked for update.
			return;
		}
		if (this.GetForm().IsFlagged())
		{
			this.GetForm().SetNeedsUpdate(true);
		}
	}

	private void DrawContent(PageCanvas canvas, ElementProxy proxy)
	{
		PdfAnnotation.FromAnnotation snapshot;
		this.CreateSnapshot(out snapshot, proxy);
		// Zeroing the location draws in the appearance's own coordinate space, since the page was
		// sized from the bounds alone.
		snapshot.Bounds.Location = PointF.Empty;
		RenderState2 state = new RenderState2(snapshot.Bounds, snapshot.BackColor, snapshot.ForegroundColor, snapshot.OutlineShape, snapshot.BorderStyle, snapshot.BorderWidth, snapshot.ShadowColor, snapshot.Rotation);
		// When the parent is neither flagged nor active, the current state is cleared before the
		// rows are drawn.
		if (!this.Parent().IsFlagged())
		{
			if (!this.Parent().IsActive())
			{
				state.SetCurrent(null);
			}
		}
		ItemStore store = BuildItemStore(this.GetItems());
		BorderPainter.DrawHighlightedRows(canvas, state, store, this.GetSelectedIndices(), snapshot.Font, snapshot.TextFormat);
	}

	private ItemStore BuildItemStore(ChildList items)
	{
		ItemStore store = new ItemStore();
		foreach (NamedItem item in items)
		{
			store.Add9(new TextPair(item.GetName(), item.GetDisplayName()));
		}
		return store;
	}

	internal override float MeasureFontSize(Standard14Font font)
	{
		float result = 0f;
		float num = 0f;
		ChildList items = this.GetItems();
		if (items.GetCount() > 0)
		{
			MeasuredText text = new StandardFontMetrics(font, 12f);
			float widest = text.MeasureText(items[0].GetName()).Width;
			int count = items.GetCount();
			for (int i = 1; i < count; i++)
			{
				num = text.MeasureText(items[i].GetName()).Width;
				widest = ((widest > num) ? widest : num);
			}
			// Scales a 12-point measurement to a usable width four border widths narrower than the
			// bounds, capped at 12. Widest name 92 at 12 points, bounds width 50 and border 1 give
			// 12 × 46 / 92 = 6, while a widest name of 40 gives 13.8, capped to 12. An empty item
			// list returns 0.
			result = 12f * (base.Bounds().Size.Width - 4f * this.BorderWidth()) / widest;
			result = ((result > 12f) ? 12f : result);
		}
		return result;
	}
}
