/// <summary>
/// A choice field whose items carry their own checked state
/// </summary>
internal sealed partial class ListBinding : ChoiceControlBase
{
	/// <summary>
	/// Gets if the current item is checked
	/// </summary>
	/// <returns></returns>
	public bool IsChecked()
	{
		// With no items the result is always false; otherwise it comes from the item at index
		// Rotation().
		bool value = false;

		if (Cells().GetCount() > 0)
		{
			value = Cells()[Rotation()].IsActive();
		}

		return value;
	}

	/// <summary>
	/// Sets if the current item is checked
	/// </summary>
	/// <param name="value"></param>
	public void SetChecked2(bool value)
	{
		// A read-only field ignores the call silently, so item state, the SetIsInitialized call
		// and the settings entry are all left untouched.
		if ((GetExportFlags() & bsq.ReadOnly) != 0)
		{
			return;
		}

		// With items, only the one at Rotation() changes; without items the field's own checked
		// state is set instead.
		if (Cells().GetCount() > 0)
		{
			Cells()[Rotation()].SetActive(value);
		}
		else
		{
			SetChecked(value);
		}

		__n5230b0ab818c1e4beeb5a503().SetIsInitialized(true);

		// Mirrors the result onto a ButtonItem in the parent's settings, found by the field name
		// with a resolved substring removed; a missing entry or one of another type is skipped.
		if (Parent().isEnabled && (Parent() as FormDataManager).GetUseSettings())
		{
			string key = GetName().Replace(StringResolver.Decode(-75673235), string.Empty);
			ButtonItem item = (Parent() as FormDataManager).FindSettingsEntry(key) as ButtonItem;

			if (item != null)
			{
				item.SetChecked(IsChecked());
			}
		}
	}

	/// <summary>
	/// Gets the value color
	/// </summary>
	/// <returns></returns>
	public DeviceColor Value()
	{
		return InteriorColor();
	}

	/// <summary>
	/// Sets the value color
	/// </summary>
	/// <param name="value"></param>
	public void SetInteriorColor(DeviceColor value)
	{
		// Each colour and shape setter applies the change first, then marks the field dirty and
		// expanded only when the parent isn't already set to refresh.
		WriteBorderPath(value);
		if (!Parent().GetShouldRefresh())
		{
			SetDirty2(true);
			SetExpanded(true);
		}
	}

	/// <summary>
	/// Gets the content color
	/// </summary>
	/// <returns></returns>
	public DeviceColor Amount()
	{
		return Contents();
	}

	/// <summary>
	/// Sets the content color
	/// </summary>
	/// <param name="value"></param>
	public void SetValue(DeviceColor value)
	{
		ApplyColor(value);
		if (!Parent().GetShouldRefresh())
		{
			SetDirty2(true);
			SetExpanded(true);
		}
	}

	/// <summary>
	/// Gets the marker shape
	/// </summary>
	/// <returns></returns>
	public ShapeKind Kind()
	{
		return MarkerShape();
	}

	/// <summary>
	/// Sets the marker shape
	/// </summary>
	/// <param name="value"></param>
	public void SetKind(ShapeKind value)
	{
		SetMarkerShape(value);
		if (!Parent().GetShouldRefresh())
		{
			SetDirty2(true);
			SetExpanded(true);
		}
	}

	/// <summary>
	/// Gets the items
	/// </summary>
	/// <returns></returns>
	public ItemList6 Cells()
	{
		return Items() as ItemList6;
	}

	internal void SetCells(ItemList6 value)
	{
		Items(value);
	}

	internal override ColorStyleElement CreateItem(int index, PropertyBag3 properties)
	{
		return new SettingsSnapshot(this, index, properties);
	}

	internal override void Initialize()
	{
		base.Initialize();

		// With a PathPoints array each item draws its own on or off state from its cached entry,
		// skipping items without one; items are indexed by the point count, so Cells() must hold
		// at least that many items.
		ObjectArray2 points = PathPoints();
		if (points != null)
		{
			for (int c = 0; c < points.GetCount(); c++)
			{
				SettingsSnapshot item = Cells()[c];
				ButtonState state = item.IsActive() ? ButtonState.On : ButtonState.Off;

				if (item.ResolveCachedEntry() != null)
				{
					DrawState(item.ResolveCachedEntry().GetCurrentRecord(), state, item);
				}
			}

			return;
		}

		// Without PathPoints the field draws one state for itself and passes null as the item.
		ButtonState ownState = IsChecked() ? ButtonState.On : ButtonState.Off;
		DrawState(__nbd3c38190abe05eacd06bcb7().GetCurrentRecord(), ownState, null);
	}

	internal override void OnLoaded()
	{
		base.OnLoaded();

		// Follows Initialize: each point is resolved to its property bag and paired with the item
		// at the same index.
		ObjectArray2 points = PathPoints();
		if (points != null)
		{
			for (int c = 0; c < points.GetCount(); c++)
			{
				PropertyBag3 properties = Resolver().WriteObject(points[c]) as PropertyBag3;
				EnsureImages(properties, Cells()[c]);
			}

			return;
		}

		PropertyBag3 own = ResolveNode(GetProperties(), Resolver());
		base.EnsureImages(own, null);
	}

	internal PropertyNode CreateFor(PropertyBag3 properties, PdfPage4 page)
	{
		// The copy is bound to the target page's writer, named with this field's BuildPath() and
		// given its own copy of the context bag.
		DocumentWriter2 writer = page.GetDocument().alpt().apod();
		ListBinding copy = new ListBinding(properties, writer);
		copy.SetOwner(page);
		copy.SetName2(BuildPath());
		copy.Context().rqx(Context().rqw().CreateCopy(writer) as PropertyBag3);
		return copy;
	}

	internal PdfAnnotation Duplicate()
	{
		// MemberwiseClone shares every reference, so the property bag, context bag and item list
		// are replaced, and each new item is created with the copy as its owner rather than this
		// field.
		ListBinding copy = MemberwiseClone() as ListBinding;
		copy.SetProperties(GetProperties().CreateCopy(Resolver()) as PropertyBag3);
		copy.Context().rqx(Context().rqw().CreateCopy(Resolver()) as PropertyBag3);
		copy.SetCells(new ItemList6());

		for (int c = 0; c < Cells().GetCount(); c++)
		{
			SettingsSnapshot item = new SettingsSnapshot(copy, c, Cells()[c].GetSource());
			copy.Cells().AddItem(item);
		}

		return copy;
	}

	internal override ElementProxy CreateAttribute(PropertyBag3 properties)
	{
		base.CreateAttribute(properties);

		// The new item takes index Cells().GetCount(), the slot its reference gets in PathPoints
		// while both lists stay in step; when Cells() is null the point is still added and null is
		// returned.
		SettingsSnapshot item = null;
		if (Cells() != null)
		{
			item = new SettingsSnapshot(this, Cells().GetCount(), properties);
			Cells().AddItem(item);
		}

		if (PathPoints() == null)
		{
			GetProperties()[StringResolver.Decode(-75619268)] = new ObjectArray2();
		}

		PathPoints().Add(new ValueReference(properties));
		return item;
	}
}
