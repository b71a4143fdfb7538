/*
 * Draws a row of button-like items left to right, followed by optional suffix text, and lets the
 * user pick one by clicking. Items are kept in a dictionary by key. Each paint measures every item
 * and writes its position into the item's Region, and mouse moves hit-test against those regions
 * to track the hovered item. A click on a hovered item that isn't already selected selects it,
 * repaints and raises Changed; setting SelectedItem or calling SelectItem from code repaints
 * without raising Changed.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace SYTAREX.UI.Lists
{

	public class RecordStatusBar : Control
	{

		#region " Events "

		public event SimpleEventHandler Changed;

		#endregion

		#region " Private Variables "

		/// <summary>
		/// True between mouse down and mouse up; together with a hovered item it gives that item
		/// the pressed look.
		/// </summary>
		private bool _isMouseDown;
        private RecordStatusBarItem _itemOver;
        private RecordStatusBarItem _itemSelected;
		private int _intButtonBorderWidth = 2;

		#endregion

        /// <summary>
        /// suffix to be drawn after all the buttons
        /// </summary>
        public string Suffix { get; set; } = string.Empty;

		public RecordStatusBar()
		{
			this.SetStyle(ControlStyles.ResizeRedraw | ControlStyles.SupportsTransparentBackColor | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer, true);
		}

        #region " Private Functions "

        /// <summary>
        /// Returns the first item whose region holds the point. Regions have zero width until the
        /// first paint lays items out, so nothing is found before then.
        /// </summary>
        private RecordStatusBarItem GetItemAtLocation(Point pt)
		{
            foreach (RecordStatusBarItem item in Items.Values)
			{
				if (item.Region.Contains(pt))
					return item;
			}
			return null;
		}

        /// <summary>
        /// Repaints only when the hovered item actually changes, so mouse moves within one item
        /// cause no redraw.
        /// </summary>
        private void SetItemOver(RecordStatusBarItem item)
		{
			if (!object.ReferenceEquals(_itemOver, item)) {
				_itemOver = item;
				this.Invalidate();
			}
		}

		#endregion

		#region " Protected Functions "

		protected override void OnMouseClick(MouseEventArgs e)
		{
			base.OnMouseClick(e);
			// Clicking the already selected item, or empty space, leaves the selection alone and
			// raises nothing.
			if (_itemOver != null && (!object.ReferenceEquals(_itemOver, _itemSelected)))
			{
				_itemSelected = _itemOver;
				this.Invalidate();
                Changed?.Invoke(this);
			}
        }

        protected override void OnMouseDown(MouseEventArgs e)
		{
			base.OnMouseDown(e);
			_isMouseDown = true;
			this.Invalidate();
		}

		protected override void OnMouseLeave(EventArgs e)
		{
			base.OnMouseLeave(e);
			SetItemOver(null);
		}

		protected override void OnMouseMove(MouseEventArgs e)
		{
			base.OnMouseMove(e);
			SetItemOver(GetItemAtLocation(e.Location));
		}

		protected override void OnMouseUp(MouseEventArgs e)
		{
			base.OnMouseUp(e);
			_isMouseDown = false;
			this.Invalidate();
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint(e);
			e.Graphics.SmoothingMode = SmoothingMode.AntiAlias;

			int intX = 0;
			int intWidth;

			Font ActiveFont;
			// Bold copy of the control font for the selected item; it is built on each paint and
			// disposed in the finally block.
			ActiveFont = new Font(this.Font, FontStyle.Bold);

			try
			{
                foreach (RecordStatusBarItem item in Items.Values)
                {
                    // calculate the buttom width
                    SizeF MeasuredSize = e.Graphics.MeasureString(item._Text, (object.ReferenceEquals(item, _itemSelected)) ? ActiveFont : this.Font);
                    // Width is 8 plus the text width, truncated, plus image width and 4 when there
                    // is an image. Text 40.6 wide with a 16-pixel image gives 48 + 20 = 68, and
                    // the next item starts 4 pixels past this one's right edge. The selected item
                    // is measured in bold, so it widens when selected.
                    intWidth = (int)(8 + MeasuredSize.Width);
                    if (item._Image != null) intWidth += item._Image.Width + 4;

                    item.Region.Width = intWidth;
                    item.Region.X = intX;

                    // A disabled control still draws its selected item as enabled, and only the
                    // hovered item can show as pressed.
                    ControlRenderHelper.DrawCombo(e.Graphics, item.Region,
                        ControlRenderHelper.RowListStyleFromFlags(
                            object.ReferenceEquals(item, _itemOver),
                            (this.Enabled == true) || object.ReferenceEquals(item, _itemSelected),
                            object.ReferenceEquals(item, _itemOver) && _isMouseDown, object.ReferenceEquals(item, _itemSelected), false),
                            item._Image, item._Text,
                            (object.ReferenceEquals(item, _itemSelected)) ? ActiveFont : this.Font);
                    intX = item.Region.Right + 4;

                }

                if (!string.IsNullOrEmpty(Suffix))
                {
                    // draw the suffix
                    var rect = new Rectangle(intX, 0, this.Width, this.Height);

                    // Regular-style copy of the bold font, which gives the control font's family
                    // and size.
                    using (var suffixFont = new Font(ActiveFont, FontStyle.Regular))
                    {
                        using (var format = new StringFormat())
                        {
                            format.LineAlignment = StringAlignment.Center;

                            e.Graphics.DrawString(Suffix, suffixFont, Brushes.Black, rect, format);
                        }

                    }
                }
			}
			finally
			{
				ActiveFont.Dispose();
			}
		}

		protected override void OnResize(EventArgs e)
		{
			base.OnResize(e);
			this.Invalidate();
		}

		#endregion

		#region " Public Functions "

        /// <summary>
        /// Keyed by item key; painting and hit testing walk it in its enumeration order.
        /// </summary>
        public Dictionary<String, RecordStatusBarItem> Items = new Dictionary<String, RecordStatusBarItem>();

        public RecordStatusBarItem AddItem(string Key, string Text, Color Color, Image Image)
		{
            var item = new RecordStatusBarItem(Key, Text, Color, Image);
            // Dictionary.Add throws ArgumentException for a key that is already present.
            Items.Add(Key, item);
			// Item height is set once, from the client height at the time the item is added; X and
			// Width come later from painting.
			item.Region.Height = this.ClientSize.Height;

			this.Invalidate();
			return item;
		}

        /// <summary>
        /// An unknown key clears the selection rather than keeping the old one.
        /// </summary>
        public void SelectItem(string key)
        {
            if (Items.ContainsKey(key))
            {
                SelectedItem = Items[key];
            } else
            {
                SelectedItem = null;
            }
        }

		#endregion

        #region " Public Properties"


		public int ButtonBorderWidth {
			get { return _intButtonBorderWidth; }
			set { _intButtonBorderWidth = value; }
		}

        public RecordStatusBarItem SelectedItem
		{
			get{ return _itemSelected; }

			set {
				// Setting the same item again causes no repaint.
				if (object.ReferenceEquals(value,_itemSelected)) return;
				_itemSelected = value;
				this.Invalidate();
			}
		}

        public string SelectedKey
        {
            get
            {
                // Null when nothing is selected.
                return (_itemSelected == null) ? null : _itemSelected.Key;
            }
        }



        #endregion

    }

    /// <summary>
    /// Data for one bar entry. Its Region belongs to RecordStatusBar, which sets the height on add
    /// and the position on every paint.
    /// </summary>
    public class RecordStatusBarItem
    {
        internal String _Key;
        internal String _Text;
        internal Color _Color;
        internal Image _Image;

        /// <summary>
        /// A field rather than a property, so the bar can change X and Width on the stored
        /// rectangle directly.
        /// </summary>
        internal Rectangle Region;

        public RecordStatusBarItem(string Key, string Text, Color Color, Image Image)
        {
            _Key = Key;
            _Text = Text;
            _Color = Color;
            _Image = Image;
        }

        #region " Public Properties "

        public Color Color
        {
            get
            {
                return _Color;
            }
            set
            {
                _Color = value;
            }
        }

        public Image Image
        {
            get
            {
                return _Image;
            }

            set
            {
                _Image = value;
            }
        }

        public String Key
        {
            get
            {
                return _Key;
            }
        }

        public String Text
        {
            get
            {
                return _Text;
            }

            set
            {

                _Text = value;
            }
        }

        #endregion
    }
}
