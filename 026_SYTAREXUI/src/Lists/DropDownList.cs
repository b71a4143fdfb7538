/*
 * Shows a fixed-height, single-line picker that paints its current text value. When clicked while
 * not read-only, it opens a popup list. The popup and its DropDownListDropDown are built on the
 * first open and reused afterwards. BeforeDropDown fires before the list is refreshed, so handlers
 * can fill Items first. A choice made in the popup comes back through DropDownOnViewSelected or
 * SelectItem, which store the value, repaint and raise Changed; setting Value directly does not
 * raise Changed.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using SYTAREX.Services;
using SYTAREX.UI.Extensions;
using SYTAREX.UI.Popups;

namespace SYTAREX.UI.Lists
{
	public class DropDownList : Control
	{
		private DropDownListDropDown _dropdownList;
		private Image _image;
		private bool _isMouseDown;
		private bool _isMouseOver;
		private bool _isReadOnly;
		private Popup _popup;
		protected string _value = string.Empty;
		internal List<string> _items = new List<string>();

		public DropDownList()
		{
			this.SetStyle(
				ControlStyles.UserPaint | ControlStyles.ResizeRedraw |
				ControlStyles.AllPaintingInWmPaint | ControlStyles.DoubleBuffer, true);
			// Equal minimum and maximum heights pin the control at 22 pixels, while the width may
			// range from 100 to 2000.
			this.MinimumSize = new Size(100, 22);
			this.MaximumSize = new Size(2000, 22);
			this.Height = 22;
		}

		public event SimpleEventHandler BeforeDropDown;

		public event SimpleEventHandler Changed;

		#region Public Properties

		public Image Image
		{
			get { return _image; }
			set { _image = value; Invalidate(); }
		}

		public List<string> Items
		{
			get { return _items; }
		}

		public bool ReadOnly
		{
			get { return _isReadOnly; }
			set { _isReadOnly = value; Invalidate(); }
		}

		public string Value
		{
			get { return _value; }
			set { _value = value; Invalidate(); }
		}

		#endregion

		#region DropDown

		private void InitList()
		{
			this._dropdownList = new DropDownListDropDown(this);
			int w = this.Width;
			// Half the working area of the control's screen minus its height; e.g. 1040 gives 520
			// - 22 = 498. Width and height are taken only at the first open.
			int h = (this.GetControlScreen() ?? Screen.PrimaryScreen).WorkingArea.Height / 2 - this.Height;
			this._dropdownList.Size = new Size(w, h);
			this._popup = new Popup(this._dropdownList);
			this._popup.ResizeContents();
		}

		private void ShowDropDown()
		{
			if (_dropdownList == null)
				InitList();

			if(BeforeDropDown != null) BeforeDropDown(this);

			_dropdownList.RefreshList();
			_popup.ShowSmartPlacement(this);
			_dropdownList.FocusFilter();
		}

		internal void DropDownOnViewSelected(string viewName)
		{
			_value = viewName;
			this.Invalidate();
			if (Changed != null) Changed(this);
		}

		internal void RaiseChanged()
		{
		}

		internal void SelectItem(string item)
		{
			_value = item;
			Invalidate();
			if (Changed != null) Changed(this);
		}

		#endregion

		#region Helpers

		public void ClearList()
		{
			_items.Clear();
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (_popup != null) _popup.Dispose();
				if (_dropdownList != null) _dropdownList.Dispose();
			}
			base.Dispose(disposing);
		}

		#endregion

		#region OnPaint

		protected override void OnPaint(PaintEventArgs e)
		{
			var g = e.Graphics;
			// The frame is drawn with empty text; the value is drawn separately below so it can be
			// ellipsis-trimmed and greyed when read-only.
			ControlRenderHelper.DrawPicker(g, this.ClientRectangle, ControlRenderHelper.StyleFromFlags(_isMouseOver, this.Enabled, _isMouseDown, false, _isReadOnly),
				_image, string.Empty, this.Font, _isReadOnly == false && this.Enabled, StringAlignment.Near);
			Rectangle r = this.ClientRectangle;
			r.Inflate(-2,0);
			r.Height--;
			// Keeps 12 pixels at the right free of text, besides 2 at each side.
			r.Width -= 12;
			if (_image != null)
				r = r.NudgeLeftSide(_image.Width + 3);
			using (StringFormat sf = new StringFormat())
			{
				sf.LineAlignment = StringAlignment.Center;
				sf.Trimming = StringTrimming.EllipsisCharacter;
				sf.FormatFlags = StringFormatFlags.NoWrap;
				if (_isReadOnly)
					g.DrawString(_value, this.Font, Brushes.DimGray, r, sf);
				else g.DrawString(_value, this.Font, Brushes.Black, r, sf);
			}
			DoOwnerDraw(e);
		}

		public virtual void DoOwnerDraw(PaintEventArgs e) { }

		#endregion

		#region Mouse Handling

		protected override void OnClick(EventArgs e)
		{
			base.OnClick(e);
			// A read-only control never opens the popup, though it still shows press and hover
			// states.
			if (_isReadOnly == false)
				ShowDropDown();
		}

		protected override void OnMouseEnter(EventArgs e)
		{
			base.OnMouseEnter(e);
			_isMouseOver = true;
			Invalidate();
		}

		protected override void OnMouseLeave(EventArgs e)
		{
			base.OnMouseLeave(e);
			_isMouseOver = false;
			Invalidate();
		}

		protected override void OnMouseDown(MouseEventArgs e)
		{
			base.OnMouseDown(e);
			if (this.Parent != null)
				this.Parent.Focus();
			this._isMouseDown = true;
			this.Invalidate();
		}

		protected override void OnMouseUp(MouseEventArgs e)
		{
			base.OnMouseUp(e);
			this._isMouseDown = false;
			Invalidate();
		}

		#endregion
	}
}
