/*
 * Lays out text items, each with an optional image and remove button, as boxes that flow left to
 * right and wrap by width. Items live in explicit rows: AddItem appends to the current row and
 * AddLineBreak starts a new one. DoLayout measures every item, assigns its region and computes
 * PreferedHeight. Dragging an item when AllowDrag is set carries its Data string and a
 * FlowListDragData, so another FlowList copies the item while the same list moves it. During a
 * drag over the control, _insertPoint holds the marker position and suppresses hover drawing.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using SYTAREX.UI.Extensions;
using SYTAREX.UI.Properties;

namespace SYTAREX.UI.Lists
{
	public class FlowList : Control
	{
		public FlowList()
		{
			SetStyle(ControlStyles.OptimizedDoubleBuffer, true);
		}

		#region Constants
		internal const int BUTTON_HEIGHT = 24;
		internal const int PAD = 4;
		#endregion
		#region Private Members
		private bool _inDrag;
		protected Point _ptMouse = Point.Empty;
		/// <summary>
		/// Point.Empty while no button is held; IsMouseDown reads this.
		/// </summary>
		protected Point _ptMouseDown = Point.Empty;
		private List<FlowListRow> _rows = new List<FlowListRow>();
		private BorderStyle _borderStyle = BorderStyle.FixedSingle;
		private Point _insertPoint = Point.Empty;
		/// <summary>
		/// A point within PAD pixels left of an item also counts as on it, so the gap between two
		/// boxes resolves to the next one. The marker sits 2 pixels outside the half of the item
		/// the point is on; Point.Empty means no marker.
		/// </summary>
		private Point GetInsertPoint(Point pt)
		{
			foreach (FlowListRow row in _rows)
			{
				foreach (FlowListItem item in row.Items)
				{
					if (item.region.Contains(pt) || item.region.Contains(pt.X + PAD, pt.Y))
					{
						if (pt.X < item.region.Center().X)
							return new Point(item.region.X - 2, item.region.Y);
						else
							return new Point(item.region.Right + 2, item.region.Y);
					}
				}
			}
			return Point.Empty;
		}
		#endregion
		#region Public Properties
		public delegate void ItemClickedDelegate(FlowList sender, FlowListItem item);
		public event ItemClickedDelegate ItemClicked;
		public BorderStyle BorderStyle
		{ get { return _borderStyle; } set { _borderStyle = value; Invalidate(); } }
		public bool AllowDrag { get; set; }
		public Image DefaultImage { get; set; }
		public bool RemoveButton { get; set; }
		#endregion
		#region Overrides
		protected override void OnPaint(PaintEventArgs e)
		{
			var g = e.Graphics;
			if (!this.Enabled)
				using (var disabledBrush = new SolidBrush(StandardColors.ComboFillDisabled))
					g.FillRectangle(disabledBrush, this.ClientRectangle);
			else
				g.FillRectangle(Brushes.White, this.ClientRectangle);
			g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;
			Rectangle r = new Rectangle(0, 0, ClientRectangle.Width - 1, ClientRectangle.Height);
			if (_borderStyle != BorderStyle.None)
			{
				g.DrawBox(r, Color.Empty, Color.DimGray, 1, 1);
			}
			// Content is clipped 2 pixels inside the border, so items and the marker cannot paint
			// over it.
			r.Inflate(-2, -2);
			g.SetClip(r);

			if (_rows.Count > 0)
			{
				foreach (var row in _rows)
				{
					foreach (var item in row.Items)
					{
						// Remove-button hover shows only while no drag marker is shown; the item
						// keeps its plain box and only the button gets the hover or pressed fill.
						if (RemoveButton && _insertPoint.IsEmpty)
						{
							if (item.removeBotton.Region.Contains(_ptMouse))
							{
								g.DrawBox(item.region, Color.WhiteSmoke, Color.Gray, 3, 1);
								if (IsMouseDown)
									g.DrawBox(item.removeBotton.Region, StandardColors.ToolFillPressed, Color.Gray, 3, 1);
								else
									g.DrawBox(item.removeBotton.Region, StandardColors.ToolFillMouseOver, Color.Gray, 3, 1);

								g.DrawImageCentered(Resources.SmallDeleteGrey, item.removeBotton.Region);
								item.DrawItem(g);
								continue;
							}
						}
						if (item.region.Contains(_ptMouse) && _insertPoint.IsEmpty)
						{
							ControlRenderHelper.DrawToolButton(g, item.region, null, true, IsMouseDown);
							if (RemoveButton)
								g.DrawImageCentered(Resources.SmallDeleteGrey, item.removeBotton.Region);
						}
						else
						{
							g.DrawBox(item.region, Color.WhiteSmoke, Color.Gray, 3, 1);
							if (RemoveButton)
								g.DrawImageCentered(Resources.SmallDeleteGrey, item.removeBotton.Region);
						}
						item.DrawItem(g);
					}
				}
			}
			// The marker spans PAD above and below a button height: 4 + 24 + 4 = 32 pixels.
			if (!_insertPoint.IsEmpty)
				using (var markerPen = new Pen(Brushes.Orange, 3))
					g.DrawLine(markerPen, _insertPoint.X, _insertPoint.Y - PAD, _insertPoint.X, _insertPoint.Y + BUTTON_HEIGHT + PAD);
		}
		private void DoLayout()
		{
			const int x = PAD;
			// Each box is the measured text width plus 10, plus 13 with remove buttons, plus the
			// image width if any.
			int delWidth = 0;
			if (RemoveButton)
				delWidth = 13;

			int rowCount = 1;
			Rectangle r = new Rectangle(x, PAD + 1, 0, BUTTON_HEIGHT);

			// Reading Handle creates the window handle if it does not exist yet.
			using (var g = Graphics.FromHwnd(this.Handle))
			{
				foreach (var row in _rows)
				{
					foreach (var item in row.Items)
					{
						SizeF size = g.MeasureString(item.Text, Font);
						r.Width = (int) size.Width + 10 + delWidth;
						if (item.Image != null)
							r.Width += item.Image.Width;
						// Wraps when the box plus two PADs would pass the right edge; e.g. with
						// Right 200, a box from 140 to 200 needs 208 and moves to x 4 on the next
						// line. The first item on a line is moved down too if it does not fit.
						if (r.Right + PAD + PAD > ClientRectangle.Right)
						{
							r.X = PAD;
							r.Y += (r.Height + PAD);
							rowCount++;
						}
						item.region = r;
						if (RemoveButton)
							item.removeBotton.PositionRelative(r, RectAlignment.CR, 1, -1);
						r.X = r.Right + PAD;
					}
					// Each explicit row starts on a new line; the last row adds no trailing line.
					if (row != _rows.Last())
					{
						r.X = PAD;
						r.Y += (r.Height + PAD);
						rowCount++;
					}
				}
			}
			// Example: one line gives r.Bottom = 5 + 24 = 29, so 29 + 4 = 33; the result is never
			// below BUTTON_HEIGHT.
			PreferedHeight = r.Bottom + PAD;
			if (PreferedHeight < BUTTON_HEIGHT) PreferedHeight = BUTTON_HEIGHT;
			this.Invalidate();
		}
		#endregion
		#region Mouse and DragMode Stuff
		/// <summary>
		/// A press exactly at (0,0) cannot be told apart from no press.
		/// </summary>
		private bool IsMouseDown { get { return !_ptMouseDown.IsEmpty; } }
		protected override void OnGiveFeedback(GiveFeedbackEventArgs e)
		{
			base.OnGiveFeedback(e);
			DragImageHelper.DragMove();
		}
		protected override void OnDragOver(DragEventArgs e)
		{
			base.OnDragOver(e);
			// Foreign data is taken as a copy; data dragged out of this same list is a move.
			e.Effect = DragDropEffects.Copy;
			if (e.Data.GetDataPresent(typeof(FlowListDragData)))
				if (((FlowListDragData) e.Data.GetData(typeof(FlowListDragData))).Source == this)
					e.Effect = DragDropEffects.Move;

			_insertPoint = GetInsertPoint(PointToClient(Cursor.Position));
			Invalidate();
		}
		protected override void OnDragDrop(DragEventArgs e)
		{
			base.OnDragDrop(e);
			FlowListRow insertRow;
			int index;
			GetInsertRowAndIndex(PointToClient(Cursor.Position), out insertRow, out index);
			if (insertRow != null)
				if (e.Data.GetDataPresent(typeof(FlowListDragData)))
				{
					var dragData = (FlowListDragData) e.Data.GetData(typeof(FlowListDragData));
					if (dragData.Source == this)
					{
						// The item is removed before the index is used, so when it moves forward
						// within one row the index is shifted down by one to match the marker.
						int oldIndex = insertRow.Items.IndexOf(dragData.Item);
						RemoveItem(dragData.Item);
						if (oldIndex >= 0 && oldIndex < index)
							index--;
						if (index > insertRow.Items.Count())
							insertRow.Items.Add(dragData.Item);
						else
							insertRow.Items.Insert(index, dragData.Item);
					}
					else
					{
						var newItem = new FlowListItem(dragData.Item.Text, dragData.Item.Data, dragData.Item.Image);
						newItem.Parent = this;
						if (index > insertRow.Items.Count())
							insertRow.Items.Add(newItem);
						else
							insertRow.Items.Insert(index, newItem);
					}
				}
				else if (e.Data.GetDataPresent(typeof(string)))
				{
					// Plain text is always appended to the end of the row, whatever the index,
					// with the string as both Text and Data.
					var data = (string) e.Data.GetData(typeof(string));
					var newItem = new FlowListItem(data, data, DefaultImage);
					newItem.Parent = this;
					insertRow.Items.Add(newItem);
				}
			// Runs even when the drop landed near no item and nothing was added, so the marker is
			// cleared either way.
			DoLayout();
			_insertPoint = Point.Empty;
			this.Invalidate();
		}
		private void RemoveItem(FlowListItem item)
		{
			foreach (var row in _rows)
				if (row.Items.Contains(item))
				{
					row.Items.Remove(item);
					break;
				}
		}
		/// <summary>
		/// Scans every item without stopping, so when a point matches two neighbours through the
		/// PAD extension, the later one decides. The index falls before or after that item by its
		/// horizontal centre, and rowOut stays null when no item is near.
		/// </summary>
		private void GetInsertRowAndIndex(Point pt, out FlowListRow rowOut, out int index)
		{
			rowOut = null;
			index = 0;
			foreach (FlowListRow row in _rows)
				foreach (FlowListItem item in row.Items)
					if (item.region.Contains(pt) || item.region.Contains(pt.X + PAD, pt.Y))
					{
						if (pt.X < item.region.Center().X)
						{
							rowOut = row;
							index = row.Items.IndexOf(item);
						}
						else
						{
							rowOut = row;
							index = row.Items.IndexOf(item) + 1;
						}
					}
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
			_ptMouse = e.Location;
			// if mouse button down and not dragging
			if (!_inDrag && AllowDrag && IsMouseDown && _ptMouseDown.Distance(_ptMouse) > 5)
			{
				var listItem = GetItemAtPoint(e.Location);
				if (listItem != null)
				{
					// DoDragDrop blocks until the drop ends; clearing _ptMouseDown afterwards
					// stops another drag from starting before the next press.
					DragImageHelper.BeginDrag(listItem.CreateDragImage(), 0, -1);
					_inDrag = true;
					var dataObject = new DataObject();
					// Stored as a plain string so other targets can read it as text; a FlowList
					// target checks the typed FlowListDragData first.
					dataObject.SetData(listItem.Data);
					dataObject.SetData(typeof(FlowListDragData), new FlowListDragData(this, listItem));
					DoDragDrop(dataObject, DragDropEffects.Copy | DragDropEffects.Move);
					_inDrag = false;
					_ptMouseDown = Point.Empty;
					DragImageHelper.EndDrag();
				}
			}
			Invalidate();
		}
		protected override void OnMouseDown(MouseEventArgs e)
		{
			base.OnMouseDown(e);
			_ptMouseDown = e.Location;
			if (Parent != null)
				Parent.Focus();
			Invalidate();
		}
		protected override void OnMouseUp(MouseEventArgs e)
		{
			base.OnMouseUp(e);
			_ptMouseDown = Point.Empty;
			FlowListItem item = GetItemAtPoint(e.Location);
			if (item != null)
			{
				// A release on the remove button deletes the item and relays out, then returns
				// without raising ItemClicked.
				if (RemoveButton)
					if (item.removeBotton.Region.Contains(e.Location))
					{
						RemoveItem(item);
						DoLayout();
						return;
					}
				// Fires on release over an item, wherever the press began.
				if (ItemClicked != null)
					ItemClicked.Invoke(this, item);
			}
			Invalidate();
		}
		protected override void OnResize(EventArgs e)
		{
			base.OnResize(e);
			DoLayout();
		}
		private FlowListItem GetItemAtPoint(Point location)
		{
			foreach (FlowListRow row in _rows)
				foreach (FlowListItem item in row.Items)
					if (item.region.Contains(location))
						return item;
			return null;
		}
		#endregion
		#region Public Methods
		public void AddLineBreak()
		{
			AddRow();
		}
		public void AddItem(string text, string data = "", Image image = null)
		{
			FlowListItem item = new FlowListItem(text, data, image);
			item.Parent = this;
			CurrentRow.Items.Add(item);
			DoLayout();
		}
		public int PreferedHeight { get; internal set; }
		public void Clear()
		{
			foreach (var row in _rows)
				row.Clear();
			_rows.Clear();
			// The next AddItem then starts a fresh row.
			_currentRow = null;
			Invalidate();
		}
		#endregion
		#region Private Methods
		private FlowListRow _currentRow;
		/// <summary>
		/// Created on first use, so AddItem also works on an empty list.
		/// </summary>
		private FlowListRow CurrentRow { get { return _currentRow ?? (_currentRow = AddRow()); } }
		private FlowListRow AddRow()
		{
			_currentRow = new FlowListRow();
			_rows.Add(_currentRow);
			return _currentRow;
		}
		#endregion
	}
	#region FlowListItem
	public class FlowListItem
	{
		public FlowListItem() { }

		public FlowListItem(string text, string data, Image image = null)
		{
			Text = text;
			Data = data;
			Image = image;
			removeBotton.Size = new Size(16, 16);
		}

		internal Bitmap CreateDragImage()
		{
			// region is moved to the origin so the box and content land inside the bitmap, then
			// restored; the extra pixel of width fits the right border.
			var r = region;
			region.Location = new Point(0, 0);
			var image = new Bitmap(region.Width + 1, region.Height);
			using (Graphics g = Graphics.FromImage(image))
			{
				g.DrawBox(region, Color.WhiteSmoke, Color.Gray, 3, 1);
				DrawItem(g);
			}
			region = r;
			return image;
		}
		internal Rectangle region;
		public string Data { get; internal set; }
		public string Text { get; internal set; }
		public Image Image { get; set; }
		internal GDIButton removeBotton = new GDIButton(null, "", null);
		public FlowList Parent { get; protected internal set; }

		internal void DrawItem(Graphics g)
		{
			int x = 0;
			using (var sf = new StringFormat())
			{
				sf.LineAlignment = StringAlignment.Center;
				var img = Image;
				if (img != null)
				{
					// Centred vertically 4 pixels in: a 24-pixel box and a 16-pixel image give 12
					// - 8 = 4 below the top; the text then starts the image width + 4 further
					// right.
					g.DrawImage(img, region.X + 4, region.Top + ((region.Height / 2) - (img.Height / 2)));
					x = img.Width + 4;
				}
				Rectangle r = region;
				r.X += x;
				r.Width -= x;
				// Parent must be set, since its Font is used; AddItem and drops set it.
				g.DrawString(Text, Parent.Font, Brushes.Black, r, sf);
			}
		}
	}
	#endregion
	#region FlowListDragElement
	/// <summary>
	/// Lets a drop target tell whether an item came from itself and should be moved rather than
	/// copied.
	/// </summary>
	internal class FlowListDragData
	{
		public FlowListDragData(FlowList source, FlowListItem item)
		{
			Source = source;
			Item = item;
		}
		internal FlowListItem Item;
		internal FlowList Source;
	}
	#endregion
}
