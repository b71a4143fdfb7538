/*
 * Models one table cell: it measures its own size from its content, then paints that content onto
 * a PageCanvas. GetWidth and GetHeight cache the results of ComputeWidth and ComputeHeight, and
 * ComputeHeight wraps text to the column width that ComputeSpannedWidth takes from the containing
 * table. Render draws the cell in this order: it may repaint ancestor backgrounds for nested
 * tables, skips merged or covered cells, grows the rectangle over spanned columns and rows in
 * ApplySpans, fills the background, insets by padding, draws the content according to its runtime
 * type, then draws the borders. Text that does not fit is kept in overflowText with isComplete set
 * to false, so the next Render call picks up from there. The span, rich-text and content setters
 * also change flags on the row and its container, so the row must be assigned before they are
 * called.
 */
using System;
using System.Collections.Generic;
using System.Drawing.Drawing2D;
using System.Drawing;
using System.IO;
using System.Drawing.Imaging;
using System.Windows.Forms;

/// <summary>
/// Cells find themselves in their row's child list through amca(this) and index siblings by that
/// position. A cell must therefore already be a child of GetRow() before it is measured or
/// rendered, or the lookups index the wrong slot.
/// </summary>
internal sealed class Cell {
	/// <summary>
	/// The span counts start at 1 in the constructor, and the setters only ever store values above
	/// 1.
	/// </summary>
	private int rowSpan;
	private int colSpan;
	/// <summary>
	/// The owning row. Nearly every method dereferences it and its container, so a cell made with
	/// the parameterless constructor needs SetRow before use.
	/// </summary>
	private LayoutBox row;
	private InputState style;
	/// <summary>
	/// Holds a string, DocumentTable, RichTextRenderer, LabelElement, LabeledRect, TextLabel,
	/// TextShape or ImageSource2. Render, ComputeWidth and ComputeHeight each branch on the runtime
	/// type, and only the first branch that matches applies.
	/// </summary>
	private object content;
	private Paragraph2 paragraphFormat;
	private bool isMarked;
	/// <summary>
	/// When isMerged or isCovered is set, Render returns without drawing anything. The one
	/// exception is the nja() case of the container's table properties, described at the check in
	/// Render.
	/// </summary>
	private bool isMerged;
	private bool isVisited;
	private bool isCovered;
	/// <summary>
	/// Holds the text left over after the last Render. It is paired with isComplete: while
	/// isComplete is false, the text branches and the measuring methods use this instead of the
	/// content.
	/// </summary>
	private string overflowText;
	/// <summary>
	/// PaintParentBackgrounds sets this on the cell and on every ancestor cell to mark the chain it
	/// must walk. The walk clears each flag as it paints that cell.
	/// </summary>
	internal bool isBackgroundPending;
	/// <summary>
	/// Points to the cell whose content is the nested table that holds this cell. The outer cell
	/// sets it in SetContent, and it is null for top-level cells.
	/// </summary>
	private Cell parentCell;
	/// <summary>
	/// Remembers the last extra height ApplySpans handed to a row-spanned cell. A later, larger
	/// deficit adds it on top.
	/// </summary>
	private float lastExtraHeight;
	private bool isRichText;
	internal int order;
	private bool imageDrawn;
	/// <summary>
	/// ApplySpans writes this onto the cell in the last row of a row span when the spanning content
	/// is taller than the rows it covers.
	/// </summary>
	internal float extraHeight;
	internal RectangleF lastBorderRect;
	/// <summary>
	/// These two fields track rich-text progress across successive Render calls. lastPlacement is
	/// the latest placed block, and renderedHeight is the running sum of placed heights.
	/// </summary>
	internal PlacedItem lastPlacement;
	internal float renderedHeight;
	private ValueHolder3 structureElement;
	/// <summary>
	/// float.MinValue is the sentinel for "not yet computed" in both caches.
	/// </summary>
	private float cachedWidth = float.MinValue;
	private float cachedHeight = float.MinValue;
	/// <summary>
	/// A fresh cell has nothing carried over, so it starts complete.
	/// </summary>
	private bool isComplete = true;
	private duq imageMode = duq.Stretch;
	private ya imageStretch = ya.None;

	public Cell() {
		this.rowSpan = 1;
		this.colSpan = 1;
	}

	/// <summary>
	/// Chains to the parameterless constructor so the spans are initialised before the row is
	/// attached.
	/// </summary>
	public Cell(LayoutBox parentItem) : this() {
		this.row = parentItem;
	}

	/// <summary>
	/// Recomputes when the cache holds the sentinel or when the container reports NeedsRedraw;
	/// otherwise it reuses the cached value. Only the returned value is rounded to 4 decimals; the
	/// cache keeps full precision. For example, a cached 12.345678 is returned as 12.3457.
	/// </summary>
	public float GetWidth() {
		if (this.cachedWidth == float.MinValue || this.GetRow().GetContainer().NeedsRedraw) {
			this.cachedWidth = this.ComputeWidth();
		}
		return (float)System.Math.Round(this.cachedWidth, 4);
	}

	/// <summary>
	/// Overrides the measured width. Passing float.MinValue forces the next GetWidth to measure
	/// again.
	/// </summary>
	internal void SetWidth(float v) {
		this.cachedWidth = v;
	}

	/// <summary>
	/// Unlike GetWidth, this ignores NeedsRedraw. A computed height stays cached until SetHeight
	/// replaces it.
	/// </summary>
	public float GetHeight() {
		if (this.cachedHeight == float.MinValue) {
			this.cachedHeight = this.ComputeHeight();
		}
		return this.cachedHeight;
	}

	internal void SetHeight(float v) {
		this.cachedHeight = v;
	}

	public int GetRowSpan() {
		return this.rowSpan;
	}

	/// <summary>
	/// Values below 1 throw. A value of exactly 1 is accepted but not stored, so this setter cannot
	/// bring a larger span back down to 1. A span above 1 hides the row and sets
	/// HasHorizontalMerges on the container.
	/// </summary>
	public void SetRowSpan(int value) {
		if (value < 1) {
			throw new ArgumentException(StringResolver.Decode(-75628237));
		}
		if (value > 1) {
			this.rowSpan = value;
			this.GetRow().SetHidden(true);
			this.GetRow().GetContainer().HasHorizontalMerges = true;
		}
	}

	public int GetColSpan() {
		return this.colSpan;
	}

	/// <summary>
	/// Validation works as in SetRowSpan. A span above 1 locks the row and sets HasVerticalMerges
	/// on the container.
	/// </summary>
	public void SetColSpan(int value) {
		if (value < 1) {
			throw new ArgumentException(StringResolver.Decode(-75628237));
		}
		if (value > 1) {
			this.colSpan = value;
			this.GetRow().SetLocked(true);
			this.GetRow().GetContainer().HasVerticalMerges = true;
		}
	}

	/// <summary>
	/// Creates an empty InputState on first access, so callers never get a null style from here.
	/// </summary>
	public InputState GetStyle() {
		if (this.style == null) {
			this.style = new InputState();
		}
		return this.style;
	}

	public void SetStyle(InputState value) {
		this.style = value;
	}

	public bool IsRichText() {
		return this.isRichText;
	}

	/// <summary>
	/// The container's HasSpanning flag takes the value of whichever cell called this last,
	/// including a call that passes false.
	/// </summary>
	public void SetRichText(bool value) {
		this.isRichText = value;
		this.GetRow().GetContainer().HasSpanning = value;
	}

	/// <summary>
	/// When rich text is on, this converts non-empty non-renderer content to a RichTextRenderer on
	/// first read. It uses the style's nyk() font or the default font, and the style's nyi() brush
	/// or black. The converted renderer replaces the stored content, so every later read returns
	/// the renderer.
	/// </summary>
	public object GetContent() {
		if (this.content != null && this.IsRichText() && !string.IsNullOrEmpty(this.content.ToString()) && !(this.content is RichTextRenderer)) {
			var tf = this.GetStyle().nyk() == null ? PdfDocument2.GetDefaultFont() : this.GetStyle().nyk();
			var ta = this.GetStyle().nyi() == null ? ColorBrushCache.GetBlack() : this.GetStyle().nyi();
			var tr = new RichTextRenderer(this.content.ToString(), tf, ta);
			this.content = tr;
		}
		return this.content;
	}

	/// <summary>
	/// Storing a nested DocumentTable disables the container (IsEnabled false), which Render later
	/// checks to decide on repainting parent backgrounds. It also makes this cell the table's
	/// active cell, turns on auto width, and points every body cell's parentCell back here. Each
	/// child is cast to Cell, so a nested table whose body rows hold anything else throws.
	/// </summary>
	public void SetContent(object value) {
		this.content = value;
		if (this.content is DocumentTable) {
			this.GetRow().GetContainer().IsEnabled = false;
			
			var ptable = (this.content as DocumentTable);
			ptable.SetActiveCell(this);
			(this.content as DocumentTable).SetAutoWidth(true);
			
			foreach (var parent in ptable.GetBodyRows()) {
				foreach(var or in parent.GetChildren()){
					((Cell)(or)).parentCell = this;
				}
			}
		}
	}

	/// <summary>
	/// Creates a default Paragraph2 on first access, so measuring never has to handle a null
	/// format.
	/// </summary>
	public Paragraph2 GetParagraphFormat() {
		if(this.paragraphFormat == null) {
			this.paragraphFormat = new Paragraph2();
		}			
		return this.paragraphFormat;
	}

	public void SetParagraphFormat(Paragraph2 value) {
		this.paragraphFormat = value;
	}

	internal LayoutBox GetRow() {
		return this.row;
	}

	internal void SetRow(LayoutBox value) {
		this.row = value;
	}

	internal bool IsMerged() {
		return this.isMerged;
	}

	internal void SetMerged(bool value) {
		this.isMerged = value;
	}

	internal bool IsMarked() {
		return this.isMarked;
	}

	internal void SetMarked(bool value) {
		this.isMarked = value;
	}

	internal bool IsVisited() {
		return this.isVisited;
	}

	internal void SetVisited(bool value) {
		this.isVisited = value;
	}

	internal bool IsCovered() {
		return this.isCovered;
	}

	internal void SetCovered(bool value) {
		this.isCovered = value;
	}

	/// <summary>
	/// Delegates to FindNextCell, which looks up the sibling after this cell in the row's child
	/// list.
	/// </summary>
	internal Cell GetNextCell() {
		return this.FindNextCell();
	}

	internal string GetOverflowText() {
		return this.overflowText;
	}

	internal void SetOverflowText(string value) {
		this.overflowText = value;
	}

	internal bool IsComplete() {
		return this.isComplete;
	}

	internal void SetComplete(bool value) {
		this.isComplete = value;
	}

	public duq GetImageMode() {
		return this.imageMode;
	}

	public void SetImageMode(duq value) {
		this.imageMode = value;
	}

	internal ya GetImageStretch() {
		return this.imageStretch;
	}

	internal void SetImageStretch(ya value) {
		this.imageStretch = value;
	}

	public ValueHolder3 GetStructureElement() {
		return this.structureElement;
	}

	public void SetStructureElement(ValueHolder3 value) {
		this.structureElement = value;
	}

	/// <summary>
	/// Returns the text layout only from the string/overflow branch; every other content type, and
	/// a skipped merged or covered cell, returns null. The canvas is left with no current structure
	/// element on normal return.
	/// </summary>
	internal TextLayout3 Render(PageCanvas canvas, RectangleF imgRect, bool useBorderSides) {
		bool hasWeightedRow = false;
		// A disabled container hosts a nested table (see SetContent). If overflow text is pending
		// or a paginator has a focused row, the ancestor backgrounds are always repainted, with
		// the clip adjustment. Otherwise they are repainted only for a row after the first whose
		// weight is above zero.
		if (!this.GetRow().GetContainer().IsEnabled) {
			if (this.overflowText != null || RowPaginator.FocusedRowIndex != -1) {
				this.PaintParentBackgrounds(canvas, imgRect, true);
			} else if (this.GetRow().GetContainer().GetBodyRows().Count > 1) {
				// This scans the container's body rows to find this cell's own row. hasWeightedRow
				// is never reset, so once it is set for that row, the repaint needs only a row
				// index above zero.
				for (int rowIndex = 0; rowIndex < this.GetRow().GetContainer().GetBodyRows().Count; rowIndex++) {
					if (this.GetRow() == this.GetRow().GetContainer().GetBodyRows()[rowIndex]) {
						if (this.GetRow().GetContainer().GetBodyRows()[rowIndex].GetWeight() > 0f) {
							hasWeightedRow = true;
						}
						if (rowIndex > 0 && hasWeightedRow) {
							this.PaintParentBackgrounds(canvas, imgRect, false);
						}
					}
				}
			}
		}
		TextLayout3 result = null;
		// useBorderSides undoes a column span. The colSpan - 1 siblings it covers are cleared of merged and
		// covered, and the span collapses to 1, all before the skip check below.
		if (useBorderSides) {
			int cellIndex = this.GetRow().GetChildren().amca(this);
			for (int i = cellIndex + 1; i < cellIndex + this.colSpan; i++) {
				this.GetRow().GetChildren()[i].SetMerged(false);
				this.GetRow().GetChildren()[i].SetCovered(false);
			}
			this.colSpan = 1;
		}
		// Merged or covered cells are normally drawn by the cell that spans them. Under nja(), a
		// merged cell still draws when its row's order is above 0 and its position equals order +
		// 1, so it can act as the span's leader.
		if (this.isMerged || this.isCovered) {
			if (this.isMerged && this.GetRow().GetContainer().GetTableProperties().nja()) {
				if ((this.GetRow().GetOrder() > 0 && this.GetRow().GetChildren().amca(this) != this.GetRow().GetOrder() + 1) || (this.GetRow().GetOrder() == 0 && this.isMerged)) {
					return result;
				}
			} else {
				return result;
			}
		}
		// The span expansion runs before the background so the fill covers every spanned column
		// and row.
		imgRect = this.ApplySpans(imgRect, canvas);
		this.DrawBackground(ref canvas, imgRect);
		canvas.SetCurrentElement(this.GetStructureElement());
		var ims = imgRect;
		
		// A rectangle reaching the clip height is cut down. With borders shown, the height is
		// reduced by Y, and by the outer table's bottom padding for auto-width nested tables;
		// without borders, it is clamped to the clip height.
		if (ims.Height >= canvas.GetClipSize().Height) {
			if (this.GetRow().GetContainer().GetShowBorders()) {
				ims.Height = ims.Height - ims.Y;
				imgRect.Height = imgRect.Height - imgRect.Y;
				if (this.GetRow().GetContainer().GetAutoWidth()) {
					ims.Height = ims.Height - this.GetRow().GetContainer().GetActiveCell().GetRow().GetContainer().GetTableProperties().niy().GetBottom();
				}
			} else {
				ims.Height = canvas.GetClipSize().Height;
				imgRect.Height = canvas.GetClipSize().Height;
			}
		}
		// Content is drawn in the padded rectangle, while the background and borders keep the
		// unpadded one.
		ims = this.ApplyPadding(ims);
		// A nested table is clipped to the padded rectangle inside a pushed state, which is popped
		// after layout.
		if (this.GetContent() is DocumentTable) {
			canvas.PushState();
			canvas.ClipRectangle(new RectangleF(ims.X, ims.Y, ims.Width, ims.Height));
			
			if(AnnotationObject.GetSharedCache() != null){
				AnnotationObject.GetSharedCache().zkm = true;
			}
			var ptable = this.GetContent() as DocumentTable;
			ptable.SetAutoWidth(true);
			ptable.SetActiveCell(this);
			ptable.ColumnIndexes = new List<int>();
			
			var fpt = new RowPaginator(ptable);
			ImageDescriptor po = new LayoutContext();
			// The container's border style, when set, supplies the layout context; otherwise a
			// fresh LayoutContext set to paginate is used.
			if (this.GetRow().GetContainer().GetBorderStyle() != null) {
				po = this.GetRow().GetContainer().GetBorderStyle();
			} else {
				po.SetPrimaryLayer(PageMode.Paginate);
			}
			// With a document context the nested table is measured through RowPaginator into an
			// ElementLayout. If the measurement ends on a different target page than it started
			// on, the row takes the result as its policy and the rectangle is stretched to the
			// bottom of the clip.
			if (canvas.GetDocumentContext() != null) {
				var fffe = new ElementLayout();
				fffe.SetPaint(canvas.GetCurrentTarget() as PdfPage4);
				fffe.SetBounds(ims);
				fffe.SetTransform(po);
				ptable.ApplyMergedCells();
				var tmpRowsCell = fpt.Measure(fffe);
				this.SetContent(ptable);
				if(fffe.GetPaint() != tmpRowsCell.Target()){
					this.GetRow().SetPolicy(tmpRowsCell);
					imgRect.Height = canvas.GetClipSize().Height - imgRect.Y;
				}
			} else {
				// Without a document context, merged cells are applied and the table is laid out
				// directly into the padded region.
				ptable.ApplyMergedCells();
				fpt = new RowPaginator(this.GetContent() as DocumentTable);
				fpt.LayoutInRegion(canvas, ims);
			}
			
			canvas.PopState();
		} else if (this.GetContent() is LabelElement) {
			var atab = (LabelElement)this.GetContent();
			var tpage = canvas.GetCurrentTarget() as PdfPage4;
			atab.allh = true;
			var prevTableText = atab.Text();
			TextRegion tchData = null;
			if (this.isComplete) {
				tchData = atab.Draw(tpage, ims) as TextRegion;
			} else {
				atab.Text(this.GetOverflowText());
				tchData = atab.Draw(tpage, ims) as TextRegion;
			}
			
			// Text that Draw could not fit comes back as the region's label. Anything non-empty is
			// stored as overflow and marks the cell incomplete; an empty result clears the
			// overflow and completes the cell.
			if (tchData.GetLabel() != null && tchData.GetLabel() != string.Empty) {
				this.SetOverflowText(tchData.GetLabel());
				this.SetComplete(false);
			} else {
				this.SetOverflowText(null);
				this.SetComplete(true);
			}
			atab.Text(prevTableText);
		} else if (this.GetContent() is LabeledRect) {
			var tpage = canvas.GetCurrentTarget() as PdfPage4;
			var plugInHeaderFooter = ((LabeledRect)this.GetContent());
			plugInHeaderFooter.__n7baff8b3f8efde746a3d1825(imgRect);
			tpage.EnsureAnnotations().__n4d52d0da7f8ced8a9f3b4606(plugInHeaderFooter);
			this.SetContent(plugInHeaderFooter.Text());
			
			canvas.aonl(this.GetContent().ToString(), this.ResolveFont(), this.ResolveTextBrush(), ims);
		} else if (this.GetContent() is TextLabel) {
			var tpage = canvas.GetCurrentTarget() as PdfPage4;
			var htmlText = ((TextLabel)this.GetContent());
			htmlText.__n7baff8b3f8efde746a3d1825(imgRect);
			tpage.EnsureAnnotations().__n4d52d0da7f8ced8a9f3b4606(htmlText);
			this.SetContent(htmlText.Text());
			
			canvas.aonl(this.GetContent().ToString(), this.ResolveFont(), this.ResolveTextBrush(), ims);
		} else if (this.GetContent() is TextShape) {
			var tpage = canvas.GetCurrentTarget() as PdfPage4;
			var plugInChart = ((TextShape)this.GetContent());
			plugInChart.__n7baff8b3f8efde746a3d1825(imgRect);
			tpage.EnsureAnnotations().__n4d52d0da7f8ced8a9f3b4606(plugInChart);
			this.SetContent(plugInChart.Text());
			
			canvas.aonl(this.GetContent().ToString(), this.ResolveFont(), this.ResolveTextBrush(), ims);
		} else if (this.GetContent() is RichTextRenderer) {
			var cpage = (canvas.GetCurrentTarget() as PdfPage4);
			var pltpt = new FlagSet3();
			pltpt.SetPixelSource(FitMode.FitPage);
			pltpt.SetEnabled(false);
			var tr = this.GetContent() as RichTextRenderer;
			tr.zoom = this.GetStyle().GetPointerPosition() == null ? this.row.GetContainer().GetTableProperties().niy().GetBottom() : this.GetStyle().GetPointerPosition().GetBottom();
			if(this.lastPlacement == null){
				
				tr.explicitBounds = RectangleF.Empty;
				tr.autoFit = true;
				this.lastPlacement = tr.RenderAtWidth(cpage, ims.Location, ims.Width, pltpt);
				this.renderedHeight = this.lastPlacement.Bounds().Height;
				
			}else {
				if(!GetRow().GetEnabled() || tr.GetMeasuredWidth() > canvas.GetClipSize().Height){
					tr.explicitBounds = new RectangleF(this.lastPlacement.Bounds().X,this.renderedHeight,0f,0f);
				}
				this.lastPlacement = tr.RenderAtWidth(cpage, ims.Location, ims.Width, pltpt);
				this.renderedHeight += this.lastPlacement.Bounds().Height;
			}
			// The cell counts as complete only when GetMeasuredWidth exactly equals the
			// accumulated renderedHeight; any other value leaves it incomplete for the next page.
			if(tr.GetMeasuredWidth() == this.renderedHeight){
				this.SetComplete(true);	
			}else{
				this.SetComplete(false);
			}
		} else if ((this.GetContent() is string || this.overflowText != null)) {
			RectangleF rct = default(RectangleF);
			if ((decimal)(ims.Height) < (decimal)(this.ResolveFont().MeasureHeight())) {
				rct = new RectangleF(ims.X, ims.Y, ims.Width, this.ResolveFont().MeasureHeight());
			} else {
				rct = ims;
			}
			// Inside an auto-width nested table, the one-line rectangle is trimmed back so it does
			// not spill past the outer cell's padding. The trims are tried in turn: both paddings
			// removed, then only the outer one, then the unpadded rectangle, then the unpadded
			// rectangle less the outer bottom padding. The first that leaves a height below one
			// line wins.
			if (ims.Height < this.ResolveFont().MeasureHeight() && this.GetRow().GetContainer().GetAutoWidth() && this.GetRow().GetContainer().GetActiveCell() != null) {
				float tmph = rct.Height - this.GetRow().GetContainer().GetActiveCell().GetRow().GetContainer().GetTableProperties().niy().GetBottom() - this.GetRow().GetContainer().GetTableProperties().niy().GetBottom();
				if (tmph > 0f && tmph < this.ResolveFont().MeasureHeight()) {
					rct.Height = tmph;
				} else if ((tmph + this.GetRow().GetContainer().GetTableProperties().niy().GetBottom()) > 0f && (tmph + this.GetRow().GetContainer().GetTableProperties().niy().GetBottom()) < this.ResolveFont().MeasureHeight()) {
					rct.Height = tmph + this.GetRow().GetContainer().GetTableProperties().niy().GetBottom();
				} else if (imgRect.Height < this.ResolveFont().MeasureHeight()) {
					rct.Height = imgRect.Height;
				} else if (imgRect.Height - this.GetRow().GetContainer().GetActiveCell().GetRow().GetContainer().GetTableProperties().niy().GetBottom() < this.ResolveFont().MeasureHeight()) {
					rct.Height = imgRect.Height - this.GetRow().GetContainer().GetActiveCell().GetRow().GetContainer().GetTableProperties().niy().GetBottom();
				}
			}
			// When the cell's padding is all zero, the width is reduced by the widths of the left
			// and right border pens (BackBrush and ForeBrush).
			if (this.GetStyle().GetPointerPosition() != null && this.GetStyle().GetPointerPosition().GetBottom() == 0f 
			    && this.GetStyle().GetPointerPosition().GetLeft() == 0f && this.GetStyle().GetPointerPosition().GetTop() == 0f 
			    && this.GetStyle().GetPointerPosition().GetRight() == 0f) {
				rct.Width = rct.Width - this.GetStyle().GetInputOptions().GetBackBrush().DashScale() - this.GetStyle().GetInputOptions().GetForeBrush().DashScale();
			}
			// On a complete cell the content is drawn, except that an empty overflowText is drawn
			// instead of it. An incomplete cell draws the stored overflow.
			if (this.isComplete) {
				var sbText = this.overflowText == string.Empty ? this.overflowText : (string)this.GetContent();
				canvas.aonl(sbText, this.ResolveFont(), this.ResolvePen(), this.ResolveTextBrush(), rct, this.ResolveParagraphFormat());
			} else {
				canvas.aonl(this.overflowText, this.ResolveFont(), this.ResolvePen(), this.ResolveTextBrush(), rct, this.ResolveParagraphFormat());
			}
			result = canvas.GetLastLayout();
			// For a weighted row in an auto-width nested table, the outer table's bottom padding
			// is taken off the height passed on to DrawBorders.
			if (this.GetRow().GetContainer().GetAutoWidth() && this.GetRow().GetWeight() > 0f && result != null) {
				imgRect.Height -= this.GetRow().GetContainer().GetActiveCell().GetRow().GetContainer().GetTableProperties().niy().GetBottom();
			}
		} else if ((this.content is ImageSource2)) {
			if (this.imageMode == duq.Stretch) {
				// Padding is applied the same way as in DrawBackground: left and right as the X
				// and Y offsets, width less left plus top, height less right plus bottom.
				if (this.GetStyle().GetPointerPosition() != null && this.GetStyle().GetPointerPosition() != new Bounds()) {
					var padd = this.GetStyle().GetPointerPosition();
					imgRect = new RectangleF(imgRect.X + padd.GetLeft(), imgRect.Y + padd.GetRight(), imgRect.Width - (padd.GetLeft() + padd.GetTop()), imgRect.Height - (padd.GetRight() + padd.GetBottom()));
				} else if (this.GetRow().GetContainer().GetTableProperties().niy() != null && this.GetRow().GetContainer().GetTableProperties().niy() != new Bounds()) {
					var biPadd = this.GetRow().GetContainer().GetTableProperties().niy();
					imgRect = new RectangleF(imgRect.X + biPadd.GetLeft(), imgRect.Y + biPadd.GetRight(), imgRect.Width - (biPadd.GetLeft() + biPadd.GetTop()), imgRect.Height - (biPadd.GetRight() + biPadd.GetBottom()));
				}
				
				canvas.SetTaggingSuppressed(false);
				var pim = (this.content as ImageSource2);
				float iw = pim.GetPixelWidth();
				float ih = pim.GetPixelHeight();
				float ic = 0f;
				// Uniform scaling first fits width, then height. For example, a 400x200 image in a
				// 100x100 box gives div 4, so 100x50. When both sides are smaller (say 50x40), the
				// side with the smaller gap is grown: hd 50 < ic 60, so div 0.5 gives 100x80.
				if (this.imageStretch == ya.Uniform || this.imageStretch == ya.UniformToFill) {
					float div = 1f;
					if (iw > imgRect.Width) {
						div = iw / imgRect.Width;
						iw = imgRect.Width;
						ih /= div;
					}
					if (ih > imgRect.Height) {
						div = ih / imgRect.Height;
						ih = imgRect.Height;
						iw /= div;
					}
					if (iw < imgRect.Width && ih < imgRect.Height) {
						var hd = imgRect.Width - iw;
						ic = imgRect.Height - ih;
						if (hd < ic) {
							div = iw / imgRect.Width;
							iw = imgRect.Width;
							ih /= div;
						} else {
							div = ih / imgRect.Height;
							ih = imgRect.Height;
							iw /= div;
						}
					}
				}
				// None and Fill ignore the aspect ratio and use the whole rectangle.
				if (this.imageStretch == ya.None || this.imageStretch == ya.Fill) {
					iw = imgRect.Width;
					ih = imgRect.Height;
				}
				// UniformToFill grows the fitted image until it covers the box. For example,
				// 100x50 in 100x100 gives div 0.5, so 200x100. The overflow is hidden by clipping
				// to the rectangle inside a saved page state.
				if (this.imageStretch == ya.UniformToFill) {
					float div = 1f;
					if (iw == imgRect.Width && ih < imgRect.Height) {
						div = ih / imgRect.Height;
						ih = imgRect.Height;
						iw /= div;
					}
					if (ih == imgRect.Height && iw < imgRect.Width) {
						div = iw / imgRect.Width;
						iw = imgRect.Width;
						ih /= div;
					}
					FrameImage fdi = new FrameImage(pim.GetNativeImage());
					var tpage = canvas.GetCurrentTarget() as PdfPage4;
					var mtr = tpage.hyf().PushState();
					tpage.hyf().ClipRectangle(new RectangleF(imgRect.X, imgRect.Y, imgRect.Width, imgRect.Height));
					tpage.hyf().DrawImageCore(fdi, imgRect.X, imgRect.Y, iw, ih);
					tpage.hyf().RestoreState(mtr);
					
				} else {
					canvas.DrawImageCore(pim, imgRect.X, imgRect.Y, iw, ih);
				}
				// imageDrawn stays set afterwards, so any later Render of this cell skips the
				// paginated draw below.
				this.imageDrawn = true;
			}
			canvas.PushState();
			var tpagePdf = canvas.GetCurrentTarget() as PdfPage4;
			var pim2 = this.content as ImageSource2;
			var pltpt2 = new FlagSet3();
			pltpt2.SetPrimaryLayer(PageMode.Paginate);
			// alpp() is read before and after drawing. When the image is taller than the
			// rectangle, the difference is kept as the row's Priority if it is larger than the
			// current one, and the row weight becomes the drawn height.
			var indx = tpagePdf.GetDocument().alpp();
			PlacedItem resss = null;
			if (!this.imageDrawn) {
				resss = pim2.Draw(tpagePdf, new PointF(imgRect.X, imgRect.Y), pltpt2);
				this.imageDrawn = true;
				if (pim2.GetPixelHeight() > imgRect.Height) {
					if (this.GetRow().Priority < (tpagePdf.GetDocument().alpp()-indx)) {
						this.GetRow().Priority = tpagePdf.GetDocument().alpp()-indx;
					}
					this.GetRow().SetWeight(resss.Bounds().Height);
				}
			}
			canvas.PopState();
		} 
		
		// Borders are drawn after the content so they sit on top, and only when a BackBrush pen is
		// set. lastBorderRect records the rectangle they were drawn in.
		if (this.GetStyle().GetInputOptions() != null && this.GetStyle().GetInputOptions().GetBackBrush() != null) {
			this.DrawBorders(ref canvas, imgRect);
			this.lastBorderRect = imgRect;
		}
		canvas.SetCurrentElement(null);
		return result;
	}

	/// <summary>
	/// Repaints the backgrounds of the rows, cells and nested tables along the chain from the
	/// outermost table down to this cell. cpad is half the widths of the default fore and line
	/// pens. The style is cloned first and restored at the end, because the loops overwrite its
	/// background (nyh) for each fill.
	/// </summary>
	private void PaintParentBackgrounds(PageCanvas canvas, RectangleF imgRect, bool useBorderSides) {
		PointF cpad = new PointF(BrushSet.Create().GetForeBrush().DashScale()/2f, BrushSet.Create().GetLineBrush().DashScale()/2f);

		float te = imgRect.Height;
		// With useBorderSides and a rectangle shorter than the clip, the height is extended by Y
		// less half the line-pen width.
		if ((te < canvas.GetClipSize().Height && useBorderSides)) {
			imgRect.Height = imgRect.Height + imgRect.Y - cpad.Y;
		}			
		RectangleF d1 = new RectangleF(cpad, new SizeF(imgRect.Width, imgRect.Height));
		// Without useBorderSides the rectangle keeps the caller's Y and height instead of starting
		// at cpad.
		if (!useBorderSides) {
			d1.Y = imgRect.Y;
			d1.Height = imgRect.Height;
		}

		InputState tmpBorder = this.GetStyle().Clone() as InputState;
		
		Cell ibg = this;
		// Only a nested cell needs this. Its own cell is marked pending: the single cell when the
		// table has one row with one cell, otherwise the matching cell in its row.
		if (this.parentCell != null) {
			if (ibg.GetRow().GetContainer().GetBodyRows().Count == 1 && ibg.GetRow().GetContainer().GetBodyRows()[0].GetChildren().ambz() == 1) {
				ibg.GetRow().GetContainer().GetBodyRows()[0].GetChildren()[0].isBackgroundPending = true;
			} else {
				foreach (LayoutBox dfor in ibg.GetRow().GetContainer().GetBodyRows()) {
					if (dfor == ibg.GetRow()) {
						foreach (Cell ib in this.GetRow().GetChildren()) {
							if (ib == ibg) {
								ib.isBackgroundPending = true;
								break;
							}
						}
					}
				}
			}
			// Climbs to the outermost ancestor, marking each one pending and shifting X by that
			// ancestor's table left padding (niy().GetLeft()). The loop leaves ibg at the
			// top-level cell, where the walk starts.
			while ((ibg.parentCell != null)) {
				ibg = ibg.parentCell;
				ibg.isBackgroundPending = true;
				d1.X = d1.X + ibg.GetRow().GetContainer().GetTableProperties().niy().GetLeft();
			}
		}
		// Once X is at or past the rectangle's X, it is rebased against it, and falls back to
		// imgRect.X if that goes negative.
		if (imgRect.X >= d1.X) {
			d1.X -= imgRect.X;
			if (d1.X < 0f) {
				d1.X = imgRect.X;
			}
		}
		// The walk scans rows top-down for the pending cell. It paints that row's background, then
		// the cell's own, then the nested table's, and then descends into that table.
		var thTable = ibg.GetRow().GetContainer();
		for (int i6 = 0; i6 < thTable.GetBodyRows().Count; i6 = i6 + 1) {
			for (int i7 = 0; i7 < thTable.GetBodyRows()[i6].GetChildren().ambz(); i7 = i7 + 1) {
				if (thTable.GetBodyRows()[i6].GetChildren()[i7].isBackgroundPending) {
					int hasNotFirstGroupColumn = 0;
					if ((thTable.GetBodyRows()[i6].GetMetrics().nyh() != null)) {
						this.GetStyle().nyh(thTable.GetBodyRows()[i6].GetMetrics().nyh());
						float tttt = 0f;
						// The row background width is the row's GetCachedHeight less the preceding
						// columns' yoj values. For example, columns 30 and 40 before position 2
						// give tttt 70.
						if (i7 > 0) {
							for (int i8 = 0; i8 < i7; i8 = i8 + 1) {
								tttt += thTable.GetColumnLayout()[i8].yoj();
							}
						}
						d1.Width = thTable.GetBodyRows()[i6].GetCachedHeight() - tttt;
						var stb = thTable.GetBodyRows()[i6].GetChildren()[i7].GetContent() as DocumentTable;
						if ((stb != null)) {
							// A pending cell past the first column of the nested table narrows the
							// fill to that cell's width. hasNotFirstGroupColumn remembers that, so
							// the later fills keep the narrowed width.
							for (int i8 = 0; i8 < stb.GetBodyRows().Count; i8 = i8 + 1) {
								for (int i9 = 0; i9 < stb.GetBodyRows()[i8].GetChildren().ambz(); i9 = i9 + 1) {
									if (stb.GetBodyRows()[i8].GetChildren()[i9].isBackgroundPending && i9 > 0) {
										d1.Width = stb.GetBodyRows()[i8].GetChildren()[i9].GetWidth();
										hasNotFirstGroupColumn = i9;
									}
								}
							}
						}
						this.DrawBackground(ref canvas, d1);
					}
					// The flag is cleared before descending, so the restarted scan does not
					// repaint this cell.
					thTable.GetBodyRows()[i6].GetChildren()[i7].isBackgroundPending = false;
					if ((thTable.GetBodyRows()[i6].GetChildren()[i7].GetStyle().nyh() != null)) {
						this.GetStyle().nyh(thTable.GetBodyRows()[i6].GetChildren()[i7].GetStyle().nyh());
						if (hasNotFirstGroupColumn == 0) {
						d1.Width = thTable.GetColumnLayout()[i7].yoj();
						}
						this.DrawBackground(ref canvas, d1);
					}
					if (thTable.GetBodyRows()[i6].GetChildren()[i7].GetContent() is DocumentTable) {
						// X moves in by the table's left padding unless the row is pinned or a
						// later column was found.
						if (thTable.GetTableProperties() != null && thTable.GetBodyRows()[i6].IsPinned == false && hasNotFirstGroupColumn==0) {
							d1.X += thTable.GetTableProperties().niy().GetLeft();
						}
						thTable = (thTable.GetBodyRows()[i6].GetChildren()[i7].GetContent() as DocumentTable);
						if ((thTable.GetTableProperties().nyh() != null)) {
							this.GetStyle().nyh(thTable.GetTableProperties().nyh());
							if (hasNotFirstGroupColumn == 0 && i7 < thTable.GetColumnLayout().apij()) {
							d1.Width = thTable.GetColumnLayout()[i7].yoj();
							}
							this.DrawBackground(ref canvas, d1);
						}
						// Setting i6 to -1 and breaking restarts the outer loop at row 0 of the
						// nested table just assigned to thTable.
						i6 = -1;
						break;
					}
				}
			}
		}
		float te2 = imgRect.Height;
		if ((te2 < canvas.GetClipSize().Height)) {
			imgRect.Height -= imgRect.Y - cpad.Y;
		}
		SetStyle(tmpBorder);
	}

	/// <summary>
	/// Returns a shallow copy of source, not of this. The copy shares style, content, row and
	/// parentCell references with source.
	/// </summary>
	internal Cell CloneCell(Cell source) {
		return (Cell)source.MemberwiseClone();
	}

	/// <summary>
	/// Measures the natural width for the content type, then adds padding (left plus top from the
	/// style, or from the table's niy() when the style has none) and nix() once. Other content
	/// types contribute only padding and nix().
	/// </summary>
	private float ComputeWidth() {
		
		float totH = 0f;
		// A string is laid out unbounded, or at ComputeNestedWidth for a nested cell, and twice
		// the left plus right border widths is added. For example, text 50 wide with pens of 1 and
		// 1 gives 54 before padding.
		if (this.GetContent() is string) {
			float useW = float.MaxValue;
			if (this.parentCell != null) {
				useW = this.ComputeNestedWidth();
			}
			var myCanvasString = new ParagraphLayout();
			var rci = myCanvasString.LayoutTextInSize((string)(this.GetContent()), this.ResolveFont(), this.GetParagraphFormat(), new SizeF(useW, float.MaxValue));
			totH += rci.GetSize().Width;
			if (this.GetStyle().GetInputOptions() != null && this.GetStyle().GetInputOptions().GetBackBrush() != null && this.GetStyle().GetInputOptions().GetForeBrush() != null) {
				totH = totH + (this.GetStyle().GetInputOptions().GetBackBrush().DashScale() + this.GetStyle().GetInputOptions().GetForeBrush().DashScale())*2;
			}
		} else if (this.GetContent() is DocumentTable) {
			// A nested table uses its own cached size.
			totH = (this.GetContent() as DocumentTable).GetCachedSize().Width;
		} else if (this.GetContent() is RichTextRenderer) {
			// Without nja(), rich text takes an even share of the row: GetCachedHeight divided by
			// the cell count (ambz). With nja(), it lays out the renderer's plain text unbounded.
			if(!this.GetRow().GetContainer().GetTableProperties().nja()){
				totH = (float)this.GetRow().GetCachedHeight()/this.GetRow().GetChildren().ambz();
			}else{
				var plug = this.GetContent() as RichTextRenderer;
				var rpt = new FormattedRichTextBox();
				rpt.SetStyledText(plug.GetText(),plug.GetFont(),plug.GetFormat());
				var mcbc = new ParagraphLayout();
				var pogrs = mcbc.LayoutTextInSize(rpt.Text, plug.GetFont() ?? this.ResolveFont(), this.GetParagraphFormat(), new SizeF(float.MaxValue, float.MaxValue));
				totH += pogrs.GetSize().Width;
			}
		} else if (this.GetContent() is LabelElement) {
			var useW = float.MaxValue;
			if (this.parentCell != null) {
				useW= this.ComputeNestedWidth();
			}
			var atable = this.GetContent() as LabelElement;
			var prs = atable.Text();
			// An incomplete label is measured by its overflow text, because that is what the next
			// Render draws.
			if(!this.isComplete){
				prs = !string.IsNullOrEmpty(this.overflowText) ? this.overflowText : (string)this.GetContent();
			}
			var tmpCanvas = new ParagraphLayout();
			var po = tmpCanvas.LayoutTextInSize(prs, atable.Encoding() ?? this.ResolveFont(), atable.Layout() ?? this.GetParagraphFormat(), new SizeF(useW, float.MaxValue));
			totH += po.GetSize().Width;
			totH = totH + (this.GetStyle().GetInputOptions().GetBackBrush().DashScale() + this.GetStyle().GetInputOptions().GetForeBrush().DashScale())*2;
		}
		if (this.GetStyle().GetPointerPosition() != null) {
			totH += this.GetStyle().GetPointerPosition().GetLeft() + this.GetStyle().GetPointerPosition().GetTop();
		} else {
			totH = totH + this.GetRow().GetContainer().GetTableProperties().niy().GetLeft() + this.GetRow().GetContainer().GetTableProperties().niy().GetTop();
		}
		totH += this.GetRow().GetContainer().GetTableProperties().nix();
		return totH;
	}

	/// <summary>
	/// Finds the width the content can wrap into, then measures the content's height at that width.
	/// Both padding and nix() are added at the end. A cell with other content gets only padding and
	/// nix().
	/// </summary>
	internal float ComputeHeight() {
		float padt;
		// The available width is the spanned column width less padding; when the cell has its own
		// padding, the left and right border widths are taken off as well.
		float ers = this.ComputeSpannedWidth();
		if ((this.GetStyle().GetPointerPosition() == null)) {
			ers -= this.row.GetContainer().GetTableProperties().niy().GetTop() + this.row.GetContainer().GetTableProperties().niy().GetLeft();
		} else {
			ers -= this.GetStyle().GetPointerPosition().GetTop() + this.GetStyle().GetPointerPosition().GetLeft();
			ers -= this.GetStyle().GetInputOptions().GetBackBrush().DashScale() + this.GetStyle().GetInputOptions().GetForeBrush().DashScale();
		}
		padt = 0f;
		// Rich text is measured by rendering its RTF to a metafile at the width converted to
		// pixels. The metafile height is converted back to points, plus twice the top and bottom
		// border widths. Empty text leaves padt at 0.
		if (this.GetContent() is RichTextRenderer) {
			var maxHWidth = this.GetContent() as RichTextRenderer;
			var z = new FormattedRichTextBox();
			z.SetStyledText(maxHWidth.GetText(),maxHWidth.GetFont(),maxHWidth.GetFormat());	
			z.SelectAll();
			z.SetAlignment(maxHWidth.GetAlignment());
			var inw = ers + (this.GetStyle().GetInputOptions().GetBackBrush().DashScale() + this.GetStyle().GetInputOptions().GetForeBrush().DashScale());
			var zzz = new DpiConverter();
			inw = zzz.Convert(inw,MeasureUnit2.Point, MeasureUnit2.Pixel);
			if (z.Text != string.Empty) {
				var iiit = RtfImageRenderer.RenderToImage(z.Rtf, inw, -1, ImageFormatKind.Metafile);
				padt = zzz.FromBase(iiit.Height, MeasureUnit2.Point);
				iiit.Dispose();
				padt += (this.GetStyle().GetInputOptions().GetLineBrush().DashScale() + this.GetStyle().GetInputOptions().GetGridBrush().DashScale())*2;
			}
			z.Dispose();
		}
		if (this.GetContent() is LabelElement) {
			var atable = this.GetContent() as LabelElement;
			var prss = atable.Text();
			if(!this.isComplete){
				prss = !string.IsNullOrEmpty(this.overflowText) ? this.overflowText : (string)this.GetContent();
			}
			var tmpCanvas1 = new ParagraphLayout();
			var posResult1 = tmpCanvas1.LayoutTextInSize(prss, atable.Encoding() ?? this.ResolveFont(), atable.Layout() ?? this.GetParagraphFormat(), new SizeF(ers, float.MaxValue));
			padt += posResult1.GetSize().Height;
			padt += (this.GetStyle().GetInputOptions().GetLineBrush().DashScale() + this.GetStyle().GetInputOptions().GetGridBrush().DashScale())*2;
		} else if (this.GetContent() is string || this.overflowText != null) {
			var tmpCanvas1 = new ParagraphLayout();
			var sstor = (string)(this.GetContent());
			if(!this.isComplete){
				sstor = !string.IsNullOrEmpty(this.overflowText) ? this.overflowText : (string)this.GetContent();
			}
			var posResult1 = tmpCanvas1.LayoutTextInSize(sstor, this.ResolveFont(), this.GetParagraphFormat(), new SizeF(ers, float.MaxValue));
			padt += posResult1.GetSize().Height;
			padt += (this.GetStyle().GetInputOptions().GetLineBrush().DashScale() + this.GetStyle().GetInputOptions().GetGridBrush().DashScale())*2;
		} else if (this.GetContent() is DocumentTable) {
			padt = (this.GetContent() as DocumentTable).GetCachedSize().Height;
		} else if (this.content is ImageSource2) {
			var discret2 = new DpiConverter();
			var fee = this.content as ImageSource2;
			padt = discret2.FromBase(fee.GetPixelHeight(), MeasureUnit2.Point);
		}
		if ((this.GetStyle().GetPointerPosition() == null)) {
			padt +=  this.GetRow().GetContainer().GetTableProperties().niy().GetRight() +  this.GetRow().GetContainer().GetTableProperties().niy().GetBottom();
		} else {
			padt += (this.GetStyle().GetPointerPosition().GetRight() + this.GetStyle().GetPointerPosition().GetBottom());
		}
		padt += this.GetRow().GetContainer().GetTableProperties().nix();
		return padt;
	}

	/// <summary>
	/// First applies the table's nix() inset: X and Y move by it, and width and height each shrink
	/// by it once. Then it sets the width across spanned columns and the height across spanned
	/// rows. Cells with no span and no hidden row only get the inset.
	/// </summary>
	private RectangleF ApplySpans(RectangleF em, PageCanvas canvas) {	
		float pad = this.GetRow().GetContainer().GetTableProperties().nix();
		if (pad > 0f) {
			em = new RectangleF(em.X + pad, em.Y + pad, em.Width - pad, em.Height - pad);
		}
		int ti1 = this.GetRow().GetChildren().amca(this);
		// Beyond a real column span, a merged leader (position order + 1 in a row with order above
		// 0) counts the run of merged siblings after it as its span.
		if (this.GetColSpan() > 1 || (this.GetRow().GetOrder() > 0 && ti1 == (this.GetRow().GetOrder() + 1) && this.isMerged)) {
			var maxColSpanned = this.GetColSpan();
			if (maxColSpanned == 1) {
				if (this.isMerged) {
					for (int j = ti1 + 1; j < this.GetRow().GetContainer().GetColumnLayout().apij(); j++) {
						if (!this.GetRow().GetChildren()[j].isMerged) {
							break;
						} else {
							maxColSpanned += 1;
						}
					}
				}
			}
			
			// Column widths (yoj) are summed over the span. Under nja() the sum stops before
			// passing the smaller of the table width and the clip width; em.X is added to the test
			// only when the table is wider than the clip. For example, columns 50, 60 and 70 with
			// a limit of 120 stop at 110, then nix() is subtracted.
			float widColSpanned = 0f;
			for (int colNr = ti1; colNr <ti1 + maxColSpanned; colNr++) {
				if(this.GetRow().GetContainer().GetTableProperties().nja()){
					var ti11 = Math.Min(this.GetRow().GetContainer().GetCachedSize().Width,canvas.GetClipSize().Width) ;
					var resss1 = (this.GetRow().GetContainer().GetCachedSize().Width > canvas.GetClipSize().Width? em.X + widColSpanned + this.GetRow().GetContainer().GetColumnLayout()[colNr].yoj() : widColSpanned + this.GetRow().GetContainer().GetColumnLayout()[colNr].yoj());
					if(resss1 > ti11){
						break;
					}
				}
				widColSpanned += this.GetRow().GetContainer().GetColumnLayout()[colNr].yoj();
			}
			widColSpanned -= this.GetRow().GetContainer().GetTableProperties().nix();
			em.Width = widColSpanned;
		}
		int ti = this.GetRow().GetChildren().amca(this);
		bool isHeaderfooterTemplate = false;
		// Runs for a real row span, or when the row is hidden, which SetRowSpan causes.
		if (this.GetRowSpan() > 1 || this.GetRow().GetHidden()) {
			var rch = this.GetRowSpan();
			int its = this.GetRow().GetContainer().GetBodyRows().IndexOf(this.GetRow());
			// A row missing from the body rows is looked up among the header rows. Finding it
			// there switches the summing to header rows.
			if (its == -1) {
				its = this.GetRow().GetContainer().GetHeaderRows().rbd(this.GetRow());
				if(its != -1){
					isHeaderfooterTemplate = true;	
				}
			}
			// A merged cell with span 1 extends its span over the consecutive merged cells in the
			// same column of the rows below.
			if (rch == 1 && this.isMerged) {
				for (int j = its + 1; j <  this.GetRow().GetContainer().GetBodyRows().Count; j++) {
					if ((isHeaderfooterTemplate ? this.GetRow().GetContainer().GetHeaderRows()[j].GetChildren()[ti].isMerged : 
					     this.GetRow().GetContainer().GetBodyRows()[j].GetChildren()[ti].isMerged)) {
						rch += 1;
					} else {
						break;
					}
				}
			}
			// The rows' GetCachedWidth values are summed as the vertical extent of the span.
			float lk1 = 0f;
			float resultadd = 0f;
			if(isHeaderfooterTemplate){
				for (int rowNr1 = its; rowNr1 < its + rch; rowNr1++) {
					lk1 += this.GetRow().GetContainer().GetHeaderRows()[rowNr1].GetCachedWidth();
				}
				lk1 -= this.GetRow().GetContainer().GetTableProperties().nix();
				em.Height = lk1;
			}else{
				for (int rowNr1 = its; rowNr1 < its + rch; rowNr1++) {
					// HasCachedWidth is cleared on unflagged rows before reading, so
					// GetCachedWidth is fresh. It is set back to true afterwards.
					if(!this.GetRow().GetContainer().GetBodyRows()[rowNr1].IsFlagged){
						this.GetRow().GetContainer().GetBodyRows()[rowNr1].HasCachedWidth = false;
					}
					lk1 += isHeaderfooterTemplate ? this.GetRow().GetContainer().GetHeaderRows()[rowNr1].GetCachedWidth() : this.GetRow().GetContainer().GetBodyRows()[rowNr1].GetCachedWidth();
					var v43 = this.GetRow().GetContainer().GetBodyRows()[rowNr1];
					var bxv22 = this.GetRow().GetContainer().GetBodyRows().IndexOf(v43);
					
					// For each cell in the spanned rows that has its own row span, any height
					// beyond its rows' total is stored as extraHeight on its cell in the last row
					// it covers. A previous amount is stacked on when the new deficit is larger.
					if (this.GetRowSpan() > 1) {
						foreach ( Cell v42 in v43.GetChildren()) {
							if (v42.GetRowSpan() > 1) {
								float fgt = 0f;
								for (int i = rowNr1; i < rowNr1 + v42.GetRowSpan(); i++) {
									if(!this.GetRow().GetContainer().GetBodyRows()[i].IsFlagged){
										this.GetRow().GetContainer().GetBodyRows()[i].HasCachedWidth = false;
									}
									fgt += this.GetRow().GetContainer().GetBodyRows()[i].GetCachedWidth();
									if(!this.GetRow().GetContainer().GetBodyRows()[i].IsFlagged){
										this.GetRow().GetContainer().GetBodyRows()[i].HasCachedWidth = true;
									}
								}
								if (v42.GetHeight() > fgt && resultadd < v42.GetHeight() - fgt) {
									resultadd = v42.GetHeight() - fgt;
									if(lastExtraHeight != 0f && resultadd > lastExtraHeight){
										resultadd +=  lastExtraHeight;
									}
									var ind2 = v43.GetChildren().amca(v42);
									this.GetRow().GetContainer().GetBodyRows()[bxv22 + v42.GetRowSpan() - 1].GetChildren()[ind2].extraHeight = resultadd;
									lastExtraHeight = this.GetRow().GetContainer().GetBodyRows()[bxv22 + v42.GetRowSpan() - 1].GetChildren()[ind2].extraHeight;
								}
							}
						}
					}
					if(!this.GetRow().GetContainer().GetBodyRows()[rowNr1].IsFlagged){
						this.GetRow().GetContainer().GetBodyRows()[rowNr1].HasCachedWidth = true;
					}
				}
				var tz = this.GetRow().GetChildren().amca(this);
				lk1 -= this.GetRow().GetContainer().GetTableProperties().nix();
				// If this cell is taller than its rows and the last spanned row has no cached
				// value, the excess goes to extraHeight in that row. The rectangle then grows to
				// the full cell height.
				if (this.GetRow().GetChildren()[tz].GetHeight() > lk1 && !this.GetRow().GetContainer().GetBodyRows()[its + rch - 1].HasCachedWidth) {
					this.GetRow().GetContainer().GetBodyRows()[its + rch - 1].GetChildren()[tz].extraHeight = this.GetRow().GetChildren()[tz].GetHeight() - lk1;
					lk1 = this.GetRow().GetChildren()[tz].GetHeight();
					em.Height = lk1;
				} else {
					em.Height = lk1;
				}
				if(!this.GetRow().GetAutoSized()){
					em.Height = lk1;
				}
			}
		}
		return em;
	}

	/// <summary>
	/// Insets the rectangle by padding: from the cell style when it has one, otherwise from the
	/// table's niy(). For a nested table it also aligns the table by the paragraph format's source
	/// alignment. For example, 200 available, table 120 and left padding 5 under Center: X moves by
	/// 5 + 40. Right alignment also narrows the width to the table's.
	/// </summary>
	private RectangleF ApplyPadding(RectangleF bgnd) {
		if (this.GetContent() is DocumentTable) {
			var mcbc2 = (this.GetContent() as DocumentTable).GetCachedSize();
			if ((this.GetStyle().GetPointerPosition() == null)) {
				bgnd.Width -= this.row.GetContainer().GetTableProperties().niy().GetTop() + this.row.GetContainer().GetTableProperties().niy().GetLeft();
				bgnd.Height -= this.row.GetContainer().GetTableProperties().niy().GetBottom() + this.row.GetContainer().GetTableProperties().niy().GetRight();
				if ((this.GetParagraphFormat().GetSource() == TextAlignment.Center)) {
					bgnd.X = bgnd.X + this.row.GetContainer().GetTableProperties().niy().GetLeft() + ((bgnd.Width - mcbc2.Width)/2);
					bgnd.Y = bgnd.Y + this.row.GetContainer().GetTableProperties().niy().GetRight() + ((bgnd.Height - mcbc2.Height)/2);
				} else if ((this.GetParagraphFormat().GetSource() == TextAlignment.Left)) {
					bgnd.X = bgnd.X + this.row.GetContainer().GetTableProperties().niy().GetLeft();
					bgnd.Y = bgnd.Y + this.row.GetContainer().GetTableProperties().niy().GetRight();
				} else if ((this.GetParagraphFormat().GetSource() == TextAlignment.Right)) {
					bgnd.X = bgnd.X + this.row.GetContainer().GetTableProperties().niy().GetLeft() + (bgnd.Width - mcbc2.Width);
					bgnd.Y = bgnd.Y + this.row.GetContainer().GetTableProperties().niy().GetRight();
					bgnd.Width = mcbc2.Width;
				}
			} else {
				bgnd.Width -= this.GetStyle().GetPointerPosition().GetTop() + this.GetStyle().GetPointerPosition().GetLeft();
				bgnd.Height -= this.GetStyle().GetPointerPosition().GetBottom() + this.GetStyle().GetPointerPosition().GetRight();
				if ((this.GetParagraphFormat().GetSource() == TextAlignment.Center)) {
					bgnd.X = bgnd.X + this.GetStyle().GetPointerPosition().GetLeft() + ((bgnd.Width - mcbc2.Width)/2);
					bgnd.Y = bgnd.Y + this.GetStyle().GetPointerPosition().GetRight() + ((bgnd.Height - mcbc2.Height)/2);
				} else if ((this.GetParagraphFormat().GetSource() == TextAlignment.Left)) {
					bgnd.X = bgnd.X + this.GetStyle().GetPointerPosition().GetLeft();
					bgnd.Y = bgnd.Y + this.GetStyle().GetPointerPosition().GetRight();
				} else if ((this.GetParagraphFormat().GetSource() == TextAlignment.Right)) {
					bgnd.X = bgnd.X + this.GetStyle().GetPointerPosition().GetLeft() + (bgnd.Width - mcbc2.Width);
					bgnd.Y = bgnd.Y + this.GetStyle().GetPointerPosition().GetRight();
					bgnd.Width = mcbc2.Width;
				}
			}
		} else if ((this.GetStyle().GetPointerPosition() == null)) {
			bgnd.X += this.row.GetContainer().GetTableProperties().niy().GetLeft();
			bgnd.Y += this.row.GetContainer().GetTableProperties().niy().GetRight();
			bgnd.Width -= this.row.GetContainer().GetTableProperties().niy().GetTop() + this.row.GetContainer().GetTableProperties().niy().GetLeft();
			bgnd.Height -= this.row.GetContainer().GetTableProperties().niy().GetBottom() + this.row.GetContainer().GetTableProperties().niy().GetRight();
			// For rich text in a weighted row, the row weight grows by the bottom plus right
			// padding so the inset is kept in the row height.
			if ((this.GetRow().GetWeight() > 0f && this.GetContent() is RichTextRenderer)) {
				var gd = this.GetRow();
				gd.SetWeight(gd.GetWeight() + (this.row.GetContainer().GetTableProperties().niy().GetBottom() + this.row.GetContainer().GetTableProperties().niy().GetRight()));
			}
		} else {
			bgnd.X += this.GetStyle().GetPointerPosition().GetLeft();
			bgnd.Y += this.GetStyle().GetPointerPosition().GetRight();
			bgnd.Width -= this.GetStyle().GetPointerPosition().GetTop() + this.GetStyle().GetPointerPosition().GetLeft();
			bgnd.Height -= this.GetStyle().GetPointerPosition().GetBottom() + this.GetStyle().GetPointerPosition().GetRight();
			if ((this.GetRow().GetWeight() > 0f && this.GetContent() is RichTextRenderer)) {
				var gd1 = this.GetRow();
				gd1.SetWeight(gd1.GetWeight() + (this.GetStyle().GetPointerPosition().GetBottom() + this.GetStyle().GetPointerPosition().GetRight()));
			}
		}
		return bgnd;
	}
	
	/// <summary>
	/// Inside mode moves the rectangle in by the left and top pen widths and shrinks it by the
	/// right and bottom ones. Equal pens are stroked as one rectangle; otherwise four separate
	/// lines are drawn. Tagging is suppressed for the whole call.
	/// </summary>
	internal void DrawBorders(ref PageCanvas pdfPage, RectangleF rct) {
		if (this.GetRow().GetContainer().GetTableProperties().niz() == BlendMode2.Inside) {
			rct.X += this.GetStyle().GetInputOptions().GetBackBrush().DashScale();
			rct.Y += this.GetStyle().GetInputOptions().GetLineBrush().DashScale();
			rct.Width -= this.GetStyle().GetInputOptions().GetForeBrush().DashScale();
			rct.Height -= this.GetStyle().GetInputOptions().GetGridBrush().DashScale();
		}
		pdfPage.SetTaggingSuppressed(true);
		
		if (this.GetStyle().GetInputOptions().AreBrushesEqual()) {
			this.BeginPenState(ref pdfPage, this.style.GetInputOptions().GetBackBrush());
			pdfPage.StrokeRectangle(this.style.GetInputOptions().GetBackBrush(), rct);
			pdfPage.PopState();
			return;
		}
		// The left edge runs bottom to top with BackBrush. A read-only pen is swapped for a new
		// Pen2 of the same colour and width before changing its cap. Solid pens get square start
		// caps.
		PointF pt0 = new PointF(rct.X, rct.Y + rct.Height);
		PointF pt3 = rct.Location;
		var hpl = this.style.GetInputOptions().GetBackBrush();
		if (hpl.IsReadOnly()) {
			hpl = new Pen2(this.style.GetInputOptions().GetBackBrush().Color(), this.style.GetInputOptions().GetBackBrush().DashScale());
		}
		if (this.style.GetInputOptions().GetBackBrush().DashStyle() == yd.Solid) {
			hpl.StartCap(LineCapKind.Square);
		}
		this.BeginPenState(ref pdfPage, hpl);
		pdfPage.DrawLine(hpl, pt0, pt3);
		pdfPage.PopState();
		// The right edge uses ForeBrush and is pulled inside the clip by half the pen width. For
		// example, clip width 500, pen 2 and right edge 505 give x = 499.
		pt0 = new PointF(rct.X + rct.Width, rct.Y);
		pt3 = new PointF(rct.X + rct.Width, rct.Y + rct.Height);
		hpl = this.style.GetInputOptions().GetForeBrush();
		if (rct.X + rct.Width > pdfPage.GetClipSize().Width - hpl.DashScale()/2) {
			pt0 = new PointF(pdfPage.GetClipSize().Width - hpl.DashScale()/2, rct.Y);
			pt3 = new PointF(pdfPage.GetClipSize().Width - hpl.DashScale()/2, rct.Y + rct.Height);
		}
		if (hpl.IsReadOnly()) {
			hpl = new Pen2(this.style.GetInputOptions().GetForeBrush().Color(), this.style.GetInputOptions().GetForeBrush().DashScale());
		}
		if (this.style.GetInputOptions().GetForeBrush().DashStyle() == yd.Solid) {
			hpl.StartCap(LineCapKind.Square);
		}
		this.BeginPenState(ref pdfPage, hpl);
		pdfPage.DrawLine(hpl, pt0, pt3);
		pdfPage.PopState();
		// The top edge uses LineBrush and is never clamped.
		pt0 = rct.Location;
		pt3 = new PointF(rct.X + rct.Width, rct.Y);
		hpl = this.style.GetInputOptions().GetLineBrush();
		if (hpl.IsReadOnly()) {
			hpl = new Pen2(this.style.GetInputOptions().GetLineBrush().Color(), this.style.GetInputOptions().GetLineBrush().DashScale());
		}
		if (this.style.GetInputOptions().GetLineBrush().DashStyle() == yd.Solid) {
			hpl.StartCap(LineCapKind.Square);
		}
		this.BeginPenState(ref pdfPage, hpl);
		pdfPage.DrawLine(hpl, pt0, pt3);
		pdfPage.PopState();
		// The bottom edge uses GridBrush and is clamped to the clip height the same way the right
		// edge is clamped to its width.
		pt0 = new PointF(rct.X + rct.Width, rct.Y + rct.Height);
		pt3 = new PointF(rct.X, rct.Y + rct.Height);
		hpl = this.style.GetInputOptions().GetGridBrush();
		if (rct.Y + rct.Height > pdfPage.GetClipSize().Height - hpl.DashScale()/2) {
			pt0 = new PointF(rct.X + rct.Width, pdfPage.GetClipSize().Height - hpl.DashScale()/2);
			pt3 = new PointF(rct.X, pdfPage.GetClipSize().Height - hpl.DashScale()/2);
		}
		if (hpl.IsReadOnly()) {
			hpl = new Pen2(this.style.GetInputOptions().GetGridBrush().Color(), this.style.GetInputOptions().GetGridBrush().DashScale());
		}
		if (this.style.GetInputOptions().GetGridBrush().DashStyle() == yd.Solid) {
			hpl.StartCap(LineCapKind.Square);
		}
		this.BeginPenState(ref pdfPage, hpl);
		pdfPage.DrawLine(hpl, pt0, pt3);
		pdfPage.PopState();
		pdfPage.SetTaggingSuppressed(false);
	}

	/// <summary>
	/// Turns the pen colour's aivr() value over 255 into an opacity and writes it after pushing a
	/// state. Each caller must PopState once its line is drawn.
	/// </summary>
	private void BeginPenState(ref PageCanvas pdfPage, Pen2 pen) {
		float opacity = pen.Color().aivr() / 255f;
		pdfPage.PushState();
		pdfPage.WriteFontSize(opacity);
	}

	/// <summary>
	/// Returns the child after this cell's position in the row; the row must already contain this
	/// cell, as for every amca lookup.
	/// </summary>
	private Cell FindNextCell() {
		int thisIndx = row.GetChildren().amca(this);
		if (thisIndx + 1 < row.GetChildren().ambz()) {
			return row.GetChildren()[thisIndx + 1];
		} else {
			return null;
		}

	}

	/// <summary>
	/// Fills the resolved background brush, if there is one, then draws the style's GetTarget image
	/// in the padded rectangle according to imageMode. Tagging is off for the fill, turned back on
	/// before the image, and off again on return.
	/// </summary>
	internal void DrawBackground(ref PageCanvas pdfPage, RectangleF img) {
		var bgAgu = this.ResolveBackground();
		pdfPage.SetTaggingSuppressed(true);
		if ((bgAgu != null)) {
			pdfPage.PushState();
			pdfPage.FillRectangle(bgAgu, img);
			pdfPage.PopState();
		}
		if ((this.GetStyle().GetTarget() != null)) {
			if (this.GetStyle().GetPointerPosition() != null && this.GetStyle().GetPointerPosition() != new Bounds()) {
				var eae = this.GetStyle().GetPointerPosition();
				img = new RectangleF(img.X + eae.GetLeft(), img.Y + eae.GetRight(), img.Width - (eae.GetLeft() + eae.GetTop()), img.Height - (eae.GetRight() + eae.GetBottom()));
			} else if (this.GetRow().GetContainer().GetTableProperties().niy() != null && this.GetRow().GetContainer().GetTableProperties().niy() != new Bounds()) {
				var aeeafb = this.GetRow().GetContainer().GetTableProperties().niy();
				img = new RectangleF(img.X + aeeafb.GetLeft(), img.Y + aeeafb.GetRight(), img.Width - (aeeafb.GetLeft() + aeeafb.GetTop()), img.Height - (aeeafb.GetRight() + aeeafb.GetBottom()));
			}
			pdfPage.SetTaggingSuppressed(false);
			var pim = (this.GetStyle().GetTarget());
			if ((this.imageMode == duq.Stretch)) {
				pdfPage.DrawImageRect(this.GetStyle().GetTarget(), img);
			} else if ((this.imageMode == duq.Center)) {
				pdfPage.DrawImageCore(pim, img.X + (img.Width/4), (img.Y + (img.Height/4)), (img.Width/2), (img.Height/2));
			} else if ((this.imageMode == duq.Auto)) {
				if ((pim.GetPhysicalSize().Height > pim.GetPhysicalSize().Width)) {
					pdfPage.DrawImageCore(pim, (img.X + (img.Width/4)), img.Y, (img.Width/2), img.Height);
				} else {
					pdfPage.DrawImageCore(pim, img.X, (img.Y + (img.Height/4)), img.Width, (img.Height/2));
				}
			} else if ((this.imageMode == duq.Tile)) {
				var ltSd = img.X;
				var ttSd = img.Y;
				var r1 = 0;
				var b1 = 0;
				var il2 = ltSd;
				var it = ttSd;
				var g = new DpiConverter();
				while ((it < img.Bottom)) {
					il2 = ltSd;
					while ((il2 < img.Right)) {
						if ((il2 + pim.GetPhysicalSize().Width > img.Right)) {
							if ((it + pim.GetPhysicalSize().Height > img.Bottom)) {
								r1 = (int)(g.ToBase((img.Right - il2), MeasureUnit2.Point));
								b1 = (int)(g.ToBase((img.Bottom - it), MeasureUnit2.Point));
								var rectCropArea = new System.Drawing.Rectangle(0, 0, r1, b1);
								var imgTmp = new Bitmap(pim.GetNativeImage(), new Size(pim.GetPixelWidth(), pim.GetPixelHeight()));
								var croppedImageTmp = imgTmp.Clone(rectCropArea, imgTmp.PixelFormat);
								var ms2 = new MemoryStream();
								if (Image.IsAlphaPixelFormat(pim.GetNativeImage().PixelFormat) == true || (pim.GetNativeImage() as System.Drawing.Imaging.Metafile != null)) {
									croppedImageTmp.Save(ms2, ImageFormat.Png);
								} else {
									croppedImageTmp.Save(ms2, ImageFormat.Jpeg);
								}
								var imgDstPdf2 = new FrameImage(ms2);
								pdfPage.DrawImageAt(imgDstPdf2, il2, it);

								ms2.Dispose();
								imgTmp.Dispose();
								croppedImageTmp.Dispose();
								imgDstPdf2.Dispose();
							} else {
								r1 = (int)(g.ToBase((img.Right - il2), MeasureUnit2.Point));
								var zzzz = new System.Drawing.Rectangle(0, 0, r1, pim.GetPixelHeight());
								var imgTmp = new Bitmap(pim.GetNativeImage(), new Size(pim.GetPixelWidth(), pim.GetPixelHeight()));
								var croppedImageTmp = imgTmp.Clone(zzzz, imgTmp.PixelFormat);
								var ms2 = new MemoryStream();
								if (Image.IsAlphaPixelFormat(pim.GetNativeImage().PixelFormat) == true || (pim.GetNativeImage() as System.Drawing.Imaging.Metafile != null)) {
									croppedImageTmp.Save(ms2, ImageFormat.Png);
								} else {
									croppedImageTmp.Save(ms2, ImageFormat.Jpeg);
								}
								var imgDstPdf2 = new FrameImage(ms2);
								pdfPage.DrawImageAt(imgDstPdf2, il2, it);
								ms2.Dispose();
								imgTmp.Dispose();
								croppedImageTmp.Dispose();
								imgDstPdf2.Dispose();
							}
						} else {
							if ((it + pim.GetPhysicalSize().Height > img.Bottom)) {
								b1 = (int)(g.ToBase((img.Bottom - it), MeasureUnit2.Point));
								var z2 = new System.Drawing.Rectangle(0, 0, pim.GetPixelWidth(), b1);
								var imgTmp = new Bitmap(pim.GetNativeImage(), new Size(pim.GetPixelWidth(), pim.GetPixelHeight()));
								var croppedImageTmp = imgTmp.Clone(z2, imgTmp.PixelFormat);
								var ms2 = new MemoryStream();
								if (Image.IsAlphaPixelFormat(pim.GetNativeImage().PixelFormat) == true || (pim.GetNativeImage() as System.Drawing.Imaging.Metafile != null)) {
									croppedImageTmp.Save(ms2, ImageFormat.Png);
								} else {
									croppedImageTmp.Save(ms2, ImageFormat.Jpeg);
								}
								var imgDstPdf2 = new FrameImage(ms2);
								pdfPage.DrawImageAt(imgDstPdf2, il2, it);
								ms2.Dispose();
								imgTmp.Dispose();
								croppedImageTmp.Dispose();
								imgDstPdf2.Dispose();
							} else {
								// A tile that fits entirely is drawn unmodified at the current
								// position.
								pdfPage.DrawImage(pim, new PointF(il2, it));
							}
						}
						il2 += pim.GetPhysicalSize().Width;
					}
					it += pim.GetPhysicalSize().Height;
				}
			}
		}
		pdfPage.SetTaggingSuppressed(false);
	}
	
	/// <summary>
	/// The style's mouse state, when set, overrides the cell's own paragraph format.
	/// </summary>
	private Paragraph2 ResolveParagraphFormat() {
		return this.GetStyle().GetMouseState() == null ? this.GetParagraphFormat() : this.GetStyle().GetMouseState();
	}

	/// <summary>
	/// The font falls back in order from the cell style to the row metrics, then the table
	/// properties, then the document default, so it is never null.
	/// </summary>
	private MeasuredText ResolveFont() {
		return this.GetStyle().nyk() == null ? (this.GetRow().GetMetrics().nyk() == null ? this.GetRow().GetContainer().GetTableProperties().nyk() ?? PdfDocument2.GetDefaultFont() : this.GetRow().GetMetrics().nyk()) : this.GetStyle().nyk();
	}

	/// <summary>
	/// The text brush uses the same fallback chain and ends at black.
	/// </summary>
	private CloneableNode ResolveTextBrush() {
		return this.GetStyle().nyi() == null ? (this.GetRow().GetMetrics().nyi() == null ? this.GetRow().GetContainer().GetTableProperties().nyi() ?? ColorBrushCache.GetBlack() : this.GetRow().GetMetrics().nyi()) : this.GetStyle().nyi();
	}

	/// <summary>
	/// Unlike font and brush, the pen has no final default, so it can be null.
	/// </summary>
	private Pen2 ResolvePen() {
		return this.GetStyle().nyj() == null ? (this.GetRow().GetMetrics().nyj() == null ? this.GetRow().GetContainer().GetTableProperties().nyj() : this.GetRow().GetMetrics().nyj()) : this.GetStyle().nyj();
	}

	/// <summary>
	/// The background can also be null, in which case DrawBackground skips the fill.
	/// </summary>
	private CloneableNode ResolveBackground() {
		return this.GetStyle().nyh() == null ? (this.GetRow().GetMetrics().nyh() == null ? this.GetRow().GetContainer().GetTableProperties().nyh() : this.GetRow().GetMetrics().nyh()) : this.GetStyle().nyh();
	}

	/// <summary>
	/// Sums the yoj widths of the columns this cell spans, starting at its own position. For
	/// example, position 1 with span 2 over columns 20, 30 and 40 gives 70.
	/// </summary>
	private float ComputeSpannedWidth() {
		float rs;
		int tah = this.GetRow().GetChildren().amca(this);
		int cs1 = this.GetColSpan();
		rs = 0f;
		for (int i101 = 0; i101 < cs1; i101 = i101 + 1) {
			rs += this.GetRow().GetContainer().GetColumnLayout()[tah + i101].yoj();
		}
		// In an auto-width nested table whose row is taller than the parent's row, the width is
		// replaced by the widths of the columns the parent cell spans, split evenly over this row's
		// cells. For example, 90 and 60 over three cells gives 50.
		if ((this.parentCell != null && this.parentCell.GetRow().GetCachedHeight() > 0f && this.GetRow().GetContainer().GetAutoWidth() && this.parentCell != null && this.GetRow().GetCachedHeight() > this.parentCell.GetRow().GetCachedHeight())) {
			rs = 0f;
			for (int i101 = 0; i101 < this.parentCell.GetColSpan(); i101 = i101 + 1) {
				rs += this.parentCell.GetRow().GetContainer().GetColumnLayout()[this.parentCell.GetRow().GetChildren().amca(this.parentCell) + i101].yoj();
			}
			rs /= this.GetRow().GetChildren().ambz();
		}
		return rs;
	}
	
	/// <summary>
	/// Splits the parent cell's spanned width evenly over the nested table's columns (apij). A
	/// result of zero or below becomes float.MaxValue, which means unbounded layout.
	/// </summary>
	private float ComputeNestedWidth() {
		float rss = float.MaxValue;
		rss= this.parentCell.ComputeSpannedWidth();
		rss /= this.GetRow().GetContainer().GetColumnLayout().apij();
		if(rss <= 0f){
			rss = float.MaxValue;
		}
		return rss;
	}		
}
