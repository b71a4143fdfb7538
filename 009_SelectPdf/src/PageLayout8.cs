/*
 * Lays out one page of a drawing into a PDF page and carries leftover items to the next page.
 * ComputeBounds trims the page height against row breaks and then shape breaks, and a form field
 * that would pass the clip height cuts the page just above itself. It then places every label,
 * annotation and form field whose Y falls inside the cut page. AdjustItemsY then moves the
 * remaining labels up by the page height. Radio groups are tracked in instance fields across
 * calls, so one group can span several pages.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;

internal sealed class PageLayout8 : PageLayoutEngine2
{
	/// <summary>
	/// Each radio group key, made of the tooltip and prefix joined by a fixed separator, recorded
	/// once.
	/// </summary>
	private List<string> groupKeys = new List<string>();

	/// <summary>
	/// Flat records of four entries per radio group: the key, a count of buttons seen after the
	/// first, the selected index (-1 for none), and the RadioGroup. Entries are found at the key's
	/// IndexOf plus 1, 2 or 3.
	/// </summary>
	private ArrayList radioGroupStates = new ArrayList();

	public PageLayout8(MetafileDrawing drawing)
		: base(drawing)
	{
	}

	public MetafileDrawing GetOwner()
	{
		return GetPageSource() as MetafileDrawing;
	}

	private ValueCollection2 GetBreakRows()
	{
		return GetOwner().Page();
	}

	private ShapeList GetBreakShapes()
	{
		return GetOwner().Document();
	}

	/// <summary>
	/// Removes the labels just placed from the owner's shapes, then moves every remaining label up
	/// by offset so its Y is measured from the next page's top; for example, with offset 700 a
	/// label at Y 900 moves to 200.
	/// </summary>
	internal void AdjustItemsY(ArrayList items, float offset)
	{
		foreach (PositionedLabel item in items)
		{
			GetOwner().Shapes().Remove(item);
		}
		// This empties the caller's own list, because the parameter is only rebound to a new list
		// afterwards.
		items.Clear();
		items = GetOwner().Shapes().Clone() as ArrayList;
		GetOwner().Shapes().Clear();
		foreach (PositionedLabel item2 in items)
		{
			RectangleF rectangleF = item2.GetBounds();
			float y = rectangleF.Y;
			PositionedLabel label = item2;
			rectangleF = item2.GetBounds();
			float x = rectangleF.X;
			float shiftedY = y - offset;
			rectangleF = item2.GetBounds();
			float width = rectangleF.Width;
			rectangleF = item2.GetBounds();
			label.SetBounds(new RectangleF(x, shiftedY, width, rectangleF.Height));
			GetOwner().Shapes().Add(item2);
		}
	}

	/// <summary>
	/// Returns the area for this page with its Height trimmed and adds annotations and form fields
	/// to page as a side effect. position.Y is where this page starts in drawing coordinates.
	/// </summary>
	protected override RectangleF ComputeBounds(PdfPage4 page, RectangleF area, RectangleF position, ElementLayout layout)
	{
		if (layout == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75621030));
		}
		RectangleF rectangleF = base.ComputeBounds(page, area, position, layout);
		// With no FlagSet3, enabled stays true, so row trimming is skipped while shape trimming
		// still runs. aiul turns off both, and Ready turns off all trimming.
		FlagSet3 flagSet = layout.GetTransform() as FlagSet3;
		bool enabled = true;
		if (flagSet != null)
		{
			enabled = flagSet.GetEnabled();
		}
		bool skipRows = enabled;
		bool skipShapes = flagSet?.GetActive() == true;
		bool skipAll = flagSet?.GetReady() == true;
		if (flagSet != null && flagSet.aiul)
		{
			skipShapes = (skipRows = true);
		}
		// Trimming runs only while IsDirty is false.
		if (!IsDirty())
		{
			if (GetBreakRows() != null && !skipRows && !skipAll)
			{
				// The bottom is converted into points at the owner's vertical DPI, passed through
				// GetLowestValue of the break rows, and converted back.
				float bottom = position.Y + rectangleF.Height;
				DpiConverter converter = new DpiConverter(GetOwner().GetVerticalDpi());
				bottom = converter.ToBase(bottom, MeasureUnit2.Point);
				bottom = GetBreakRows().GetLowestValue(bottom);
				// When the content is taller than the page, the bottom is stepped back 2 points
				// and looked up once more.
				if (!(rectangleF.Height <= page.GetDisplaySize().Height))
				{
					bottom -= 2f;
					bottom = GetBreakRows().GetLowestValue(bottom);
				}
				bottom = converter.FromBase(bottom, MeasureUnit2.Point);
				float available = 0f;
				// A row result at or above position.Y gives no usable height, so the full page
				// height is used instead. The height is then capped at the page height.
				available = ((!(bottom > position.Y)) ? page.GetDisplaySize().Height : (bottom - position.Y));
				rectangleF.Height = ((page != null && page.GetDisplaySize().Height < available) ? page.GetDisplaySize().Height : available);
				// For a non-zero rect Y, any excess past the page is cut and the bottom is looked
				// up again. For example, Y 300, available 480 and page height 700 give an overflow
				// of 80 and a height of 400 before the lookup.
				if (rectangleF.Y != 0f)
				{
					float pageBottom = rectangleF.Y + available;
					if (pageBottom > page.GetDisplaySize().Height)
					{
						float overflow = pageBottom - page.GetDisplaySize().Height;
						rectangleF.Height = available - overflow;
						bottom = position.Y + rectangleF.Height;
						bottom = converter.ToBase(bottom, MeasureUnit2.Point);
						bottom = GetBreakRows().GetLowestValue(bottom);
						bottom = converter.FromBase(bottom, MeasureUnit2.Point);
						if (bottom > position.Y)
						{
							available = bottom - position.Y;
						}
						rectangleF.Height = ((page != null && page.GetDisplaySize().Height < available) ? page.GetDisplaySize().Height : available);
					}
				}
			}
			if (GetBreakShapes() != null && !skipShapes && !skipAll)
			{
				float height = rectangleF.Height;
				float shapeBottom = position.Y + rectangleF.Height;
				DpiConverter shapeConverter = new DpiConverter(GetOwner().GetVerticalDpi());
				shapeBottom = shapeConverter.ToBase(shapeBottom, MeasureUnit2.Point);
				shapeBottom = GetBreakShapes().HitDistance(shapeBottom);
				shapeBottom = shapeConverter.FromBase(shapeBottom, MeasureUnit2.Point);
				// A bottom that moved, judged after rounding, is floored to a whole value; an
				// unchanged bottom keeps its fraction.
				if (Math.Round(shapeBottom) != Math.Round(position.Y + rectangleF.Height))
				{
					shapeBottom = (float)Math.Floor(shapeBottom);
				}
				float shapeHeight = 0f;
				if (shapeBottom > position.Y)
				{
					shapeHeight = shapeBottom - position.Y;
				}
				if (shapeHeight == 0f || GetBreakRows() == null || GetBreakRows().GetCount() == 0)
				{
					rectangleF.Height = height;
				}
				else
				{
					// The shape height is taken only when position is taller than the paint size.
					// The row lookup below starts from whatever height results.
					if (position.Height > layout.GetPaint().__n2233a72ebfd72adeb1235ea9().Height)
					{
						rectangleF.Height = shapeHeight;
					}
					if (GetBreakRows() != null && !skipRows)
					{
						shapeBottom = position.Y + rectangleF.Height;
						shapeBottom = shapeConverter.ToBase(shapeBottom, MeasureUnit2.Point);
						shapeBottom = GetBreakRows().GetLowestValue(shapeBottom);
						shapeBottom = shapeConverter.FromBase(shapeBottom, MeasureUnit2.Point);
						if (shapeBottom > position.Y)
						{
							shapeHeight = shapeBottom - position.Y;
						}
						rectangleF.Height = ((page != null && page.GetDisplaySize().Height < shapeHeight) ? page.GetDisplaySize().Height : shapeHeight);
						// A zero result restores the earlier height when the page is taller than
						// the shape height. Otherwise, if the integer part of area.Height is
						// exactly 2 more than that of the new height, area.Height is used; for
						// example, 602.4 against 600.7.
						if (rectangleF.Height == 0f)
						{
							if (page.GetDisplaySize().Height > shapeHeight)
							{
								rectangleF.Height = height;
							}
						}
						else if (area.Height != 0f && page.GetDisplaySize().Height > shapeHeight && (int)area.Height == 2 + (int)rectangleF.Height)
						{
							rectangleF.Height = area.Height;
						}
					}
					else
					{
						rectangleF.Height = shapeHeight;
					}
				}
			}
		}
		// A form field that reaches past the clip height ends the page just above itself: 0.01
		// above for layers and fonts, exactly at its Y for brushes. Every such cut is taken here,
		// before anything is placed, so labels, annotations and fields below the lowest cut wait
		// for the next page, and the loops below cut no further.
		SizeF fieldClip = page.GetCurrentRecord().GetClipSize();
		foreach (ArrayList fields in new ArrayList[] { GetOwner().Layers(), GetOwner().Fonts(), GetOwner().Brushes() })
		{
			foreach (ChartElement field in fields ?? new ArrayList())
			{
				RectangleF fieldArea = field.GetBounds();
				if (position.Y <= fieldArea.Y && rectangleF.Height + position.Y >= fieldArea.Y && fieldArea.Y + fieldArea.Height > fieldClip.Height + position.Y)
				{
					rectangleF.Height = fieldArea.Y - ((fields == GetOwner().Brushes()) ? 0f : 0.01f) - position.Y;
				}
			}
		}
		// Labels placed on this page; AdjustItemsY removes them from the owner's shapes at the
		// end.
		ArrayList placed = new ArrayList();
		foreach (PositionedLabel item in GetOwner().Shapes())
		{
			// A shape's Y is compared with the trimmed height without subtracting position.Y,
			// because AdjustItemsY keeps these shapes measured from the current page top. One with
			// no style name becomes a TextLabel with its caption, and any other becomes a
			// LabeledRect with the style name.
			if (!(rectangleF.Height > item.GetBounds().Y))
			{
				continue;
			}
			if (string.IsNullOrEmpty(item.GetStyleName()))
			{
				TextLabel textLabel = new TextLabel(item.GetBounds(), item.GetCaption());
				textLabel.__n423304cbc5e3c86bffada9c8().aqhh(0f);
				page.EnsureAnnotations().__n4d52d0da7f8ced8a9f3b4606(textLabel);
			}
			else
			{
				LabeledRect labeledRect = new LabeledRect(item.GetBounds());
				labeledRect.__n423304cbc5e3c86bffada9c8().aqhh(0f);
				labeledRect.ApplyName(item.GetStyleName());
				page.EnsureAnnotations().__n4d52d0da7f8ced8a9f3b4606(labeledRect);
			}
			placed.Add(item);
		}
		foreach (PositionedLabel item2 in GetOwner().Annotations())
		{
			float currentHeight = rectangleF.Height;
			float top = position.Y;
			RectangleF itemBounds = item2.GetBounds();
			// Annotations use drawing coordinates. Only those strictly between position.Y and the
			// trimmed bottom are placed; they are shifted up by position.Y and named with their
			// font name.
			if (!(top < itemBounds.Y))
			{
				continue;
			}
			float limit = currentHeight + position.Y;
			itemBounds = item2.GetBounds();
			if (limit > itemBounds.Y)
			{
				RectangleF labelBounds = item2.GetBounds();
				labelBounds.Y -= position.Y;
				TextLabel fontLabel = new TextLabel(labelBounds);
				fontLabel.ApplyName(item2.GetFontName());
				page.EnsureAnnotations().__n4d52d0da7f8ced8a9f3b4606(fontLabel);
				placed.Add(item2);
			}
		}
		if (GetOwner().Layers() != null)
		{
			RadioGroup radioGroup = new RadioGroup(page, StringResolver.Decode(-75667581));
			foreach (ChartElement item3 in GetOwner().Layers())
			{
				float currentHeight = rectangleF.Height;
				float top = position.Y;
				RectangleF itemBounds = item3.GetBounds();
				// Layers, fonts and brushes share one rule: an item is placed when its Y lies
				// between position.Y and the trimmed bottom, both included.
				if (!(top <= itemBounds.Y))
				{
					continue;
				}
				float limit = currentHeight + position.Y;
				itemBounds = item3.GetBounds();
				if (!(limit >= itemBounds.Y))
				{
					continue;
				}
				itemBounds = item3.GetBounds();
				float itemTop = itemBounds.Y;
				itemBounds = item3.GetBounds();
				float itemBottom = itemTop + itemBounds.Height;
				SizeF clipSize = page.GetCurrentRecord().GetClipSize();
				// An item that reaches past the clip height ends the page 0.01 above itself and
				// stops the loop, leaving it and later items for the next page. For example,
				// position.Y 1000, clip height 700 and an item at Y 1650 with height 80 give a
				// height of 649.99.
				if (itemBottom > clipSize.Height + position.Y)
				{
					itemBounds = item3.GetBounds();
					rectangleF.Height = itemBounds.Y - 0.01f - position.Y;
					break;
				}
				RectangleF fieldBounds = item3.GetBounds();
				fieldBounds.Y -= position.Y;
				if (item3.GetLabel() == StringResolver.Decode(-75665529))
				{
					IFieldContainer textField = new IFieldContainer(page, item3.GetTooltip());
					textField.SetBounds(fieldBounds);
					textField.sll(item3.GetForeColor());
					textField.slj(item3.GetBorderColor());
					textField.sln(item3.GetFillColor());
					textField.sle(item3.GetShadowColor());
					// A null format gives Left, and a format matching none of the four values
					// leaves the alignment unset.
					if (item3.GetFormat() == StringResolver.Decode(-75621039))
					{
						textField.sle(TextAlignment.Right);
					}
					else if (item3.GetFormat() == StringResolver.Decode(-75621011) || item3.GetFormat() == null)
					{
						textField.sle(TextAlignment.Left);
					}
					else if (item3.GetFormat() == StringResolver.Decode(-75621000))
					{
						textField.sle(TextAlignment.Center);
					}
					else if (item3.GetFormat() == StringResolver.Decode(-75621003))
					{
						textField.sle(TextAlignment.Justify);
					}
					textField.htw(item3.GetCategory() ?? string.Empty);
					textField.htw(item3.GetWeight());
					textField.SetReadOnly(item3.IsBold());
					page.GetRootContent().mys().akxi()
						.apwt(textField);
				}
				else if (item3.GetLabel() == StringResolver.Decode(-75633984))
				{
					// For the first button of a group, the record starts with count 0 and selected
					// 0 if the button is visible, else -1. A new RadioGroup named by the tooltip
					// is then made.
					if (!radioGroupStates.Contains(item3.GetTooltip() + StringResolver.Decode(-75621113) + item3.GetPrefix()))
					{
						radioGroupStates.Add(item3.GetTooltip() + StringResolver.Decode(-75621113) + item3.GetPrefix());
						radioGroupStates.Add(0);
						int selected = ((!item3.IsVisible()) ? (-1) : 0);
						radioGroupStates.Add(selected);
						radioGroup = new RadioGroup(page, item3.GetTooltip());
					}
					else
					{
						// Later buttons reuse the stored group, move it to this page and bump the
						// count; a visible one makes the count the selected index. For example,
						// buttons that are hidden, visible, hidden end with selected index 1.
						radioGroup = radioGroupStates[radioGroupStates.IndexOf(item3.GetTooltip() + StringResolver.Decode(-75621113) + item3.GetPrefix()) + 3] as RadioGroup;
						radioGroup.SetOwner(page);
						radioGroupStates[radioGroupStates.IndexOf(item3.GetTooltip() + StringResolver.Decode(-75621113) + item3.GetPrefix()) + 1] = Convert.ToInt32(radioGroupStates[radioGroupStates.IndexOf(item3.GetTooltip() + StringResolver.Decode(-75621113) + item3.GetPrefix()) + 1]) + 1;
						if (item3.IsVisible())
						{
							radioGroupStates[radioGroupStates.IndexOf(item3.GetTooltip() + StringResolver.Decode(-75621113) + item3.GetPrefix()) + 2] = radioGroupStates[radioGroupStates.IndexOf(item3.GetTooltip() + StringResolver.Decode(-75621113) + item3.GetPrefix()) + 1];
						}
					}
					if (!groupKeys.Contains(item3.GetTooltip() + StringResolver.Decode(-75621113) + item3.GetPrefix()))
					{
						groupKeys.Add(item3.GetTooltip() + StringResolver.Decode(-75621113) + item3.GetPrefix());
					}
					CheckableItem radioItem = new CheckableItem(item3.GetCategory());
					radioItem.SetBounds(fieldBounds);
					radioItem.sll(item3.GetForeColor());
					radioItem.Shape(ShapeKind.Circle);
					radioGroup.GetItems().sxe(radioItem);
					if (Convert.ToInt32(radioGroupStates[radioGroupStates.IndexOf(item3.GetTooltip() + StringResolver.Decode(-75621113) + item3.GetPrefix()) + 2]) != -1)
					{
						radioGroup.SetSelectedIndex(Convert.ToInt32(radioGroupStates[radioGroupStates.IndexOf(item3.GetTooltip() + StringResolver.Decode(-75621113) + item3.GetPrefix()) + 2]));
					}
					// A count of 0 marks the first button, so the group is appended as the
					// record's fourth entry; on later buttons it is overwritten in place.
					if (Convert.ToInt32(radioGroupStates[radioGroupStates.IndexOf(item3.GetTooltip() + StringResolver.Decode(-75621113) + item3.GetPrefix()) + 1]) == 0)
					{
						radioGroupStates.Add(radioGroup);
					}
					else
					{
						radioGroupStates[radioGroupStates.IndexOf(item3.GetTooltip() + StringResolver.Decode(-75621113) + item3.GetPrefix()) + 3] = radioGroup;
					}
					// The group is added to the page content after every button, including on
					// later pages where SetOwner has moved it.
					page.GetRootContent().mys().akxi()
						.apwt(radioGroup);
				}
				else if (item3.GetLabel() == StringResolver.Decode(-75621091))
				{
					IFieldContainer multilineField = new IFieldContainer(page, item3.GetTooltip());
					multilineField.hub(true);
					multilineField.SetBounds(fieldBounds);
					multilineField.sll(item3.GetForeColor());
					multilineField.slj(item3.GetBorderColor());
					multilineField.sln(item3.GetFillColor());
					multilineField.sle(item3.GetShadowColor());
					if (item3.GetFormat() == StringResolver.Decode(-75621039))
					{
						multilineField.sle(TextAlignment.Right);
					}
					else if (item3.GetFormat() == StringResolver.Decode(-75621011) || item3.GetFormat() == null)
					{
						multilineField.sle(TextAlignment.Left);
					}
					else if (item3.GetFormat() == StringResolver.Decode(-75621000))
					{
						multilineField.sle(TextAlignment.Center);
					}
					else if (item3.GetFormat() == StringResolver.Decode(-75621003))
					{
						multilineField.sle(TextAlignment.Justify);
					}
					multilineField.SetReadOnly(item3.IsBold());
					multilineField.htw(item3.GetCategory() ?? string.Empty);
					page.GetRootContent().mys().akxi()
						.apwt(multilineField);
				}
				else if (item3.GetLabel() == StringResolver.Decode(-75621076) || item3.GetLabel() == StringResolver.Decode(-75633190) || item3.GetLabel() == StringResolver.Decode(-75621063))
				{
					CaptionLabel button = new CaptionLabel(page, item3.GetTooltip());
					button.SetBounds(fieldBounds);
					button.sll(item3.GetForeColor());
					button.SetCaption(item3.GetCategory() ?? string.Empty);
					page.GetRootContent().mys().akxi()
						.apwt(button);
				}
				else if (item3.GetLabel() == StringResolver.Decode(-75633184))
				{
					CheckBox checkBox = new CheckBox(page, item3.GetTooltip());
					checkBox.SetBounds(fieldBounds);
					checkBox.sll(item3.GetForeColor());
					checkBox.SetChecked(item3.IsVisible());
					RectangleF checkBounds = checkBox.Bounds();
					checkBox.SetBounds(checkBounds);
					page.GetRootContent().mys().akxi()
						.apwt(checkBox);
				}
				else if (item3.GetLabel() == StringResolver.Decode(-75730068))
				{
					IFieldContainer field = new IFieldContainer(page, item3.GetTooltip());
					field.hub(true);
					field.SetBounds(fieldBounds);
					field.sll(item3.GetForeColor());
					field.SetReadOnly(item3.IsBold());
					field.htw(item3.GetCategory() ?? string.Empty);
					page.GetRootContent().mys().akxi()
						.apwt(field);
				}
				else if (item3.GetLabel() == StringResolver.Decode(-75621067))
				{
					IFieldContainer otherField = new IFieldContainer(page, item3.GetTooltip());
					otherField.hub(true);
					otherField.SetBounds(fieldBounds);
					otherField.sll(item3.GetForeColor());
					otherField.SetReadOnly(item3.IsBold());
					otherField.htw(item3.GetCategory() ?? string.Empty);
					page.GetRootContent().mys().akxi()
						.apwt(otherField);
				}
			}
		}
		if (GetOwner().Fonts() != null)
		{
			// Choice fields use the same placement and cut rule as the layers.
			foreach (ChartElement item4 in GetOwner().Fonts())
			{
				float currentHeight = rectangleF.Height;
				float top = position.Y;
				RectangleF itemBounds = item4.GetBounds();
				if (!(top <= itemBounds.Y))
				{
					continue;
				}
				float limit = currentHeight + position.Y;
				itemBounds = item4.GetBounds();
				if (!(limit >= itemBounds.Y))
				{
					continue;
				}
				itemBounds = item4.GetBounds();
				float itemTop = itemBounds.Y;
				itemBounds = item4.GetBounds();
				float itemBottom = itemTop + itemBounds.Height;
				SizeF clipSize = page.GetCurrentRecord().GetClipSize();
				if (!(itemBottom <= clipSize.Height + position.Y))
				{
					itemBounds = item4.GetBounds();
					rectangleF.Height = itemBounds.Y - 0.01f - position.Y;
					break;
				}
				if (item4.GetLabel() == StringResolver.Decode(-75621690))
				{
					EditableComboBox2 comboBox = new EditableComboBox2(page, item4.GetTooltip());
					RectangleF comboBounds = item4.GetBounds();
					comboBounds.Y -= position.Y;
					comboBox.SetBounds(comboBounds);
					comboBox.sll(item4.GetForeColor());
					// Each row supplies a pair from its first two entries. The row whose index
					// equals the first entry of GetIndexes is selected; an empty array selects
					// none.
					for (int i = 0; i < item4.GetRows().Count; i++)
					{
						ArrayList row = item4.GetRows()[i];
						TextPair entry = new TextPair(row[0].ToString(), row[1].ToString());
						comboBox.GetItems().aqdn(entry);
						if (item4.GetIndexes().Length > 0 && item4.GetIndexes()[0] == i)
						{
							comboBox.SetSelectedIndex(i);
						}
					}
					page.GetRootContent().mys().akxi()
						.apwt(comboBox);
				}
				else if (item4.GetLabel() == StringResolver.Decode(-75621673))
				{
					SelectionElement listBox = new SelectionElement(page, item4.GetTooltip());
					RectangleF listBounds = item4.GetBounds();
					listBounds.Y -= position.Y;
					listBox.SetBounds(listBounds);
					listBox.sll(item4.GetForeColor());
					listBox.SetMultiSelect(true);
					for (int j = 0; j < item4.GetRows().Count; j++)
					{
						ArrayList row2 = item4.GetRows()[j];
						TextPair entry2 = new TextPair(row2[0].ToString(), row2[1].ToString());
						listBox.GetItems().aqdn(entry2);
					}
					// A single index selects one entry; any other count, including zero, goes
					// through SetSelectedIndices.
					if (item4.GetIndexes().Length == 1)
					{
						listBox.SetSelectedIndex(item4.GetIndexes()[0]);
					}
					else
					{
						listBox.SetSelectedIndices(item4.GetIndexes());
					}
					page.GetRootContent().mys().akxi()
						.apwt(listBox);
				}
			}
		}
		if (GetOwner().Brushes() != null)
		{
			foreach (ChartElement item5 in GetOwner().Brushes())
			{
				float currentHeight = rectangleF.Height;
				float top = position.Y;
				RectangleF itemBounds = item5.GetBounds();
				if (!(top <= itemBounds.Y))
				{
					continue;
				}
				float limit = currentHeight + position.Y;
				itemBounds = item5.GetBounds();
				if (!(limit >= itemBounds.Y))
				{
					continue;
				}
				itemBounds = item5.GetBounds();
				float itemTop = itemBounds.Y;
				itemBounds = item5.GetBounds();
				float itemBottom = itemTop + itemBounds.Height;
				SizeF clipSize = page.GetCurrentRecord().GetClipSize();
				if (!(itemBottom <= clipSize.Height + position.Y))
				{
					itemBounds = item5.GetBounds();
					// Brushes cut the page exactly at the item's Y, without the 0.01 margin used
					// above.
					rectangleF.Height = itemBounds.Y - position.Y;
					break;
				}
				CaptionLabel captionLabel = new CaptionLabel(page, item5.GetTooltip());
				RectangleF captionBounds = item5.GetBounds();
				captionBounds.Y -= position.Y;
				captionLabel.SetBounds(captionBounds);
				captionLabel.sll(item5.GetForeColor());
				captionLabel.SetCaption(item5.GetCategory() ?? string.Empty);
				page.GetRootContent().mys().akxi()
					.apwt(captionLabel);
			}
		}
		// Shifts the remaining labels by the final height so the next call sees them relative to
		// the next page.
		AdjustItemsY(placed, rectangleF.Height);
		return rectangleF;
	}

	/// <summary>
	/// Searches downward one whole step at a time, from the height down to 1. Each candidate at
	/// area.Y plus the step goes to the row lookup, and that result feeds the shape lookup; the
	/// search stops once either result is non-zero. With no hit, the current height is returned
	/// unchanged.
	/// </summary>
	protected override float GetHeight(RectangleF bounds, RectangleF area, PdfPage4 page)
	{
		RectangleF r = bounds;
		int passes = 0;
		bool found = false;
		float bottom = 0f;
		do
		{
			int step = (int)r.Height;
			while (step > 0)
			{
				bottom = area.Y + (float)step;
				DpiConverter converter = new DpiConverter(GetOwner().GetVerticalDpi());
				bottom = converter.ToBase(bottom, MeasureUnit2.Point);
				bottom = GetBreakRows().GetLowestValueOrZero(bottom);
				bottom = converter.FromBase(bottom, MeasureUnit2.Point);
				bool rowHit = bottom != 0f;
				float rowBottom = bottom;
				bottom = converter.ToBase(bottom, MeasureUnit2.Point);
				bottom = GetBreakShapes().HitDistanceOrZero(bottom);
				bottom = converter.FromBase(bottom, MeasureUnit2.Point);
				bool shapeHit = bottom != 0f;
				if (!shapeHit)
				{
					bottom = rowBottom;
				}
				found = rowHit || shapeHit;
				if (found)
				{
					// For example, with area.Y 50 and height 300 the first candidate is 350. A
					// shape result of 320 gives height 269, and a second pass starts from step
					// 269.
					bottom -= area.Y;
					r.Height = bottom - 1f;
					passes++;
					break;
				}
				step--;
			}
		}
		while (found && passes < 2);
		return r.Height;
	}
}
