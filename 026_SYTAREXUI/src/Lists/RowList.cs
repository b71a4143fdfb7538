/*
 * A row of button-like items wraps onto further lines when the control is too narrow, and each
 * item's Checked flag holds the single or multiple selection. LayoutItems computes every item's
 * region, the line count and the preferred height, and it runs again after resizes, additions and
 * changes to selection or display options. The mouse handlers keep the last pointer position and
 * the pressed flag, which drive hit-testing in OnMouseClick and hover styling in OnPaint. When the
 * control is ReadOnly, or HideInactiveOptions is set and the pointer is outside, painting shows
 * only the selected item; otherwise it draws every item, coloured by GetColorFromStyle.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;
using System.Windows.Forms;
using SYTAREX.Services;
using SYTAREX.UI.Extensions;

namespace SYTAREX.UI.Lists
{
	public class RowList : Control
	{
		bool _hideInactiveOptions;
		bool _isMouseDown;
		bool _showBorder;

		
		/// <summary>
		/// Bottom edge of the lowest line from the last LayoutItems pass; with ButtonHeight 22 and
		/// LinePadding 2, two lines give 24 + 22 = 46.
		/// </summary>
		int _preferedHeight;
		public event SimpleEventHandler Changed;

		public int ButtonPadding { get; set; } = 6;

		public int LinePadding { get; set; } = 2;
		GDIList _items = new GDIList();
		/// <summary>
		/// Last pointer position; Point.Empty is treated as "pointer outside", which lets the
		/// hide-inactive mode collapse to the selected item.
		/// </summary>
		Point _ptMouse = Point.Empty;

		bool _showSelectedFirst = true;


		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Color ColorHilight { get; set; } = Color.FromArgb(255, 185, 40);

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Color ColorNormal { get; set; } = StandardColors.ListItemFillNormal2;

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Color ColorSelected { get; set; } = Color.FromArgb(255, 220, 80);

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public int ButtonHeight { get; set; } = 22;

		/// <summary>
		/// Number of wrapped lines found by the last LayoutItems pass.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public int Lines { get; private set; } = 1;

		/// <summary>
		/// Values below 1 make LayoutItems measure each item's text; an item's own FixedWidth above
		/// 0 takes precedence over this value.
		/// </summary>
		public int FixedWidth { get; set; } = -1;

		public RowList()
		{
			SetStyle(
				ControlStyles.ResizeRedraw |
				ControlStyles.SupportsTransparentBackColor |
				ControlStyles.AllPaintingInWmPaint |
				ControlStyles.OptimizedDoubleBuffer, true);
		}

		public string Suffix { get; set; } = string.Empty;

		protected override void Dispose(bool disposing)
		{
			try
			{
				base.Dispose(disposing);
			}
			catch
			{ }
		}

		public int GetPreferredHeight()
		{
			return _preferedHeight < ButtonHeight ? ButtonHeight : _preferedHeight;
		}

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public RowListItem SelectedItem
		{
			// Returns the first checked item in list order, which in multi-select is just one of
			// possibly several.
			get
			{
				foreach (RowListItem item in _items)
					if (item.Checked)
						return item;
				return null;
			}
			// Clears every check before setting the new one, then lays out again, because the
			// selected item may be moved to the front.
			set
			{
				ClearSelection();
				if (value != null)
					value.Checked = true;

				LayoutItems();
			}
		}

		/// <summary>
		/// Only unchecks the items; neither layout nor repaint follows.
		/// </summary>
		public void ClearSelection()
		{
			foreach (RowListItem item in _items)
				item.Checked = false;
		}

		public CaptionAlignments Alignment { get; set; }

		public bool AllowEmptySelection { get; set; }

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public int Count => _items.Count;

		public bool HideInactiveOptions
		{
			get { return _hideInactiveOptions; }
			set
			{
				_hideInactiveOptions = value;
				LayoutItems();
			}
		}

		public bool ReadOnly { get; set; }

		public bool ShowBorder
		{
			get => _showBorder;
			set
			{
				_showBorder = value;
				Invalidate();
			}
		}

		public bool ShowSelectedFirst
		{
			get => _showSelectedFirst;
			set
			{
				_showSelectedFirst = value;
				LayoutItems();
			}
		}

		/// <summary>
		/// Moving the selected item to the front applies only in single selection.
		/// </summary>
		bool DoSelectedFirst => _showSelectedFirst && !MultiSelect;

		public bool MultiSelect { get; set; }

		RowListItem ItemAtPoint(Point pt)
		{
			return _items.ItemAtPoint(pt) as RowListItem;
		}

		/// <summary>
		/// Hit-testing uses the last MouseMove position, not e.Location. With AllowEmptySelection
		/// (single selection only) the selection is cleared first, so a click outside every item leaves nothing selected.
		/// </summary>
		protected override void OnMouseClick(MouseEventArgs e)
		{
			base.OnMouseClick(e);
			if (ReadOnly)
				return;

			if (AllowEmptySelection && !MultiSelect)
				SelectedItem = null;

			var item = ItemAtPoint(_ptMouse);
			if (item != null)
			{
				// Toggling only repaints, while single selection goes through SelectedItem, which
				// also lays out again; Changed is raised only when an item was hit.
				if (MultiSelect)
				{
					item.Checked = !item.Checked;
					Invalidate();
				}
				else
					SelectedItem = item;

				Changed?.Invoke(this);
			}
		}

		protected override void OnMouseDown(MouseEventArgs e)
		{
			base.OnMouseDown(e);

			if (ReadOnly)
				return;

			_isMouseDown = true;
			Invalidate();
		}

		protected override void OnMouseLeave(EventArgs e)
		{
			base.OnMouseLeave(e);
			_ptMouse = Point.Empty;
			Invalidate();
		}

		protected override void OnMouseMove(MouseEventArgs e)
		{
			base.OnMouseMove(e);
			if (ReadOnly)
				return;

			// Not updated while read-only, so hover highlighting and hit-testing do not follow the
			// pointer.
			_ptMouse = e.Location;
			Invalidate();
		}

		protected override void OnMouseUp(MouseEventArgs e)
		{
			base.OnMouseUp(e);
			if (ReadOnly)
				return;

			_isMouseDown = false;
			Invalidate();
		}

		protected override void OnResize(EventArgs e)
		{
			base.OnResize(e);
			LayoutItems();
		}

		/// <summary>
		/// Requires a window handle, because it measures text with a Graphics created from Handle.
		/// </summary>
		public void LayoutItems()
		{
			int x = 0;
			int y = 0;
			using Graphics g = Graphics.FromHwnd(Handle);
			Lines = 1;
			// The selected item is placed at the start of the first line, indented by 6 px in
			// hide-inactive mode, and the loop below then skips it.
			if (SelectedItem != null)
				if (DoSelectedFirst || _hideInactiveOptions)
				{
					if (_hideInactiveOptions)
						x += 6;
					SelectedItem.X = x;
					SelectedItem.Y = y;
					x += SelectedItem.Width + ButtonPadding;
				}

			foreach (RowListItem item in _items)
			{
				// Every item is laid out except the selected item when it has already been placed
				// first.
				if (!DoSelectedFirst && !_hideInactiveOptions || SelectedItem != item)
				{
					if (item.FixedWidth > 0)
						item.Region = new Rectangle(x, 0, item.FixedWidth, ButtonHeight);
					else if (FixedWidth < 1)
						item.Region = new Rectangle(x, 0,
							(int) g.MeasureString(item.Text, StandardUI.StandardUIFontBold).Width + item.ImagePadding + 6,
							ButtonHeight);
					else
						item.Region = new Rectangle(x, 0, FixedWidth, ButtonHeight);

					// Wraps when the right edge passes Width, but not for the first item on a
					// line, so an item wider than the control stays where it is; e.g. Width 100,
					// padding 6, 60-wide items: the second would span 66 to 126, so Lines becomes
					// 2, y becomes 24 and it starts at x 0.
					if (item.Region.Right > Width && x > 0)
					{
						Lines++;
						y += ButtonHeight + LinePadding;
						x = 0;
						item.X = x;
					}

					item.Y = y;
					x += item.Region.Width + ButtonPadding;
				}

				// Runs for skipped items as well; y only grows, so the value is the bottom of the
				// lowest line.
				_preferedHeight = y + ButtonHeight;
			}

			// Every item shifts by half the free space of the widest line; Width 200 and maxRight
			// 140 give an offset of 30.
			if (Alignment == CaptionAlignments.Center)
			{
				int maxRight = 0;
				foreach (RowListItem item in _items)
					if (item.Region.Right > maxRight)
						maxRight = item.Region.Right;

				var offset = (Width - maxRight) / 2;
				foreach (RowListItem item in _items)
					item.X += offset;
			}

			Invalidate();
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint(e);

			Rectangle rect;
			var g = e.Graphics;
			g.SmoothingMode = SmoothingMode.AntiAlias;
			var colorFill = StandardColors.ComboFillNormal;
			var colorBorder = StandardColors.ComboBorderNormal;

			using var sf = new StringFormat();
			sf.LineAlignment = StringAlignment.Center;
			// Compact mode draws only the selected item, as a white box with its bold text and the
			// suffix 6 px past its right edge.
			if (ReadOnly || _hideInactiveOptions && _ptMouse.IsEmpty)
			{
				if (SelectedItem != null)
				{
					rect = SelectedItem.Region;
					g.DrawBox(rect, Color.White, Pens.Gray);

					if (SelectedItem.Image != null)
					{
						g.DrawImageCenterLeft(SelectedItem.Image, SelectedItem.Region, 4);
						rect.NudgeLeftSide(SelectedItem.ImagePadding);
						// The text rectangle starts after the image width plus 6.
						rect = rect.NudgeLeftSide(SelectedItem.Image.Width + 6);
					}

					g.DrawString(SelectedItem.Text, StandardUI.StandardUIFontBold, Brushes.Black, rect, sf);

					if (!string.IsNullOrEmpty(Suffix))
					{
						rect = SelectedItem.Region;
						rect.X = rect.Right + 6;
						g.DrawString(Suffix, StandardUI.StandardUIFont, Brushes.Black, rect, sf);
					}
				}
			}
			else
			{
				int x = 0;
				sf.Alignment = StringAlignment.Center;
				foreach (RowListItem item in _items)
				{
					GetColorFromStyle(
						ControlRenderHelper.ItemStyleFromFlags(item.IsMouseOver(_ptMouse), Enabled,
							item.IsMouseOver(_ptMouse) && _isMouseDown, item.Checked), out colorFill, out colorBorder);
					ControlRenderHelper.DrawListItem(e.Graphics, item.Region, colorFill, colorBorder, item.Image,
						item.Text, item.Checked ? StandardUI.StandardUIFontBold : StandardUI.StandardUIFont, !Enabled);
					// Remembers the right edge of the last item in list order, and the suffix
					// starts 10 px past it.
					x = item.Region.Right;
				}

				if (!string.IsNullOrEmpty(Suffix))
				{
					sf.Alignment = StringAlignment.Near;
					rect = new Rectangle(x + 10, 0, Width, Height);
					g.DrawString(Suffix, StandardUI.StandardUIFont, Brushes.Black, rect, sf);
				}
			}

			if (_showBorder)
			{
				rect = ClientRectangle;
				// DrawRectangle covers Width + 1 pixels, so shrinking by one keeps the border
				// inside the client area.
				rect.Width--;
				rect.Height--;
				e.Graphics.DrawRectangle(Pens.DimGray, rect);
			}
		}

		/// <summary>
		/// Starts from ColorNormal and the normal border; Disabled, Pressed and Selected change
		/// only the fill, while ReadOnly and MouseOver also change the border.
		/// </summary>
		void GetColorFromStyle(ControlRenderHelper.ListItemStyle style, out Color fillColor, out Color borderColor)
		{
			fillColor = ColorNormal;
			borderColor = StandardColors.ListItemBorderNormal;

			if (style == ControlRenderHelper.ListItemStyle.Disabled)
			{
				fillColor = StandardColors.ListItemFillDisabled;
				return;
			}

			if (style == ControlRenderHelper.ListItemStyle.ReadOnly)
			{
				fillColor = StandardColors.ListItemFillReadOnly;
				borderColor = StandardColors.ComboBorderReadOnly;
				return;
			}

			if (style == ControlRenderHelper.ListItemStyle.MouseOver)
			{
				fillColor = StandardColors.ListItemFillMouseOver;
				borderColor = StandardColors.ListItemBorderMouseOver;
				return;
			}

			if (style == ControlRenderHelper.ListItemStyle.Pressed)
			{
				fillColor = StandardColors.ListItemFillPressed;
				return;
			}

			if (style == ControlRenderHelper.ListItemStyle.Selected) fillColor = StandardColors.ListItemFillSelected;
		}

		/// <summary>
		/// The caption doubles as the key; each add lays out the list again.
		/// </summary>
		public RowListItem AddItem(string caption, Image image = null)
		{
			var item = new RowListItem(caption, caption, image);
			_items.Add(item);
			LayoutItems();
			return item;
		}

		public void AddItem(string key, string caption, Image image = null)
		{
			_items.Add(new RowListItem(caption, key, image));
			LayoutItems();
		}

		public void Clear()
		{
			// Selection is cleared, with a layout, before the items are removed.
			SelectedItem = null;
			_items.Clear();
			Invalidate();
		}

		public string[] GetKeyItems()
		{
			return _items.Select(i => i.Key).ToArray();
		}

		/// <summary>
		/// Matches keys case-insensitively in the current culture, unlike the SelectedKey setter,
		/// which uses exact equality.
		/// </summary>
		public RowListItem Item(string key)
		{
			foreach (RowListItem item in _items)
				if (string.Compare(item?.Key, key, StringComparison.CurrentCultureIgnoreCase) == 0)
					return item;
			return null;
		}

		public string SelectedKey
		{
			get
			{
				if (SelectedItem == null)
					return string.Empty;
				return SelectedItem.Key;
			}
			// A value that matches no key leaves nothing selected.
			set
			{
				ClearSelection();
				foreach (RowListItem item in _items)
					if (item.Key == value)
					{
						SelectedItem = item;
						break;
					}

				LayoutItems();
			}
		}

		public UUIDList SelectedKeys
		{
			get
			{
				var sel = new UUIDList();
				foreach (RowListItem item in _items)
					if (item.Checked)
						sel.Add(item.Key);
				return sel;
			}
			// Checks exactly the items whose keys are in the list and repaints without laying out
			// again.
			set
			{
				foreach (RowListItem item in _items)
					item.Checked = value.Contains(item.Key);
				Invalidate();
			}
		}

		/// <summary>
		/// Converts the checked keys to and from CSV text through UUIDList.
		/// </summary>
		public string SelectedCSV
		{
			get { return SelectedKeys.CSV(); }
			set { SelectedKeys = UUIDList.FromCSV(value.ToString()); }
		}
	}
}
