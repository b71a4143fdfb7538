/*
 * Turns a tree of ReportItem blocks into PDF output in passes that share this object's fields.
 * Build loads page templates from the XML and runs Measure to give every block a size and an
 * extent. It then runs Paginate, a dry run of the placement rules against the template's printable
 * size that records where blocks split. Finally it resets positions and runs RenderItems, which
 * places and draws content on real pages and opens new pages from templates when content
 * overflows. Cursor state lives on each ReportItem, and Paginate's recorded fragment heights are
 * read back in order by DrawBackground. RenderToForm separately draws a block tree into nested
 * forms without pagination.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Xml;

internal sealed class PageRenderer3
{
	/// <summary>
	/// Target document set by Build and handed to every ReportPage template it loads.
	/// </summary>
	private PdfDocument2 document;

	/// <summary>
	/// Owner passed through to PictureElement.Draw; nothing else here reads it.
	/// </summary>
	private PdfDocument3 ownerDocument;

	/// <summary>
	/// Page that receives all drawing during RenderItems; every page break replaces it, so draw
	/// calls must fetch it afresh rather than keep an old reference.
	/// </summary>
	private PdfPage4 currentPage;

	/// <summary>
	/// Tallest child height seen by Measure, carried across recursive calls; it supplies a height
	/// for a container whose own measurement came out as zero.
	/// </summary>
	private float maxChildHeight;

	/// <summary>
	/// Template in effect; Paginate switches it at section and overflow breaks, and plain overflow
	/// breaks in RenderItems reuse it to dress the new page.
	/// </summary>
	private ReportPage currentTemplate;

	/// <summary>
	/// True only until RenderItems places its first child block; while true, the data-section page
	/// break for a child is skipped so that block lands on the page Build just created.
	/// </summary>
	private bool isFirstPage;

	/// <summary>
	/// Added to the root block's background height in DrawBackground; Build resets it to empty
	/// before rendering.
	/// </summary>
	private PointF pageOffset = PointF.Empty;

	/// <summary>
	/// Usable page area: the template's printable size during Measure and Paginate, the current
	/// page's display size during RenderItems. All overflow tests compare against its Height.
	/// </summary>
	private SizeF pageSize = SizeF.Empty;

	/// <summary>
	/// Templates keyed by pageName; Dictionary.Add throws ArgumentException if two templates share
	/// a name.
	/// </summary>
	private Dictionary<string, ReportPage> pages = new Dictionary<string, ReportPage>();

	/// <summary>
	/// Template name requested by the nearest data section (set by Paginate and RenderItems);
	/// overflow breaks for annotations and for keep-together or table breaks look it up and clear
	/// it. Build does not reset it between Paginate and RenderItems.
	/// </summary>
	private string nextPageName = string.Empty;

	/// <summary>
	/// Name Paginate's overflow breaks use to pick a template when non-empty; each break clears it.
	/// </summary>
	private string pendingPageName = string.Empty;

	/// <summary>
	/// Only stores the owner document; Build does all the work and fills the remaining fields.
	/// </summary>
	internal PageRenderer3(PdfDocument3 pdfDocument)
	{
		ownerDocument = pdfDocument;
	}

	/// <summary>
	/// Total of a column width list, used as the width of a table or row. Example: [100, 50.5, 30]
	/// gives 180.5; an empty list gives 0.
	/// </summary>
	private float SumWidths(List<float> widths)
	{
		float num = 0f;
		foreach (float width in widths)
		{
			num += width;
		}
		return num;
	}

	/// <summary>
	/// Fallback lookup by pageTitle for names that are not a dictionary key; a linear scan
	/// returning the first match in enumeration order, or null when no template has that title.
	/// </summary>
	private ReportPage FindPageByTitle(string title)
	{
		ReportPage result = null;
		foreach (KeyValuePair<string, ReportPage> page in pages)
		{
			if (page.Value.pageTitle == title)
			{
				result = page.Value;
				break;
			}
		}
		return result;
	}

	/// <summary>
	/// Measures a block bottom-up: each child is measured first (recursively for ReportItem
	/// children), then its size is folded into item.size by the item's flow direction. Sizes are
	/// added to item.size rather than assigned from zero, so a tree is measured once. empty keeps
	/// the tallest and widest child on the current line, num indexes the parent table's column
	/// widths for row cells, and flag lets maxChildHeight be reset once. The result is stored in
	/// item.size, copied to item.extent for Paginate, and returned.
	/// </summary>
	internal SizeF Measure(ReportItem item)
	{
		SizeF sizeF = SizeF.Empty;
		int num = 0;
		bool flag = true;
		SizeF empty = SizeF.Empty;
		foreach (KeyValuePair<string, TextElement3> entry in item.Children().GetItems())
		{
			ItemNode2 element = entry.Value as ItemNode2;
			if (element is ReportItem)
			{
				ReportItem child = element as ReportItem;
				// Parent is set here, before any use, because the row width logic below and the
				// upward walks in ReleaseParentSpace and CarryOverHeight follow it.
				child.Parent = item;
				sizeF = Measure(child);
				// A row takes the summed column widths of its table. Example: parent widths [100,
				// 80] make the row 180 wide, whatever its cells measured.
				if (child.FlowDirection() == BlockDirection.Row && (child.Parent as ReportItem).widths.Count > 0)
				{
					sizeF.Width = SumWidths((child.Parent as ReportItem).widths);
					child.size.Width = sizeF.Width;
				}
				// A default-direction block whose node name differs from
				// StringResolver.Decode(-75951343) is sized by its declared Width() and Height(),
				// not by its content; both branches give the same size.
				if (child.FlowDirection() == default(BlockDirection) && child.Node.Name != StringResolver.Decode(-75951343) && child.Parent != null && child.Parent.Node != null && child.Parent.Node.Name != StringResolver.Decode(-75951343))
				{
					sizeF = new SizeF(child.Width(), child.Height());
				}
				else if (child.FlowDirection() == default(BlockDirection) && child.Node.Name != StringResolver.Decode(-75951343))
				{
					sizeF = new SizeF(child.Width(), child.Height());
				}
				else
				{
					// Other blocks add their top and bottom format margins to the content height;
					// left and right margins are added only when no explicit width was given.
					sizeF.Height += child.GetFormat().GetTop() + child.GetFormat().GetBottom();
					if (child.Width() == 0f)
					{
						sizeF.Width += child.GetFormat().GetLeft() + child.GetFormat().GetRight();
					}
					// A horizontally flowing child with an explicit width never reports more than
					// that width, even if its content measured wider.
					if ((child.FlowDirection() == BlockDirection.LeftToRight || child.FlowDirection() == BlockDirection.RightToLeft) && child.Width() > 0f && sizeF.Width > child.Width())
					{
						sizeF.Width = child.Width();
					}
				}
				// A child that measured zero height but has children takes the tallest child
				// height seen plus its top and bottom margins; maxChildHeight is then cleared so
				// it is not reused by the next block.
				if (child.size.Height == 0f)
				{
					if (sizeF.Height == 0f && child.Children().GetCount() > 0)
					{
						sizeF.Height = maxChildHeight + child.GetFormat().GetTop() + child.GetFormat().GetBottom();
						maxChildHeight = 0f;
					}
					child.size = sizeF;
				}
				if (child.Width() > 0f && child.Width() > child.size.Width)
				{
					child.size.Width = child.Width();
				}
				child.size = sizeF;
			}
			else if (element is TextField2 textField)
			{
				if (textField.GetOwner() != Visibility.Hidden)
				{
					sizeF = textField.ComputeSize2();
				}
				else
				{
					sizeF = SizeF.Empty;
				}
			}
			else if (element is ReportValueCell valueCell)
			{
				if (valueCell.GetOwner() != Visibility.Hidden)
				{
					sizeF = valueCell.GetPreferredSize();
				}
				else
				{
					sizeF = SizeF.Empty;
				}
			}
			else if (element is XmlTextCell textCell)
			{
				if (textCell.GetOwner() != Visibility.Hidden)
				{
					sizeF = textCell.MeasureSize();
				}
				else
				{
					sizeF = SizeF.Empty;
				}
			}
			else if (element is ButtonItem button)
			{
				if (button.GetOwner() != Visibility.Hidden)
				{
					sizeF = button.ComputeSize();
				}
				else
				{
					sizeF = SizeF.Empty;
				}
			}
			else if (element is ChoiceField2 choiceField)
			{
				if (choiceField.GetOwner() != Visibility.Hidden)
				{
					sizeF = choiceField.ComputeSize();
				}
				else
				{
					sizeF = SizeF.Empty;
				}
			}
			else if (element is ChoiceField3 optionField)
			{
				if (optionField.GetOwner() != Visibility.Hidden)
				{
					sizeF = optionField.ComputeSize();
				}
				else
				{
					sizeF = SizeF.Empty;
				}
			}
			else if (element is LabelItem2 label)
			{
				if (label.GetOwner() != Visibility.Hidden)
				{
					sizeF = label.ComputeSize();
				}
				else
				{
					sizeF = SizeF.Empty;
				}
			}
			else if (element is ShapeElement4 shape)
			{
				if (shape.GetOwner() != Visibility.Hidden)
				{
					sizeF = shape.ComputeSize();
				}
				else
				{
					sizeF = SizeF.Empty;
				}
			}
			else if (element is PageLayout11 pageLayout)
			{
				if (pageLayout.GetOwner() != Visibility.Hidden)
				{
					sizeF = pageLayout.ComputeSize();
				}
			}
			else if (element is XmlLayoutNode layoutNode)
			{
				if (layoutNode.GetOwner() != Visibility.Hidden)
				{
					sizeF = layoutNode.ComputeSize();
				}
				else
				{
					sizeF = SizeF.Empty;
				}
			}
			else if (element is XmlDateField dateField)
			{
				if (dateField.GetOwner() != Visibility.Hidden)
				{
					sizeF = dateField.MeasureSize();
				}
				else
				{
					sizeF = SizeF.Empty;
				}
			}
			else if (element is PictureElement picture)
			{
				if (picture.GetOwner() != Visibility.Hidden)
				{
					sizeF = picture.ComputeSize();
				}
				else
				{
					sizeF = SizeF.Empty;
				}
			}
			else if (element is LayoutGroup group)
			{
				if (group.GetVisibility() != Visibility.Hidden)
				{
					sizeF = group.ComputeSize();
				}
			}
			// In a row, a cell that measured zero width takes the next column width from the
			// table; num advances only when a cell consumes a column this way.
			if (sizeF.Width == 0f && item.FlowDirection() == BlockDirection.Row && (item.Parent as ReportItem).widths.Count > 0)
			{
				sizeF.Width = (item.Parent as ReportItem).widths[num++];
			}
			// Vertical flow: heights are summed and the width grows to the widest child, except
			// when an explicit width already equals the current width.
			if (item.FlowDirection() == BlockDirection.TopToBottom)
			{
				item.size.Height += sizeF.Height;
				if (item.size.Width < sizeF.Width && item.Width() != item.size.Width)
				{
					item.size.Width = sizeF.Width;
				}
			}
			else if (item.FlowDirection() == BlockDirection.LeftToRight || item.FlowDirection() == BlockDirection.RightToLeft)
			{
				// Horizontal flow wraps when the line no longer fits the inner width (Width()
				// minus left and right margins). Example: Width 200 with margins 10 and 10 leaves
				// 180; a line at 120 plus a child of 80 gives 200 > 180, so the line height so far
				// is added and a new line starts with width 80.
				if (item.size.Width + sizeF.Width > item.Width() - (item.GetFormat().GetLeft() + item.GetFormat().GetRight()))
				{
					item.size.Width = sizeF.Width;
					item.size.Height += empty.Height;
					empty.Height = 0f;
				}
				else
				{
					item.size.Width += sizeF.Width;
				}
			}
			else if (item.FlowDirection() == default(BlockDirection) && item.Width() == 0f && item.Height() == 0f && item.Node != null && item.Node.Name != StringResolver.Decode(-75951343))
			{
				item.size.Width = sizeF.Width;
				item.size.Height = sizeF.Height;
			}
			else if (item.Node != null && item.Node.Name == StringResolver.Decode(-75951343) && item.FlowDirection() == default(BlockDirection) && item.Width() == 0f && item.Height() == 0f)
			{
				if (item.size.Width < sizeF.Width)
				{
					item.size.Width = sizeF.Width;
				}
				item.size.Height += sizeF.Height;
			}
			else if (item.FlowDirection() == BlockDirection.Row)
			{
				if (item.size.Height < sizeF.Height)
				{
					item.size.Height = sizeF.Height;
				}
			}
			else if (item.FlowDirection() == BlockDirection.Table)
			{
				if (item.size.Width < sizeF.Width)
				{
					item.size.Width = sizeF.Width;
				}
				item.size.Height += sizeF.Height;
			}
			// Tracks the tallest and widest child of the current line; a wrap above resets the
			// height so only the new line counts.
			if (empty.Height < sizeF.Height)
			{
				empty.Height = sizeF.Height;
			}
			if (empty.Width < sizeF.Width)
			{
				empty.Width = sizeF.Width;
			}
			// Once per call, for the first child of a default-direction top-level block (whose
			// parent has no parent), maxChildHeight is cleared so heights from earlier siblings do
			// not leak into it.
			if (flag && item.Node.Name != StringResolver.Decode(-75951343) && item.FlowDirection() == default(BlockDirection) && item.Parent != null && item.Parent.Parent == null)
			{
				maxChildHeight = 0f;
				flag = false;
			}
			if (maxChildHeight < sizeF.Height)
			{
				maxChildHeight = sizeF.Height;
			}
		}
		// Horizontal flow never adds the last line's height inside the loop, so it is added here,
		// and the width is raised to at least the widest child.
		if (item.FlowDirection() == BlockDirection.LeftToRight || item.FlowDirection() == BlockDirection.RightToLeft)
		{
			if (item.size.Width < empty.Width)
			{
				item.size.Width = empty.Width;
			}
			item.size.Height += empty.Height;
		}
		// With no declared width and nothing accumulated, the widest child sets the width.
		if (item.Width() == 0f && item.size.Width == 0f)
		{
			item.size.Width = empty.Width;
		}
		// extent is a working copy that Paginate consumes as it splits the block; size stays for
		// RenderItems.
		item.extent = item.size;
		if (item.Width() > item.size.Width)
		{
			item.size.Width = item.Width();
			item.extent.Width = item.Width();
		}
		return item.size;
	}

	/// <summary>
	/// Order matters: templates are loaded, the tree is measured, then paginated against the first
	/// template's printable size, then positions are reset and the tree is rendered. Paginate
	/// leaves origin, padding and cursor fields set and changes currentTemplate, which is why both
	/// are restored before RenderItems.
	/// </summary>
	internal void Build(XmlDocument xml, ReportItem root, PdfDocument2 targetDocument)
	{
		document = targetDocument;
		// Templates are the children of the first element with tag
		// StringResolver.Decode(-75953675); with no such element the indexer yields null and
		// reading ChildNodes fails.
		XmlNodeList elementsByTagName = xml.GetElementsByTagName(StringResolver.Decode(-75953675));
		string text = string.Empty;
		int num = 0;
		IEnumerator enumerator = elementsByTagName[0].ChildNodes.GetEnumerator();
		try
		{
			while (enumerator.MoveNext())
			{
				XmlNode xmlNode = (XmlNode)enumerator.Current;
				// Only children named StringResolver.Decode(-75950230) become templates; text
				// keeps the name of the first one in document order.
				if (xmlNode != null && xmlNode.Name == StringResolver.Decode(-75950230))
				{
					ReportPage page = new ReportPage();
					page.LoadSettings(xmlNode, root);
					page.renderer = this;
					page.document = document;
					// Each template gets this renderer and the target document before it is
					// stored.
					pages.Add(page.pageName, page);
					if (num == 0)
					{
						text = page.pageName;
					}
					num++;
				}
			}
		}
		finally
		{
			if (enumerator is IDisposable disposable)
			{
				disposable.Dispose();
			}
		}
		// Takes the first entry the dictionary enumerates. With no templates Current holds a
		// default pair, currentTemplate is null and GetPrintableSize below fails.
		Dictionary<string, ReportPage>.Enumerator enumerator2 = pages.GetEnumerator();
		enumerator2.MoveNext();
		currentTemplate = enumerator2.Current.Value;
		Measure(root);
		pageSize = currentTemplate.GetPrintableSize();
		Paginate(root);
		// Paginate may have switched templates, so rendering restarts from the same first
		// template.
		currentTemplate = enumerator2.Current.Value;
		// Clears cursor fields left by Paginate; heights and instanceCount are kept, because
		// DrawBackground reads the fragment heights Paginate recorded.
		ResetLayout(root);
		maxChildHeight = 0f;
		pageOffset = PointF.Empty;
		// The first page comes from the first template in XML order; after it is rendered,
		// pageSize switches from printable size to that page's display size for all later overflow
		// tests.
		currentPage = pages[text].GetContent();
		pages[text].Render(currentPage);
		pageSize = currentPage.GetDisplaySize();
		isFirstPage = true;
		RenderItems(root);
	}

	/// <summary>
	/// Depth first: children are cleared by the recursive call, while the item's own fields are
	/// cleared inside the loop, once for each child entry.
	/// </summary>
	private void ResetLayout(ReportItem item)
	{
		foreach (KeyValuePair<string, TextElement3> entry in item.Children().GetItems())
		{
			if (entry.Value is ReportItem)
			{
				ReportItem child = entry.Value as ReportItem;
				ResetLayout(child);
			}
			item.origin = PointF.Empty;
			item.reference = PointF.Empty;
			item.scaleFactor = 0f;
			item.padding = 0f;
			item.anchor = PointF.Empty;
			item.offsetY = 0f;
			item.offsetX = 0f;
		}
	}

	/// <summary>
	/// Dispatches on the element's runtime type and the first matching type wins. Hidden and
	/// Invisible elements draw nothing here; in Measure only Hidden ones lose their space.
	/// LayoutGroup uses GetVisibility, and PictureElement also receives the owner document.
	/// </summary>
	private void DrawElement(ItemNode2 element, PageCanvas canvas, RectangleF bounds)
	{
		if (element is XmlTextCell textCell)
		{
			if (textCell.GetOwner() != Visibility.Hidden)
			{
				if (textCell.GetOwner() != Visibility.Invisible)
				{
					textCell.DrawText(canvas, bounds);
				}
				return;
			}
			return;
		}
		if (element is TextField2 textField)
		{
			if (textField.GetOwner() != Visibility.Hidden)
			{
				if (textField.GetOwner() != Visibility.Invisible)
				{
					textField.Draw(canvas, bounds);
				}
				return;
			}
			return;
		}
		if (element is ReportValueCell valueCell)
		{
			if (valueCell.GetOwner() != Visibility.Hidden)
			{
				if (valueCell.GetOwner() != Visibility.Invisible)
				{
					valueCell.Draw(canvas, bounds);
				}
				return;
			}
			return;
		}
		if (element is XmlDateField dateField)
		{
			if (dateField.GetOwner() != Visibility.Hidden)
			{
				if (dateField.GetOwner() != Visibility.Invisible)
				{
					dateField.DrawDateField(canvas, bounds);
				}
				return;
			}
			return;
		}
		if (element is ChoiceField2 choiceField)
		{
			if (choiceField.GetOwner() != Visibility.Hidden)
			{
				if (choiceField.GetOwner() != Visibility.Invisible)
				{
					choiceField.Paint(canvas, bounds);
				}
				return;
			}
			return;
		}
		if (element is ChoiceField3 optionField)
		{
			if (optionField.GetOwner() != Visibility.Hidden)
			{
				if (optionField.GetOwner() != Visibility.Invisible)
				{
					optionField.Render(canvas, bounds);
				}
				return;
			}
			return;
		}
		if (element is LabelItem2 label)
		{
			if (label.GetOwner() != Visibility.Hidden)
			{
				if (label.GetOwner() != Visibility.Invisible)
				{
					label.Draw(canvas, bounds);
				}
				return;
			}
			return;
		}
		if (element is XmlLayoutNode layoutNode)
		{
			if (layoutNode.GetOwner() != Visibility.Hidden && layoutNode.GetOwner() != Visibility.Invisible)
			{
				layoutNode.Draw(canvas, bounds);
			}
			return;
		}
		if (element is PictureElement picture)
		{
			if (picture.GetOwner() != Visibility.Hidden && picture.GetOwner() != Visibility.Invisible)
			{
				picture.Draw(canvas, bounds, ownerDocument);
			}
			return;
		}
		if (element is ButtonItem button)
		{
			if (button.GetOwner() != Visibility.Hidden && button.GetOwner() != Visibility.Invisible)
			{
				button.Render(canvas, bounds);
			}
			return;
		}
		if (element is PageLayout11 pageLayout)
		{
			if (pageLayout.GetOwner() != Visibility.Hidden && pageLayout.GetOwner() != Visibility.Invisible)
			{
				pageLayout.DrawPage(canvas, bounds);
			}
			return;
		}
		if (element is LayoutGroup group)
		{
			if (group.GetVisibility() != Visibility.Hidden && group.GetVisibility() != Visibility.Invisible)
			{
				group.ArrangeChildren(canvas, bounds);
			}
			return;
		}
		if (element is ShapeElement4 shape && shape.GetOwner() != Visibility.Hidden && shape.GetOwner() != Visibility.Invisible)
		{
			shape.Draw(canvas, bounds);
		}
	}

	/// <summary>
	/// Draws the grid of one row: top and bottom lines, then a vertical line at the left edge and
	/// after each column of the parent table. Example: location (20, 100), height 15, widths [50,
	/// 70] give vertical lines at x 20, 70 and 140 from y 100 to 115.
	/// </summary>
	private void DrawRowGrid(ReportItem row, PointF location)
	{
		Pen2 pen = new Pen2(Color.Black, 1f);
		float x = location.X;
		float num = location.Y;
		currentPage.GetCurrentRecord().DrawLineSegment(pen, x, num, x + row.size.Width, num);
		num += row.size.Height;
		currentPage.GetCurrentRecord().DrawLineSegment(pen, x, num, x + row.size.Width, num);
		x = location.X;
		num = location.Y;
		currentPage.GetCurrentRecord().DrawLineSegment(pen, x, num, x, location.Y + row.size.Height);
		for (int i = 0; i < (row.Parent as ReportItem).widths.Count; i++)
		{
			x += (row.Parent as ReportItem).widths[i];
			currentPage.GetCurrentRecord().DrawLineSegment(pen, x, location.Y, x, location.Y + row.size.Height);
		}
	}

	/// <summary>
	/// After a page break during rendering, walks up the ancestors and removes the space already
	/// used on the previous page from each one's height. Horizontal and row flows first add the
	/// pending line height in offsetX. Each level subtracts padding plus what its child used,
	/// resets its cursor to the anchor and passes the sum on. Example: a child used 40 and the
	/// parent's padding is 100, so the parent shrinks by 140 and its parent receives 140.
	/// </summary>
	private void ReleaseParentSpace(ReportItem item, float consumed)
	{
		if (item.FlowDirection() == BlockDirection.LeftToRight || item.FlowDirection() == BlockDirection.RightToLeft || item.FlowDirection() == BlockDirection.Row)
		{
			item.padding += item.offsetX;
		}
		float num = item.padding + consumed;
		item.size.Height -= num;
		item.origin = item.anchor;
		item.padding = 0f;
		item.offsetX = 0f;
		item.reference = item.anchor;
		if (item.Parent != null)
		{
			ReleaseParentSpace(item.Parent as ReportItem, num);
		}
	}

	/// <summary>
	/// Pagination counterpart of ReleaseParentSpace: the amount passed up also includes each
	/// level's bottom margin, and it is appended to heights as the fragment height for the page
	/// being left, while extent.Height shrinks by it. Example: padding 200, consumed 50 and bottom
	/// 10 record 260. DrawBackground later reads these fragments in order.
	/// </summary>
	private void CarryOverHeight(ReportItem item, float consumed)
	{
		if (item.FlowDirection() == BlockDirection.LeftToRight || item.FlowDirection() == BlockDirection.RightToLeft || item.FlowDirection() == BlockDirection.Row)
		{
			item.padding += item.offsetX;
		}
		float num = item.padding + consumed + item.GetFormat().GetBottom();
		item.heights.Add(num);
		item.extent.Height -= num;
		item.origin = item.anchor;
		item.padding = 0f;
		item.reference = item.anchor;
		item.offsetX = 0f;
		if (item.Parent != null)
		{
			CarryOverHeight(item.Parent as ReportItem, num);
		}
	}

	/// <summary>
	/// Paints a block's fill and borders at its current origin. With includeParents, ancestors are
	/// painted first, outermost first, so inner backgrounds land on top; page breaks use this to
	/// repaint the whole chain on a new page. Blocks without a format, or with a hidden one, paint
	/// nothing.
	/// </summary>
	private void DrawBackground(ReportItem item, bool includeParents)
	{
		if (item.Parent != null & includeParents)
		{
			DrawBackground(item.Parent as ReportItem, true);
		}
		if (item.Format() == null || item.Format().GetVisibility() == Visibility.Hidden)
		{
			return;
		}
		Pen2 pen = item.Format().GetPen();
		RectangleF empty = RectangleF.Empty;
		float width = item.Width();
		// Without an explicit width, the content width plus left and right margins is used.
		if (item.Width() == 0f)
		{
			width = item.size.Width + item.GetFormat().GetLeft() + item.GetFormat().GetRight();
		}
		float height = 0f;
		// Each call takes the next fragment height recorded by Paginate and advances
		// instanceCount; once they run out, the remaining extent height is used. Example: heights
		// [260, 180] give 260, then 180, then extent.Height.
		if (item.heights.Count > item.instanceCount)
		{
			height = item.heights[item.instanceCount++];
		}
		else
		{
			height = item.extent.Height;
		}
		// The rectangle starts left of and above origin by the margins, so it covers the margin
		// area too.
		empty = new RectangleF(item.origin.X - item.GetFormat().GetLeft(), item.origin.Y - item.GetFormat().GetTop(), width, height);
		// Only the root is extended by pageOffset.Y and its bottom margin.
		if (item.Parent == null)
		{
			empty.Height += pageOffset.Y;
		}
		if (item.Parent == null)
		{
			empty.Height += item.GetFormat().GetBottom();
		}
		// When only a left border is defined, it strokes the whole rectangle with the left
		// border's color and width if visible; otherwise the rectangle is only filled.
		if (item.Format().GetLeftBorder() != null && item.Format().GetRightBorder() == null && item.Format().GetTopBorder() == null && item.Format().GetBottomBorder() == null)
		{
			if (item.Format().GetLeftBorder().Visibility() != Visibility.Hidden)
			{
				pen = new Pen2(item.Format().GetLeftBorder().Color(), item.Format().GetLeftBorder().LineWidth());
				currentPage.GetCurrentRecord().PaintRectangle(pen, item.Format().CreateBrush(empty), empty);
			}
			else
			{
				currentPage.GetCurrentRecord().FillRectangle(item.Format().CreateBrush(empty), empty);
			}
		}
		else if (item.Format().GetLeftBorder() != null || item.Format().GetRightBorder() != null || item.Format().GetTopBorder() != null || item.Format().GetBottomBorder() != null)
		{
			currentPage.GetCurrentRecord().FillRectangle(item.Format().CreateBrush(empty), empty);
			if (item.Format().GetLeftBorder() != null && item.Format().GetLeftBorder().Visibility() != Visibility.Hidden)
			{
				DrawBorder(item.Format().GetLeftBorder(), empty.Location, new PointF(empty.X, empty.Y + empty.Height), currentPage);
			}
			if (item.Format().GetRightBorder() != null && item.Format().GetRightBorder().Visibility() != Visibility.Hidden)
			{
				DrawBorder(item.Format().GetRightBorder(), new PointF(empty.X + empty.Width, empty.Y), new PointF(empty.X + empty.Width, empty.Y + empty.Height), currentPage);
			}
			if (item.Format().GetTopBorder() != null && item.Format().GetTopBorder().Visibility() != Visibility.Hidden)
			{
				DrawBorder(item.Format().GetTopBorder(), empty.Location, new PointF(empty.X + empty.Width, empty.Y), currentPage);
			}
			// Top-level return only skips the bottom edge; the fill and other sides have already
			// been drawn.
			if (item.Format().GetBottomBorder() == null || item.Format().GetBottomBorder().Visibility() == Visibility.Hidden)
			{
				return;
			}
			DrawBorder(item.Format().GetBottomBorder(), new PointF(empty.X, empty.Y + empty.Height), new PointF(empty.X + empty.Width, empty.Y + empty.Height), currentPage);
		}
		else
		{
			// With no borders defined, the format's own pen strokes the filled rectangle.
			currentPage.GetCurrentRecord().PaintRectangle(pen, item.Format().CreateBrush(empty), empty);
		}
	}

	/// <summary>
	/// Builds a pen from the border's color, scales its dash pattern by the line width, and sets
	/// the mapped dash style before drawing one straight edge.
	/// </summary>
	private void DrawBorder(BorderFormat border, PointF start, PointF end, PdfPage4 page)
	{
		Pen2 pen = new Pen2(border.Color());
		pen.DashScale(border.LineWidth());
		pen.DashStyle(ToDashKind(border.LineStyle()));
		page.GetCurrentRecord().DrawLine(pen, start, end);
	}

	/// <summary>
	/// Maps a border line style to a pen dash kind; any style not listed stays Solid.
	/// </summary>
	private DashKind ToDashKind(LineStyle dashType)
	{
		DashKind result = DashKind.Solid;
		switch (dashType)
		{
		case LineStyle.DashDot:
			result = DashKind.DashDot;
			break;
		case LineStyle.DashDotDot:
			result = DashKind.DashDotDot;
			break;
		case LineStyle.Dashed:
			result = DashKind.Dash;
			break;
		case LineStyle.Dotted:
			result = DashKind.Dot;
			break;
		}
		return result;
	}

	/// <summary>
	/// Places and draws a block's children on real pages using the cursor on item. origin is the
	/// next drawing point, anchor is where the cursor returns after a wrap or page break, padding
	/// is the height used on the current page, and offsetX and offsetY hold the tallest and widest
	/// item seen on the current line. Children are handled in order: nested blocks recurse,
	/// annotations and groups are drawn directly, and any of them can start a new page.
	/// </summary>
	private void RenderItems(ReportItem item)
	{
		int num = 0;
		// A data section chooses the template for later overflow breaks: the item section's page
		// name if non-empty, else the list section's page name, else the primary value.
		if (item.resultSet != null)
		{
			SectionConfig config = item.resultSet;
			if (config.GetItemSection() != null && config.GetItemSection().GetPageName() != string.Empty)
			{
				nextPageName = item.resultSet.GetItemSection().GetPageName();
			}
			else if (config.GetListSection() != null)
			{
				nextPageName = config.GetListSection().GetPageName();
			}
			else if (config.GetPrimaryValue() != string.Empty)
			{
				nextPageName = config.GetPrimaryValue();
			}
		}
		foreach (KeyValuePair<string, TextElement3> entry in item.Children().GetItems())
		{
			if (entry.Value is ReportItem)
			{
				ReportItem child = entry.Value as ReportItem;
				// A table's width is recomputed from its column widths before placement.
				if (child.widths.Count > 0)
				{
					child.size.Width = SumWidths(child.widths);
				}
				// A child's anchor is its parent's anchor shifted by the child's left and top
				// margins.
				child.anchor = new PointF(item.anchor.X + child.GetFormat().GetLeft(), item.anchor.Y + child.GetFormat().GetTop());
				SizeF childSize = new SizeF((child.Width() > 0f) ? child.Width() : child.size.Width, (child.Height() > 0f) ? child.Height() : child.size.Height);
				// For the node name StringResolver.Decode(-75951343) and for horizontal flow, the
				// line wraps before placement if the child would run past the inner width: X
				// returns to the anchor and Y drops by the current line height.
				if (item.FlowDirection() == default(BlockDirection))
				{
					if (item.Node.Name == StringResolver.Decode(-75951343) && item.origin.X + childSize.Width >= item.size.Width - (item.GetFormat().GetRight() + item.GetFormat().GetLeft()))
					{
						item.origin.X = item.anchor.X;
						item.origin.Y += item.offsetX;
						item.padding += item.offsetX;
						item.offsetX = 0f;
					}
				}
				else if (item.FlowDirection() == BlockDirection.LeftToRight || item.FlowDirection() == BlockDirection.RightToLeft)
				{
					if (item.origin.X + childSize.Width > item.size.Width - (item.GetFormat().GetRight() + item.GetFormat().GetLeft()))
					{
						item.origin.X = item.anchor.X;
						item.origin.Y += item.offsetX;
						item.padding += item.offsetX;
						item.offsetX = 0f;
					}
				}
				bool keepTogether = false;
				bool tableBreak = false;
				bool newPage = false;
				// Keep-together: the child does not fit in the remaining height, is not a table,
				// and its node has a child element StringResolver.Decode(-75952321) whose
				// attribute StringResolver.Decode(-75952950) equals
				// StringResolver.Decode(-75950235).
				if (item.origin.Y + child.size.Height > pageSize.Height - (item.GetFormat().GetTop() + item.GetFormat().GetBottom()) && child.Node[StringResolver.Decode(-75952321)] != null && child.FlowDirection() != BlockDirection.Table && child.Node[StringResolver.Decode(-75952321)].Attributes[StringResolver.Decode(-75952950)] != null && child.Node[StringResolver.Decode(-75952321)].Attributes[StringResolver.Decode(-75952950)].Value == StringResolver.Decode(-75950235))
				{
					keepTogether = true;
				}
				// A table that does not fit in the remaining height always moves to a new page.
				if (child.FlowDirection() == BlockDirection.Table && item.origin.Y + child.size.Height > pageSize.Height - (item.GetFormat().GetTop() + item.GetFormat().GetBottom()))
				{
					tableBreak = true;
				}
				// A child with a data section breaks the page whenever it names a page or its list
				// section asks for a break, whether or not it fits. This check replaces the
				// keep-together and table checks for such children, and on the first page it is
				// skipped.
				if (child.resultSet != null && !isFirstPage)
				{
					string text = string.Empty;
					bool forceBreak = false;
					SectionConfig config2 = child.resultSet;
					if (config2.GetListSection() != null)
					{
						text = config2.GetListSection().GetPageName();
						if (config2.GetListSection().IsPageBreak())
						{
							forceBreak = true;
						}
					}
					else if (config2.GetPrimaryValue() != string.Empty)
					{
						text = config2.GetPrimaryValue();
					}
					if (text != string.Empty | forceBreak)
					{
						ReportPage page = null;
						// The page name is tried as a key, then as a title; a found template
						// supplies the new page (its loaded content page, or a new page added to
						// that document) and becomes current. Otherwise a blank page is added and
						// dressed with the current template.
						if (pages.ContainsKey(text))
						{
							page = pages[text];
						}
						else
						{
							page = FindPageByTitle(text);
						}
						if (page != null)
						{
							PdfPage4 content = page.GetContent();
							currentPage = (page.contentLoaded ? content : content.GetDocument().GetPages().AddNew());
							page.Render(currentPage);
							currentTemplate = page;
						}
						else
						{
							currentPage = currentPage.GetDocument().NewPage();
							currentTemplate.Render(currentPage);
						}
						// After the break the cursor returns to the anchor, ancestors give back
						// the space used on the old page, and the item's background is repainted
						// on the new page with its ancestors.
						pageSize = currentPage.GetDisplaySize();
						item.origin = item.anchor;
						if (item.Parent != null)
						{
							ReleaseParentSpace(item.Parent as ReportItem, item.padding);
						}
						DrawBackground(item, true);
						item.size.Height -= item.padding;
						item.padding = 0f;
						item.offsetX = 0f;
						newPage = true;
					}
				}
				else if (keepTogether | tableBreak)
				{
					ReportPage page2 = null;
					if (nextPageName != string.Empty)
					{
						page2 = ((!pages.ContainsKey(nextPageName)) ? FindPageByTitle(nextPageName) : pages[nextPageName]);
						nextPageName = string.Empty;
					}
					if (page2 != null)
					{
						PdfPage4 content2 = page2.GetContent();
						currentPage = (page2.contentLoaded ? content2 : content2.GetDocument().GetPages().AddNew());
						page2.Render(currentPage);
						currentTemplate = page2;
					}
					else
					{
						currentPage = currentPage.GetDocument().NewPage();
						currentTemplate.Render(currentPage);
					}
					pageSize = currentPage.GetDisplaySize();
					item.origin = item.anchor;
					if (item.Parent != null)
					{
						ReleaseParentSpace(item.Parent as ReportItem, item.padding);
					}
					DrawBackground(item, true);
					item.size.Height -= item.padding;
					item.padding = 0f;
					item.offsetX = 0f;
					newPage = true;
				}
				// After a break the child starts at its own anchor; otherwise its anchor is offset
				// by the parent's cursor.
				if (newPage)
				{
					child.origin = new PointF(child.anchor.X, child.anchor.Y);
				}
				else
				{
					child.origin = new PointF(child.anchor.X + item.origin.X, child.anchor.Y + item.origin.Y);
				}
				// Children of a default-direction block with a different node name are positioned
				// absolutely by their Position().
				if (item.FlowDirection() == default(BlockDirection) && item.Node.Name != StringResolver.Decode(-75951343))
				{
					child.origin.X += child.Position().X;
					child.origin.Y += child.Position().Y;
				}
				// reference is the child's top-left corner including margins; wraps in its
				// annotation and group placement are measured from it.
				child.reference.X = child.origin.X - child.GetFormat().GetLeft();
				child.reference.Y = child.origin.Y - child.GetFormat().GetTop();
				isFirstPage = false;
				// The child's background is painted before its content is drawn so the content
				// ends up on top.
				DrawBackground(child, false);
				RenderItems(child);
				// Row grid lines are drawn after the cells, from the parent's cursor.
				if (child.FlowDirection() == BlockDirection.Row)
				{
					DrawRowGrid(child, item.origin);
				}
				// Once drawn, an absolutely positioned block reverts to its declared size, or to
				// the height from its StringResolver.Decode(-75950747) attribute, so the parent
				// advances by that amount and not by its content.
				if (child.FlowDirection() == default(BlockDirection) && child.Node.Name != StringResolver.Decode(-75951343))
				{
					if (child.Height() == 0f)
					{
						if (child.Node.Attributes[StringResolver.Decode(-75950747)] != null)
						{
							child.size = new SizeF(child.Width(), child.ParseLength(child.Node.Attributes[StringResolver.Decode(-75950747)].Value));
						}
						else
						{
							child.size = new SizeF(child.Width(), child.size.Height);
						}
					}
					else
					{
						child.size = new SizeF(child.Width(), child.Height());
					}
				}
				if (item.FlowDirection() == default(BlockDirection))
				{
					if (item.Node.Name == StringResolver.Decode(-75951343))
					{
						if (item.origin.X + childSize.Width > item.size.Width - (item.GetFormat().GetRight() + item.GetFormat().GetLeft()))
						{
							item.origin.X = item.anchor.X;
							item.origin.Y += item.offsetX;
							item.padding += item.offsetX;
							item.offsetX = 0f;
						}
						else
						{
							item.origin.X += child.size.Width;
						}
					}
				}
				else if (item.FlowDirection() == BlockDirection.LeftToRight || item.FlowDirection() == BlockDirection.RightToLeft)
				{
					// Horizontal flow compares whole units here. Example: 180.4 and 180.9 both
					// truncate to 180, so the child does not wrap.
					if ((int)(item.origin.X + childSize.Width) > (int)(item.size.Width - (item.GetFormat().GetRight() + item.GetFormat().GetLeft())))
					{
						item.origin.X = item.anchor.X;
						item.origin.Y += item.offsetX;
						item.padding += item.offsetX;
						item.offsetX = 0f;
					}
					else
					{
						item.origin.X += childSize.Width;
					}
				}
				else
				{
					item.origin.Y += child.size.Height;
					item.padding += child.size.Height;
				}
				// offsetX keeps the tallest child on the line, used as the line height on the next
				// wrap; offsetY keeps the widest.
				if (item.offsetX < child.size.Height)
				{
					item.offsetX = child.size.Height;
				}
				if (item.offsetY < child.size.Width)
				{
					item.offsetY = child.size.Width;
				}
			}
			else if (entry.Value is AnnotationBase2)
			{
				AnnotationBase2 annotation = entry.Value as AnnotationBase2;
				// In a row, each cell takes the next column width; the index advances before the
				// hidden check, so hidden cells still use up a column.
				if (item.FlowDirection() == BlockDirection.Row)
				{
					annotation.SetWidth((item.Parent as ReportItem).widths[num++]);
				}
				// A text field with no height gets its measured height before it is placed.
				if (annotation.GetHeight() == 0f)
				{
					if (annotation is TextField2)
					{
						TextField2 textField = annotation as TextField2;
						SizeF measured = textField.ComputeSize2();
						textField.SetHeight(measured.Height);
					}
					else
					{
						annotation.ComputeSize();
					}
				}
				if (annotation.GetOwner() == Visibility.Hidden)
				{
					continue;
				}
				// Default flow places annotations at their own positions. scaleFactor is the
				// height already used on earlier pages, so positions shift up after a break.
				// Example: a break with padding 700 sets scaleFactor 700, and an annotation at Y
				// 720 is drawn 20 below the new origin.
				if (item.FlowDirection() == default(BlockDirection))
				{
					// The overflow test truncates both sides to whole units.
					if ((int)(item.origin.Y + (annotation.GetPosition().Y - item.scaleFactor) + annotation.GetHeight()) > (int)(pageSize.Height - item.GetFormat().GetBottom()))
					{
						ReportPage page3 = null;
						if (nextPageName != string.Empty)
						{
							if (pages.ContainsKey(nextPageName))
							{
								page3 = pages[nextPageName];
							}
							else
							{
								page3 = FindPageByTitle(nextPageName);
							}
							nextPageName = string.Empty;
						}
						if (page3 != null)
						{
							PdfPage4 content3 = page3.GetContent();
							currentPage = (page3.contentLoaded ? content3 : content3.GetDocument().GetPages().AddNew());
							page3.Render(currentPage);
							currentTemplate = page3;
						}
						else
						{
							currentPage = currentPage.GetDocument().NewPage();
							currentTemplate.Render(currentPage);
						}
						pageSize = currentPage.GetDisplaySize();
						item.origin = item.anchor;
						item.scaleFactor = item.padding;
						if (item.Parent != null)
						{
							ReleaseParentSpace(item.Parent as ReportItem, item.padding);
						}
						DrawBackground(item, true);
						item.size.Height -= item.padding;
						item.padding = 0f;
						item.offsetX = 0f;
					}
					PointF location = new PointF(annotation.GetPosition().X + item.origin.X, annotation.GetPosition().Y - item.scaleFactor + item.origin.Y);
					DrawElement(annotation, currentPage.GetCurrentRecord(), new RectangleF(location, new SizeF(annotation.ComputeSize().Width, annotation.ComputeSize().Height)));
					// padding is set, not added: it becomes the bottom edge of this annotation
					// relative to the block.
					item.padding = annotation.GetPosition().Y + annotation.ComputeSize().Height;
				}
				else if (item.FlowDirection() == BlockDirection.TopToBottom)
				{
					if (item.origin.Y + annotation.ComputeSize().Height > pageSize.Height - item.GetFormat().GetBottom())
					{
						ReportPage page4 = null;
						if (nextPageName != string.Empty)
						{
							if (pages.ContainsKey(nextPageName))
							{
								page4 = pages[nextPageName];
							}
							else
							{
								page4 = FindPageByTitle(nextPageName);
							}
							nextPageName = string.Empty;
						}
						if (page4 != null)
						{
							PdfPage4 content4 = page4.GetContent();
							currentPage = (page4.contentLoaded ? content4 : content4.GetDocument().GetPages().AddNew());
							page4.Render(currentPage);
							currentTemplate = page4;
						}
						else
						{
							currentPage = currentPage.GetDocument().NewPage();
							currentTemplate.Render(currentPage);
						}
						pageSize = currentPage.GetDisplaySize();
						item.origin = item.anchor;
						if (item.Parent != null)
						{
							ReleaseParentSpace(item.Parent as ReportItem, item.padding);
						}
						DrawBackground(item, true);
						item.size.Height -= item.padding;
						item.padding = 0f;
						item.offsetX = 0f;
					}
					DrawElement(annotation, currentPage.GetCurrentRecord(), new RectangleF(item.origin, new SizeF(annotation.ComputeSize().Width, annotation.ComputeSize().Height)));
					item.origin.Y += annotation.ComputeSize().Height;
					item.padding += annotation.ComputeSize().Height;
				}
				else if (item.FlowDirection() == BlockDirection.LeftToRight || item.FlowDirection() == BlockDirection.RightToLeft || item.FlowDirection() == BlockDirection.Row)
				{
					// Horizontal and row flows wrap relative to reference.X before checking the
					// page bottom, so a wrapped line can then trigger a page break.
					if (item.origin.X + annotation.ComputeSize().Width - item.reference.X > item.size.Width - item.GetFormat().GetRight())
					{
						item.origin.X = item.reference.X + item.anchor.X;
						item.origin.Y += item.offsetX;
						item.padding += item.offsetX;
						item.offsetX = 0f;
					}
					if (item.origin.Y + annotation.ComputeSize().Height > pageSize.Height - item.GetFormat().GetBottom())
					{
						ReportPage page5 = null;
						if (nextPageName != string.Empty)
						{
							if (pages.ContainsKey(nextPageName))
							{
								page5 = pages[nextPageName];
							}
							else
							{
								page5 = FindPageByTitle(nextPageName);
							}
							nextPageName = string.Empty;
						}
						if (page5 != null)
						{
							PdfPage4 content5 = page5.GetContent();
							currentPage = (page5.contentLoaded ? content5 : content5.GetDocument().GetPages().AddNew());
							page5.Render(currentPage);
							currentTemplate = page5;
						}
						else
						{
							currentPage = currentPage.GetDocument().NewPage();
							currentTemplate.Render(currentPage);
						}
						pageSize = currentPage.GetDisplaySize();
						item.origin = item.anchor;
						if (item.Parent != null)
						{
							ReleaseParentSpace(item.Parent as ReportItem, item.padding);
						}
						DrawBackground(item, true);
						item.size.Height -= item.padding;
						item.padding = 0f;
						item.offsetX = 0f;
					}
					DrawElement(annotation, currentPage.GetCurrentRecord(), new RectangleF(item.origin, new SizeF(annotation.ComputeSize().Width, annotation.ComputeSize().Height)));
					item.origin.X += annotation.ComputeSize().Width;
				}
				// Line height and width trackers are updated even in vertical and default flows.
				if (item.offsetX < annotation.ComputeSize().Height)
				{
					item.offsetX = annotation.ComputeSize().Height;
				}
				if (item.offsetY < annotation.ComputeSize().Width)
				{
					item.offsetY = annotation.ComputeSize().Width;
				}
			}
			else if (entry.Value is LayoutGroup)
			{
				LayoutGroup group = entry.Value as LayoutGroup;
				// Layout groups follow the same placement as annotations, but their page breaks
				// always reuse the current template and never consult nextPageName.
				if (item.FlowDirection() == BlockDirection.Row)
				{
					group.SetWidth((item.Parent as ReportItem).widths[num++]);
				}
				if (group.GetVisibility() == Visibility.Hidden)
				{
					continue;
				}
				if (item.FlowDirection() == default(BlockDirection))
				{
					if (item.origin.Y + group.GetPosition().Y + group.GetHeight() > pageSize.Height - item.GetFormat().GetBottom())
					{
						currentPage = currentPage.GetDocument().NewPage();
						currentTemplate.Render(currentPage);
						pageSize = currentPage.GetDisplaySize();
						item.origin = item.anchor;
						if (item.Parent != null)
						{
							ReleaseParentSpace(item.Parent as ReportItem, item.padding);
						}
						DrawBackground(item, true);
						item.size.Height -= item.padding;
						item.padding = 0f;
						item.offsetX = 0f;
					}
					PointF location2 = new PointF(group.GetPosition().X + item.origin.X, group.GetPosition().Y + item.origin.Y);
					DrawElement(group, currentPage.GetCurrentRecord(), new RectangleF(location2, new SizeF(group.GetWidth(), group.GetHeight())));
					// Unlike annotations, a group's padding also includes the cursor's Y.
					item.padding = group.GetPosition().Y + item.origin.Y + group.GetHeight();
				}
				else if (item.FlowDirection() == BlockDirection.TopToBottom)
				{
					if (item.origin.Y + group.GetHeight() > pageSize.Height - item.GetFormat().GetBottom())
					{
						currentPage = currentPage.GetDocument().NewPage();
						currentTemplate.Render(currentPage);
						pageSize = currentPage.GetDisplaySize();
						item.origin = item.anchor;
						if (item.Parent != null)
						{
							ReleaseParentSpace(item.Parent as ReportItem, item.padding);
						}
						DrawBackground(item, true);
						item.size.Height -= item.padding;
						item.padding = 0f;
						item.offsetX = 0f;
					}
					DrawElement(group, currentPage.GetCurrentRecord(), new RectangleF(item.origin, new SizeF(group.GetWidth(), group.GetHeight())));
					item.origin.Y += group.GetHeight();
					item.padding += group.GetHeight();
				}
				else if (item.FlowDirection() == BlockDirection.LeftToRight || item.FlowDirection() == BlockDirection.RightToLeft || item.FlowDirection() == BlockDirection.Row)
				{
					if (item.origin.X + group.GetWidth() - item.reference.X > item.size.Width - item.GetFormat().GetRight())
					{
						item.origin.X = item.anchor.X + item.reference.X;
						item.origin.Y += item.offsetX;
						item.padding += item.offsetX;
						item.offsetX = 0f;
					}
					if (item.origin.Y + group.GetHeight() > pageSize.Height - item.GetFormat().GetBottom())
					{
						currentPage = currentPage.GetDocument().NewPage();
						currentTemplate.Render(currentPage);
						pageSize = currentPage.GetDisplaySize();
						item.origin = item.anchor;
						if (item.Parent != null)
						{
							ReleaseParentSpace(item.Parent as ReportItem, item.padding);
						}
						DrawBackground(item, true);
						item.size.Height -= item.padding;
						item.padding = 0f;
						item.offsetX = 0f;
					}
					DrawElement(group, currentPage.GetCurrentRecord(), new RectangleF(item.origin, new SizeF(group.GetWidth(), group.GetHeight())));
					item.origin.X += group.GetWidth();
				}
				if (item.offsetX < group.GetHeight())
				{
					item.offsetX = group.GetHeight();
				}
				if (item.offsetY < group.GetWidth())
				{
					item.offsetY = group.GetWidth();
				}
			}
		}
	}

	/// <summary>
	/// Draws a block tree into nested form objects without pagination: each child block is rendered
	/// into its own form sized from its declared or measured size (or summed column widths), then
	/// stamped into the parent form at a local cursor. empty is that cursor, num the tallest item
	/// on the current line, num3 the column index for row cells.
	/// </summary>
	internal void RenderToForm(ReportItem item, PdfPage3 form)
	{
		float num = 0f;
		PointF empty = PointF.Empty;
		int num3 = 0;
		foreach (KeyValuePair<string, TextElement3> entry in item.Children().GetItems())
		{
			if (entry.Value is ReportItem)
			{
				ReportItem child = entry.Value as ReportItem;
				// Blocks whose DataSource() is Hidden are skipped entirely.
				if (child.DataSource() == Visibility.Hidden)
				{
					continue;
				}
				SizeF childSize = new SizeF((child.Width() > 0f) ? child.Width() : child.size.Width, (child.Height() > 0f) ? child.Height() : child.size.Height);
				if (child.widths.Count > 0)
				{
					childSize.Width = SumWidths(child.widths);
				}
				PdfPage3 childForm = new PdfPage3(childSize);
				RenderToForm(child, childForm);
				// A table gets grid lines on its own form when it has no format, or when its
				// format is not hidden and its border settings allow them.
				if (child.FlowDirection() == BlockDirection.Table)
				{
					if (child.Format() != null)
					{
						if (child.Format().GetVisibility() != Visibility.Hidden && (child.Format().GetLeftBorder() == null || child.Format().GetLeftBorder().Visibility() != Visibility.Hidden || child.Format().GetRightBorder() != null))
						{
							DrawTableGrid(child, childForm);
						}
					}
					else
					{
						DrawTableGrid(child, childForm);
					}
				}
				if (item.FlowDirection() == default(BlockDirection))
				{
					// For the node name StringResolver.Decode(-75951343) children flow left to
					// right and wrap at the inner width; other default-direction blocks go at each
					// child's Position().
					if (item.Node != null && item.Node.Name == StringResolver.Decode(-75951343))
					{
						if (empty.X + childForm.GetWidth() > item.Width() - (item.GetFormat().GetRight() + item.GetFormat().GetLeft()))
						{
							empty.X = item.GetFormat().GetLeft();
							empty.Y += num;
							num = 0f;
							form.GetOrCreateWriter().DrawForm(childForm, empty);
							empty.X += childForm.GetWidth();
						}
						else
						{
							form.GetOrCreateWriter().DrawForm(childForm, empty);
							empty.X += childForm.GetWidth();
						}
					}
					else
					{
						form.GetOrCreateWriter().DrawForm(childForm, child.Position());
					}
				}
				else if (item.FlowDirection() == BlockDirection.TopToBottom || item.FlowDirection() == BlockDirection.Table)
				{
					form.GetOrCreateWriter().DrawForm(childForm, empty);
					empty.Y += childForm.GetHeight();
				}
				else if (item.FlowDirection() == BlockDirection.LeftToRight || item.FlowDirection() == BlockDirection.RightToLeft)
				{
					if (empty.X + childForm.GetWidth() > item.Width() - (item.GetFormat().GetRight() + item.GetFormat().GetLeft()))
					{
						empty.X = item.GetFormat().GetLeft();
						empty.Y += num;
						num = 0f;
						form.GetOrCreateWriter().DrawForm(childForm, empty);
						empty.X += childForm.GetWidth();
					}
					else
					{
						form.GetOrCreateWriter().DrawForm(childForm, empty);
						empty.X += childForm.GetWidth();
					}
				}
				if (num < childForm.GetHeight())
				{
					num = childForm.GetHeight();
				}
			}
			else if (entry.Value is AnnotationBase2)
			{
				AnnotationBase2 annotation = entry.Value as AnnotationBase2;
				// Here hidden annotations are skipped before taking a column width, so they do not
				// consume a column.
				if (annotation.GetOwner() == Visibility.Hidden)
				{
					continue;
				}
				if (item.FlowDirection() == BlockDirection.Row)
				{
					annotation.SetWidth((item.Parent as ReportItem).widths[num3++]);
				}
				// Zero heights are filled from a text field's maximum height, else its minimum;
				// other annotations read the StringResolver.Decode(-75950736) attribute, then
				// StringResolver.Decode(-75950747), and the latter wins when both are present.
				if (annotation.GetHeight() == 0f)
				{
					if (annotation is TextField2)
					{
						TextField2 textField = annotation as TextField2;
						if (textField.GetMaxHeight() > 0f)
						{
							annotation.SetHeight(textField.GetMaxHeight());
						}
						else if (textField.GetMinHeight() > 0f)
						{
							annotation.SetHeight(textField.GetMinHeight());
						}
					}
					else
					{
						if (annotation.Node.Attributes[StringResolver.Decode(-75950736)] != null)
						{
							annotation.SetHeight(annotation.ParseLength(annotation.Node.Attributes[StringResolver.Decode(-75950736)].Value));
						}
						if (annotation.Node.Attributes[StringResolver.Decode(-75950747)] != null)
						{
							annotation.SetHeight(annotation.ParseLength(annotation.Node.Attributes[StringResolver.Decode(-75950747)].Value));
						}
					}
				}
				if (item.FlowDirection() == default(BlockDirection))
				{
					DrawElement(annotation, form.GetOrCreateWriter(), new RectangleF(annotation.GetPosition(), new SizeF(annotation.ComputeSize().Width, annotation.GetHeight())));
				}
				else if (item.FlowDirection() == BlockDirection.TopToBottom)
				{
					DrawElement(annotation, form.GetOrCreateWriter(), new RectangleF(empty, new SizeF(annotation.GetWidth(), annotation.GetHeight())));
					empty.Y += annotation.GetHeight();
				}
				else if (item.FlowDirection() == BlockDirection.LeftToRight || item.FlowDirection() == BlockDirection.RightToLeft)
				{
					if (empty.X + annotation.GetWidth() > item.Width() - (item.GetFormat().GetRight() + item.GetFormat().GetLeft()))
					{
						empty.X = item.GetFormat().GetLeft();
						empty.Y += num;
						num = 0f;
						DrawElement(annotation, form.GetOrCreateWriter(), new RectangleF(empty, new SizeF(annotation.GetWidth(), annotation.GetHeight())));
						empty.X += annotation.GetWidth();
					}
					else
					{
						DrawElement(annotation, form.GetOrCreateWriter(), new RectangleF(empty, new SizeF(annotation.GetWidth(), annotation.GetHeight())));
						empty.X += annotation.GetWidth();
					}
				}
				else if (item.FlowDirection() == BlockDirection.Row)
				{
					// Row cells wrap on a whole-unit comparison against the item's measured width,
					// not its declared width.
					if ((int)(empty.X + annotation.GetWidth()) > (int)(item.size.Width - (item.GetFormat().GetRight() + item.GetFormat().GetLeft())))
					{
						empty.X = item.GetFormat().GetLeft();
						empty.Y += num;
						num = 0f;
						DrawElement(annotation, form.GetOrCreateWriter(), new RectangleF(empty, new SizeF(annotation.GetWidth(), annotation.GetHeight())));
						empty.X += annotation.GetWidth();
					}
					else
					{
						DrawElement(annotation, form.GetOrCreateWriter(), new RectangleF(empty, new SizeF(annotation.GetWidth(), annotation.GetHeight())));
						empty.X += annotation.GetWidth();
					}
				}
				if (num < annotation.GetHeight())
				{
					num = annotation.GetHeight();
				}
			}
			else if (entry.Value is LayoutGroup)
			{
				LayoutGroup group = entry.Value as LayoutGroup;
				if (item.FlowDirection() == BlockDirection.Row)
				{
					group.SetWidth((item.Parent as ReportItem).widths[num3++]);
				}
				if (group.GetVisibility() == Visibility.Hidden)
				{
					continue;
				}
				if (item.FlowDirection() == default(BlockDirection))
				{
					// Groups use the item's own origin and padding fields rather than the local
					// cursor used above.
					PointF location = new PointF(group.GetPosition().X + item.origin.X, group.GetPosition().Y + item.origin.Y);
					DrawElement(group, form.GetOrCreateWriter(), new RectangleF(location, new SizeF(group.GetWidth(), group.GetHeight())));
					item.padding = group.GetPosition().Y + item.origin.Y + group.GetHeight();
				}
				else if (item.FlowDirection() == BlockDirection.TopToBottom)
				{
					DrawElement(group, form.GetOrCreateWriter(), new RectangleF(item.origin, new SizeF(group.GetWidth(), group.GetHeight())));
					item.origin.Y += group.GetHeight();
					item.padding += group.GetHeight();
				}
				else if (item.FlowDirection() == BlockDirection.LeftToRight || item.FlowDirection() == BlockDirection.RightToLeft || item.FlowDirection() == BlockDirection.Row)
				{
					if (item.origin.X + group.GetWidth() - item.reference.X > item.size.Width - item.GetFormat().GetRight())
					{
						item.origin.X = item.anchor.X + item.reference.X;
						item.origin.Y += item.offsetX;
						item.padding += item.offsetX;
						item.offsetX = 0f;
					}
					DrawElement(group, form.GetOrCreateWriter(), new RectangleF(item.origin, new SizeF(group.GetWidth(), group.GetHeight())));
					item.origin.X += group.GetWidth();
				}
				if (item.offsetX < group.GetHeight())
				{
					item.offsetX = group.GetHeight();
				}
				if (item.offsetY < group.GetWidth())
				{
					item.offsetY = group.GetWidth();
				}
			}
		}
	}

	/// <summary>
	/// Draws a table's grid on its form. Row heights are the tallest annotation in each row block;
	/// children that are not blocks are skipped. Horizontal lines go at 0 and at each running
	/// total, vertical lines at 0 and after each column width. Example: rows with tallest cells 12
	/// and 18 give horizontal lines at y 0, 12 and 30.
	/// </summary>
	private void DrawTableGrid(ReportItem table, PdfPage3 form)
	{
		List<float> list = new List<float>();
		foreach (KeyValuePair<string, TextElement3> item in table.Children().GetItems())
		{
			if (!(item.Value is ReportItem))
			{
				continue;
			}
			float num = 0f;
			foreach (KeyValuePair<string, TextElement3> item2 in (item.Value as ReportItem).Children().GetItems())
			{
				if (item2.Value is AnnotationBase2)
				{
					SizeF sizeF = (item2.Value as AnnotationBase2).ComputeSize();
					if (sizeF.Height > num)
					{
						sizeF = (item2.Value as AnnotationBase2).ComputeSize();
						num = sizeF.Height;
					}
				}
			}
			list.Add(num);
		}
		Pen2 pen = new Pen2(Color.Black, 1f);
		float x = 0f;
		float num2 = 0f;
		form.GetOrCreateWriter().DrawLineSegment(pen, x, num2, form.GetWidth(), num2);
		// The loop runs over every row block, reading one height per row from the list.
		for (int i = 0; i < list.Count; i++)
		{
			num2 += list[i];
			form.GetOrCreateWriter().DrawLineSegment(pen, x, num2, form.GetWidth(), num2);
		}
		x = (num2 = 0f);
		form.GetOrCreateWriter().DrawLineSegment(pen, x, num2, x, form.GetHeight());
		for (int j = 0; j < table.widths.Count; j++)
		{
			x += table.widths[j];
			form.GetOrCreateWriter().DrawLineSegment(pen, x, 0f, x, form.GetHeight());
		}
	}

	/// <summary>
	/// Dry run of RenderItems' placement against the template's printable size, working on extent
	/// instead of size and drawing nothing. At each break it records the height used on the page
	/// being left (padding plus bottom margin) in heights, for the item and through CarryOverHeight
	/// for its ancestors; DrawBackground reads these back during rendering. It also sets
	/// nextPageName and may leave currentTemplate switched.
	/// </summary>
	private void Paginate(ReportItem item)
	{
		int num = 0;
		if (item.resultSet != null)
		{
			SectionConfig config = item.resultSet;
			if (config.GetItemSection() != null && config.GetItemSection().GetPageName() != string.Empty)
			{
				nextPageName = item.resultSet.GetItemSection().GetPageName();
				pendingPageName = nextPageName;
			}
			else if (config.GetListSection() != null)
			{
				nextPageName = config.GetListSection().GetPageName();
				pendingPageName = nextPageName;
			}
			else if (config.GetPrimaryValue() != string.Empty)
			{
				nextPageName = config.GetPrimaryValue();
				pendingPageName = nextPageName;
			}
		}
		foreach (KeyValuePair<string, TextElement3> entry in item.Children().GetItems())
		{
			if (entry.Value is ReportItem)
			{
				ReportItem child = entry.Value as ReportItem;
				// Works on extent so the measured size stays untouched for rendering.
				if (child.widths.Count > 0)
				{
					child.extent.Width = SumWidths(child.widths);
				}
				child.anchor = new PointF(item.anchor.X + child.GetFormat().GetLeft(), item.anchor.Y + child.GetFormat().GetTop());
				SizeF childSize = new SizeF((child.Width() > 0f) ? child.Width() : child.extent.Width, (child.Height() > 0f) ? child.Height() : child.extent.Height);
				if (item.FlowDirection() == default(BlockDirection))
				{
					if (item.Node.Name == StringResolver.Decode(-75951343) && item.origin.X + childSize.Width >= item.extent.Width - (item.GetFormat().GetRight() + item.GetFormat().GetLeft()))
					{
						item.origin.X = item.anchor.X;
						item.origin.Y += item.offsetX;
						item.padding += item.offsetX;
						item.offsetX = 0f;
					}
				}
				else if (item.FlowDirection() == BlockDirection.LeftToRight || item.FlowDirection() == BlockDirection.RightToLeft)
				{
					if (item.origin.X + childSize.Width > item.extent.Width - (item.GetFormat().GetRight() + item.GetFormat().GetLeft()))
					{
						item.origin.X = item.anchor.X;
						item.origin.Y += item.offsetX;
						item.padding += item.offsetX;
						item.offsetX = 0f;
					}
				}
				bool keepTogether = false;
				bool tableBreak = false;
				if (item.origin.Y + child.extent.Height > pageSize.Height - (item.GetFormat().GetTop() + item.GetFormat().GetBottom()) && child.Node[StringResolver.Decode(-75952321)] != null && child.FlowDirection() != BlockDirection.Table && child.Node[StringResolver.Decode(-75952321)].Attributes[StringResolver.Decode(-75952950)] != null && child.Node[StringResolver.Decode(-75952321)].Attributes[StringResolver.Decode(-75952950)].Value == StringResolver.Decode(-75950235))
				{
					keepTogether = true;
				}
				if (child.FlowDirection() == BlockDirection.Table && item.origin.Y + child.extent.Height > pageSize.Height - (item.GetFormat().GetTop() + item.GetFormat().GetBottom()))
				{
					tableBreak = true;
				}
				// Unlike RenderItems, the data-section break also applies to the very first block,
				// because there is no first-page flag here. It only switches the template and
				// records the split.
				if (child.resultSet != null)
				{
					string text = string.Empty;
					SectionConfig config2 = child.resultSet;
					bool forceBreak = false;
					if (config2.GetListSection() != null)
					{
						text = config2.GetListSection().GetPageName();
						if (config2.GetListSection().IsPageBreak())
						{
							forceBreak = true;
						}
					}
					else if (config2.GetPrimaryValue() != string.Empty)
					{
						text = config2.GetPrimaryValue();
					}
					if (text != string.Empty | forceBreak)
					{
						if (pages.ContainsKey(text))
						{
							currentTemplate = pages[text];
						}
						else
						{
							ReportPage page = FindPageByTitle(text);
							if (page != null)
							{
								currentTemplate = page;
							}
						}
						// A section break discards any pending template name.
						pendingPageName = string.Empty;
						pageSize = currentTemplate.GetPrintableSize();
						item.origin = item.anchor;
						if (item.Parent != null)
						{
							CarryOverHeight(item.Parent as ReportItem, item.padding + item.GetFormat().GetBottom());
						}
						item.extent.Height -= item.padding;
						// The item records its own fragment directly; ancestors get theirs through
						// CarryOverHeight, which adds each level's bottom margin.
						item.heights.Add(item.padding + item.GetFormat().GetBottom());
						item.padding = 0f;
						item.offsetX = 0f;
					}
				}
				else if (keepTogether | tableBreak)
				{
					if (pendingPageName != string.Empty)
					{
						if (pages.ContainsKey(pendingPageName))
						{
							currentTemplate = pages[pendingPageName];
						}
						else
						{
							ReportPage page2 = FindPageByTitle(pendingPageName);
							if (page2 != null)
							{
								currentTemplate = page2;
							}
						}
					}
					pendingPageName = string.Empty;
					pageSize = currentTemplate.GetPrintableSize();
					item.origin = item.anchor;
					if (item.Parent != null)
					{
						CarryOverHeight(item.Parent as ReportItem, item.padding + item.GetFormat().GetBottom());
					}
					item.extent.Height -= item.padding;
					item.heights.Add(item.padding + item.GetFormat().GetBottom());
					item.padding = 0f;
					item.offsetX = 0f;
				}
				child.origin = new PointF(child.anchor.X + item.origin.X, child.anchor.Y + item.origin.Y);
				if (item.FlowDirection() == default(BlockDirection) && item.Node.Name != StringResolver.Decode(-75951343))
				{
					child.origin.X += child.Position().X;
					child.origin.Y += child.Position().Y;
				}
				// reference here equals origin, without subtracting the margins.
				child.reference = child.origin;
				Paginate(child);
				// An absolutely positioned block reverts to its declared size after its children
				// are paginated, so the parent advances by that amount.
				if (child.FlowDirection() == default(BlockDirection) && child.Node.Name != StringResolver.Decode(-75951343))
				{
					child.extent = new SizeF(child.Width(), child.Height());
				}
				if (item.FlowDirection() == default(BlockDirection))
				{
					if (item.Node.Name == StringResolver.Decode(-75951343))
					{
						if (item.origin.X + childSize.Width > item.extent.Width - (item.GetFormat().GetRight() + item.GetFormat().GetLeft()))
						{
							item.origin.X = item.anchor.X;
							item.origin.Y += item.offsetX;
							item.padding += item.offsetX;
							item.offsetX = 0f;
						}
						else
						{
							item.origin.X += child.extent.Width;
						}
					}
				}
				else if (item.FlowDirection() == BlockDirection.LeftToRight || item.FlowDirection() == BlockDirection.RightToLeft)
				{
					if (item.origin.X + childSize.Width > item.extent.Width - (item.GetFormat().GetRight() + item.GetFormat().GetLeft()))
					{
						item.origin.X = item.anchor.X;
						item.origin.Y += item.offsetX;
						item.padding += item.offsetX;
						item.offsetX = 0f;
					}
					else
					{
						item.origin.X += childSize.Width;
					}
				}
				else
				{
					item.origin.Y += child.extent.Height;
					item.padding += child.extent.Height;
				}
				if (item.offsetX < child.extent.Height)
				{
					item.offsetX = child.extent.Height;
				}
				if (item.offsetY < child.extent.Width)
				{
					item.offsetY = child.extent.Width;
				}
			}
			else if (entry.Value is AnnotationBase2)
			{
				AnnotationBase2 annotation = entry.Value as AnnotationBase2;
				if (item.FlowDirection() == BlockDirection.Row)
				{
					// The column index advances before the hidden check, as in RenderItems, so
					// widths line up between the two passes.
					annotation.SetWidth((item.Parent as ReportItem).widths[num++]);
				}
				// Zero heights are filled as in RenderItems for text fields; other annotations
				// take their height from the StringResolver.Decode(-75950736) or
				// StringResolver.Decode(-75950747) attribute, the latter winning.
				if (annotation.GetHeight() == 0f)
				{
					if (annotation is TextField2)
					{
						TextField2 textField = annotation as TextField2;
						SizeF measured = textField.ComputeSize2();
						textField.SetHeight(measured.Height);
					}
					else
					{
						if (annotation.Node.Attributes[StringResolver.Decode(-75950736)] != null)
						{
							annotation.SetHeight(annotation.ParseLength(annotation.Node.Attributes[StringResolver.Decode(-75950736)].Value));
						}
						if (annotation.Node.Attributes[StringResolver.Decode(-75950747)] != null)
						{
							annotation.SetHeight(annotation.ParseLength(annotation.Node.Attributes[StringResolver.Decode(-75950747)].Value));
						}
					}
				}
				if (annotation.GetOwner() == Visibility.Hidden)
				{
					continue;
				}
				if (item.FlowDirection() == default(BlockDirection))
				{
					// Same shifted-position test as in RenderItems, but without truncating to
					// whole units.
					if (item.origin.Y + (annotation.GetPosition().Y - item.scaleFactor) + annotation.GetHeight() > pageSize.Height - item.GetFormat().GetBottom())
					{
						if (pendingPageName != string.Empty)
						{
							if (pages.ContainsKey(pendingPageName))
							{
								currentTemplate = pages[pendingPageName];
							}
							else
							{
								ReportPage page3 = FindPageByTitle(pendingPageName);
								if (page3 != null)
								{
									currentTemplate = page3;
								}
							}
							pendingPageName = string.Empty;
						}
						pageSize = currentTemplate.GetPrintableSize();
						item.origin = item.anchor;
						// Height used so far becomes the shift subtracted from later annotation
						// positions on the new page.
						item.scaleFactor = item.padding;
						if (item.Parent != null)
						{
							CarryOverHeight(item.Parent as ReportItem, item.padding + item.GetFormat().GetBottom());
						}
						item.extent.Height -= item.padding;
						item.heights.Add(item.padding + item.GetFormat().GetBottom());
						item.padding = 0f;
						item.offsetX = 0f;
					}
					// padding is set to this annotation's bottom edge relative to the block,
					// matching RenderItems.
					item.padding = annotation.GetPosition().Y + annotation.GetHeight();
				}
				else if (item.FlowDirection() == BlockDirection.TopToBottom)
				{
					if (item.origin.Y + annotation.GetHeight() > pageSize.Height - item.GetFormat().GetBottom())
					{
						if (pendingPageName != string.Empty)
						{
							if (pages.ContainsKey(pendingPageName))
							{
								currentTemplate = pages[pendingPageName];
							}
							else
							{
								ReportPage page4 = FindPageByTitle(pendingPageName);
								if (page4 != null)
								{
									currentTemplate = page4;
								}
							}
							pendingPageName = string.Empty;
						}
						pageSize = currentTemplate.GetPrintableSize();
						item.origin = item.anchor;
						if (item.Parent != null)
						{
							CarryOverHeight(item.Parent as ReportItem, item.padding + item.GetFormat().GetBottom());
						}
						item.extent.Height -= item.padding;
						item.heights.Add(item.padding + item.GetFormat().GetBottom());
						item.padding = 0f;
						item.offsetX = 0f;
					}
					item.origin.Y += annotation.GetHeight();
					item.padding += annotation.GetHeight();
				}
				else if (item.FlowDirection() == BlockDirection.LeftToRight || item.FlowDirection() == BlockDirection.RightToLeft || item.FlowDirection() == BlockDirection.Row)
				{
					// Horizontal and row flows wrap relative to reference.X before the page-bottom
					// check.
					if (item.origin.X + annotation.GetWidth() - item.reference.X > item.extent.Width - item.GetFormat().GetRight())
					{
						item.origin.X = item.anchor.X + item.reference.X;
						item.origin.Y += item.offsetX;
						item.padding += item.offsetX;
						item.offsetX = 0f;
					}
					if (item.origin.Y + annotation.GetHeight() > pageSize.Height - item.GetFormat().GetBottom())
					{
						if (pendingPageName != string.Empty)
						{
							if (pages.ContainsKey(pendingPageName))
							{
								currentTemplate = pages[pendingPageName];
							}
							else
							{
								ReportPage page5 = FindPageByTitle(pendingPageName);
								if (page5 != null)
								{
									currentTemplate = page5;
								}
							}
							pendingPageName = string.Empty;
						}
						pageSize = currentTemplate.GetPrintableSize();
						item.origin = item.anchor;
						if (item.Parent != null)
						{
							CarryOverHeight(item.Parent as ReportItem, item.padding + item.GetFormat().GetBottom());
						}
						item.extent.Height -= item.padding;
						item.heights.Add(item.padding + item.GetFormat().GetBottom());
						item.padding = 0f;
						item.offsetX = 0f;
					}
					item.origin.X += annotation.GetWidth();
				}
				if (item.offsetX < annotation.GetHeight())
				{
					item.offsetX = annotation.GetHeight();
				}
				if (item.offsetY < annotation.GetWidth())
				{
					item.offsetY = annotation.GetWidth();
				}
			}
			else if (entry.Value is LayoutGroup)
			{
				LayoutGroup group = entry.Value as LayoutGroup;
				if (item.FlowDirection() == BlockDirection.Row)
				{
					group.SetWidth((item.Parent as ReportItem).widths[num++]);
				}
				if (group.GetVisibility() == Visibility.Hidden)
				{
					continue;
				}
				if (item.FlowDirection() == default(BlockDirection))
				{
					if (item.origin.Y + group.GetPosition().Y + group.GetHeight() > pageSize.Height - item.GetFormat().GetBottom())
					{
						if (pendingPageName != string.Empty)
						{
							if (pages.ContainsKey(pendingPageName))
							{
								currentTemplate = pages[pendingPageName];
							}
							else
							{
								ReportPage page6 = FindPageByTitle(pendingPageName);
								if (page6 != null)
								{
									currentTemplate = page6;
								}
							}
							pendingPageName = string.Empty;
						}
						pageSize = currentTemplate.GetPrintableSize();
						item.origin = item.anchor;
						if (item.Parent != null)
						{
							CarryOverHeight(item.Parent as ReportItem, item.padding + item.GetFormat().GetBottom());
						}
						item.extent.Height -= item.padding;
						item.heights.Add(item.padding + item.GetFormat().GetBottom());
						item.padding = 0f;
						item.offsetX = 0f;
					}
					// A group's padding includes the cursor's Y, matching RenderItems.
					item.padding = group.GetPosition().Y + item.origin.Y + group.GetHeight();
				}
				else if (item.FlowDirection() == BlockDirection.TopToBottom)
				{
					if (item.origin.Y + group.GetHeight() > pageSize.Height - item.GetFormat().GetBottom())
					{
						if (pendingPageName != string.Empty)
						{
							if (pages.ContainsKey(pendingPageName))
							{
								currentTemplate = pages[pendingPageName];
							}
							else
							{
								ReportPage page7 = FindPageByTitle(pendingPageName);
								if (page7 != null)
								{
									currentTemplate = page7;
								}
							}
							pendingPageName = string.Empty;
						}
						pageSize = currentTemplate.GetPrintableSize();
						item.origin = item.anchor;
						if (item.Parent != null)
						{
							CarryOverHeight(item.Parent as ReportItem, item.padding + item.GetFormat().GetBottom());
						}
						item.extent.Height -= item.padding;
						item.heights.Add(item.padding + item.GetFormat().GetBottom());
						item.padding = 0f;
						item.offsetX = 0f;
					}
					item.origin.Y += group.GetHeight();
					item.padding += group.GetHeight();
				}
				else if (item.FlowDirection() == BlockDirection.LeftToRight || item.FlowDirection() == BlockDirection.RightToLeft || item.FlowDirection() == BlockDirection.Row)
				{
					// Group wraps here compare the cursor against the extent width after
					// subtracting reference.X, as in RenderItems.
					if (item.origin.X + group.GetWidth() - item.reference.X > item.extent.Width - item.GetFormat().GetRight())
					{
						item.origin.X = item.anchor.X + item.reference.X;
						item.origin.Y += item.offsetX;
						item.padding += item.offsetX;
						item.offsetX = 0f;
					}
					if (item.origin.Y + group.GetHeight() > pageSize.Height - item.GetFormat().GetBottom())
					{
						if (pendingPageName != string.Empty)
						{
							if (pages.ContainsKey(pendingPageName))
							{
								currentTemplate = pages[pendingPageName];
							}
							else
							{
								ReportPage page8 = FindPageByTitle(pendingPageName);
								if (page8 != null)
								{
									currentTemplate = page8;
								}
							}
							pendingPageName = string.Empty;
						}
						pageSize = currentTemplate.GetPrintableSize();
						item.origin = item.anchor;
						if (item.Parent != null)
						{
							CarryOverHeight(item.Parent as ReportItem, item.padding + item.GetFormat().GetBottom());
						}
						item.extent.Height -= item.padding;
						item.heights.Add(item.padding + item.GetFormat().GetBottom());
						item.padding = 0f;
						item.offsetX = 0f;
					}
					item.origin.X += group.GetWidth();
				}
				// Line height and width trackers are kept for the next wrap, as in RenderItems.
				if (item.offsetX < group.GetHeight())
				{
					item.offsetX = group.GetHeight();
				}
				if (item.offsetY < group.GetWidth())
				{
					item.offsetY = group.GetWidth();
				}
			}
		}
	}
}
