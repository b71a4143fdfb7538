/*
 * Draws a vertically scrolling list of owner-drawn items and turns mouse input into hover, press,
 * selection and deletion. OnLayout stacks the items top to bottom and stores each one's Region in
 * unscrolled coordinates. OnPaint and hit testing shift those regions up by the scroll bar value
 * plus one pixel. Each item reports its own height and paints its own content, while the list
 * paints the background, the highlight and the optional delete button. A delete box is only known
 * once its item has been painted.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using SYTAREX.Services;
using SYTAREX.UI.Extensions;
using SYTAREX.UI.Properties;

namespace SYTAREX.UI.Lists
{
	public class CustomList : UserControl
	{
		public event SimpleEventHandler SelectionChanged;
		public event SimpleEventHandler ItemRemoved;

		private VScrollBar scrollBar;
		/// <summary>
		/// Last mouse position in client coordinates; Point.Empty means the mouse has left, which
		/// turns hover drawing off.
		/// </summary>
		private Point _ptMouse;
		private bool _isMouseDown;
		private int listHeight;
		private List<CustomListItem> _items = new List<CustomListItem>();
		private SelectionModes _selectionMode;
		private bool _showDelete;
		private Color _colorHilight = StandardColors.ListItemFillMouseOver;

		public CustomList()
		{
			SetStyle(ControlStyles.ResizeRedraw | ControlStyles.SupportsTransparentBackColor |
			         ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer, true);
			this.InitializeComponent();
			this.MouseWheel += CustomList_MouseWheel;
		}

		private void CustomList_MouseWheel(object sender, MouseEventArgs e)
		{
			if (scrollBar.Enabled)
			{
				// Each wheel notch moves 16 pixels; a positive Delta (wheel rolled away from the
				// user) scrolls up, so the step is negated.
				int scale = 16;
				if (e.Delta > 1)
					scale = scale * -1;
				int proposed = scrollBar.Value + scale;
				// The largest value a user can reach on a scroll bar is Maximum - LargeChange + 1;
				// e.g. Maximum 94 and LargeChange 80 give 15.
				int last = Math.Max(scrollBar.Minimum, scrollBar.Maximum - scrollBar.LargeChange + 1);
				if (proposed < scrollBar.Minimum)
					scrollBar.Value = scrollBar.Minimum;
				else if (proposed > last)
					scrollBar.Value = last;
				else
					scrollBar.Value = proposed;
				Invalidate();
			}
		}

		private void ClearSelection()
		{
			foreach (CustomListItem item in _items)
				item.IsSelected = false;
			Invalidate();
		}

		private CustomListItem GetItemAtLocation(Point pt)
		{
			if (!pt.IsEmpty)
			{
				int offset;
				// Same offset as OnPaint, so a point is tested against where the item was drawn,
				// not its unscrolled Region.
				offset = (-1 - scrollBar.Value);
				foreach (CustomListItem item in _items)
				{
					Rectangle r = item.Region;
					r.Y += offset;
					if (r.Contains(pt))
						return item;
				}
			}
			return null;
		}

		public void Clear()
		{
			_items.Clear();
			Invalidate();
		}

		private void scrollBar_Scroll(object sender, ScrollEventArgs e)
		{
			Invalidate();
		}

		// AddItem
		public void AddItem(CustomListItem item)
		{
			// PerformLayout gives the new item its Region and updates the scroll range; without it
			// the item keeps an empty rectangle.
			_items.Add(item);
			PerformLayout();
		}

		// InsertItem
		public void InsertItem(CustomListItem item, int index = 0)
		{
			// index must lie between 0 and the item count or List.Insert throws; the default puts
			// the item at the top.
			_items.Insert(index, item);
			PerformLayout();
		}

		// SelectAtLocation
		public void SelectAtLocation(Point pt)
		{
			// None ignores clicks and Multi toggles only the hit item. Single clears every item
			// before the hit test, so a click on empty space also deselects, and the event is
			// still raised then if something had been selected.
			if (_selectionMode == SelectionModes.None)
				return;
			CustomListItem previous = SelectedItem;
			if (_selectionMode == SelectionModes.Single)
				ClearSelection();
			CustomListItem item = GetItemAtLocation(pt);
			if (item != null)
			{
				if (_selectionMode == SelectionModes.Multi)
					item.IsSelected = !item.IsSelected;
				else
					item.IsSelected = true;
				// Raised on every hit, even when the clicked item was already selected.
				if (SelectionChanged != null)
					SelectionChanged(this);
				Invalidate();
			}
			else if (previous != null && _selectionMode == SelectionModes.Single && SelectionChanged != null)
				SelectionChanged(this);
		}

		#region Public Properties
		public SelectionModes SelectionMode
		{
			get { return _selectionMode; }
			set { _selectionMode = value; }
		}

		public bool ShowDelete
		{
			get { return _showDelete; }
			set { _showDelete = value; }
		}

		public Color ColorHilight
		{ get { return _colorHilight; } set { _colorHilight = value; } }

		public List<CustomListItem> Items { get { return _items; } }

		public CustomListItem SelectedItem
		{
			get
			{
				// First selected item in list order, or null; further selections in Multi mode are
				// only seen through SelectedItems.
				foreach (CustomListItem item in _items)
					if (item.IsSelected)
						return item;
				return null;
			}
		}

		public List<CustomListItem> SelectedItems
		{
			get
			{
				List<CustomListItem> list = new List<CustomListItem>();
				foreach (CustomListItem item in _items)
					if (item.IsSelected)
						list.Add(item);
				return list;
			}
		}

		public UUIDList GetKeyList()
		{
			UUIDList list = new UUIDList();
			foreach (CustomListItem item in _items)
				if (!string.IsNullOrEmpty(item.Key))
					list.Add(item.Key);
			return list;
		}

		public CustomListItem GetItem(string key)
		{
			// Returns the first match, so with duplicate keys later items are never found here.
			foreach (CustomListItem item in _items)
				if (item.Key == key)
					return item;
			return null;
		}

		public bool KeyExists(string key)
		{
			foreach (CustomListItem item in _items)
				if (item.Key == key)
					return true;
			return false;
		}
		#endregion

		#region Overrides
		protected override void OnLayout(LayoutEventArgs e)
		{
			base.OnLayout(e);
			if (scrollBar == null)
				return;
			// The scroll bar is docked right, so its Left edge is the usable width given to each
			// item.
			int width = scrollBar.Left;
			listHeight = 0;
			foreach (CustomListItem item in _items)
			{
				int height = item.GetHeight(width);
				item.Region = new Rectangle(0, listHeight, width, height);
				listHeight += height;
			}
			// Example: three items of the default 30 pixels give 90 + 4 = 94.
			listHeight += 4;
			if (listHeight > ClientSize.Height)
			{
				scrollBar.Enabled = true;
				scrollBar.Maximum = listHeight;
				scrollBar.LargeChange = Height;
				scrollBar.SmallChange = 32;
			}
			else
			{
				// With no overflow the value is reset to 0, so the paint and hit-test offset goes
				// back to -1.
				scrollBar.Value = 0;
				scrollBar.Enabled = false;
			}
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			Graphics g = e.Graphics;
			int offset;
			offset = -1 - scrollBar.Value;
			foreach (CustomListItem item in _items)
			{
				Rectangle r = item.Region;
				r.Y += offset;
				// Widened 4 pixels a side for the background, then shrunk 6 and 2 below, leaving
				// the content 2 pixels inside the region on every side.
				r.Inflate(4, 0);
				// Hover wins over selection; the pressed fill is used only while a button is down
				// and selection is enabled.
				if (!_ptMouse.IsEmpty && r.Contains(_ptMouse))
				{
					if (_isMouseDown && _selectionMode != SelectionModes.None)
						g.DrawBox(r, StandardColors.ListItemFillPressed, StandardColors.ListItemBorderMouseOver, 0);
					else
						g.DrawBox(r, _colorHilight, StandardColors.ListItemBorderMouseOver, 0);
				}
				else if (item.IsSelected)
				{
					g.DrawBox(r, StandardColors.ListItemFillSelected, StandardColors.ListItemBorderNormal, 0);
				}
				else
				{
					g.DrawBox(r, Color.White, StandardColors.ListItemBorderNormal, 0);
					e.Graphics.DrawBottom(Pens.Gray, r);
				}
				r.Inflate(-6, -2);
				item.OnPaint(g, r);
				if (_showDelete)
				{
					// Stored in scrolled client coordinates, matching _ptMouse in OnMouseUp; it
					// only changes while painting.
					r = item._rectDelete = item.GetDeleteBoxRect(r);
					ControlRenderHelper.DrawToolButton(g, r, Resources.EditDelete, r.Contains(_ptMouse), _isMouseDown);
				}
			}
		}
		protected override void OnMouseMove(MouseEventArgs e)
		{
			base.OnMouseMove(e);
			_ptMouse = e.Location;
			Invalidate();
		}
		protected override void OnMouseDown(MouseEventArgs e)
		{
			base.OnMouseDown(e);
			_isMouseDown = true;
			Invalidate();
		}
		protected override void OnMouseUp(MouseEventArgs e)
		{
			base.OnMouseUp(e);
			_isMouseDown = false;
			if (_showDelete)
			{
				// Uses the position from the last mouse move, not the up event's own location.
				CustomListItem listItem = GetItemAtLocation(_ptMouse);
				if (listItem != null)
					if (listItem._rectDelete.Contains(_ptMouse))
						RemoveIten(listItem);
			}
			Invalidate();
		}
		private void RemoveIten(CustomListItem i)
		{
			_items.Remove(i);
			if (ItemRemoved != null)
				ItemRemoved(this);
			PerformLayout();
			Invalidate();
		}
		protected override void OnMouseLeave(EventArgs e)
		{
			base.OnMouseLeave(e);
			_ptMouse = Point.Empty;
			Invalidate();
		}
		protected override void OnClick(EventArgs e)
		{
			base.OnClick(e);
			SelectAtLocation(_ptMouse);
		}
		#endregion

		private void InitializeComponent()
		{
			this.scrollBar = new System.Windows.Forms.VScrollBar();
			this.SuspendLayout();
			//// 
			//// scrollBar
			//// 
			this.scrollBar.Dock = System.Windows.Forms.DockStyle.Right;
			this.scrollBar.Location = new System.Drawing.Point(392, 0);
			this.scrollBar.Name = "scrollBar";
			this.scrollBar.Size = new System.Drawing.Size(17, 393);
			this.scrollBar.TabIndex = 1;
			this.scrollBar.Scroll +=
				new System.Windows.Forms.ScrollEventHandler(this.scrollBar_Scroll);
			//// 
			//// CustomList
			//// 
			this.Controls.Add(this.scrollBar);
			this.Name = "CustomList";
			this.Size = new System.Drawing.Size(409, 393);
			this.ResumeLayout(false);
		}
	}

	public class CustomListItem
	{
		public CustomListItem()
		{
		}

		private bool _isSelected;
		private string _key;
		internal Rectangle _region;
		internal Rectangle _rectDelete = Rectangle.Empty;
		public bool IsSelected
		{ get { return _isSelected; } set { _isSelected = value; } }
		public string Key
		{ get { return _key; } set { _key = value; } }
		public Rectangle Region { get { return _region; } set { _region = value; } }

		/// <summary>
		/// Allow inheriting classes to define the delete box location.
		/// </summary>
		protected internal virtual Rectangle GetDeleteBoxRect(Rectangle r)
		{
			// A 22x22 box 24 pixels in from the right and 2 below the top; r.Right 200 and r.Y 10
			// give (176, 12, 22, 22).
			return new Rectangle(r.Right - 24, r.Y + 2, 22, 22);
		}

		/// <summary>
		/// Returns the height for this item based on the width passed in
		/// To be implemented by inheriting classes.
		/// Default is 30 units tall.
		/// </summary>
		protected internal virtual int GetHeight(int width)
		{
			return 30;
		}

		/// <summary>
		/// Draw the item within the rectangle passed in.
		/// </summary>
		public virtual void OnPaint(Graphics g, Rectangle r)
		{
		}
	}
}
