/*
 * Draws a list of labelled checkboxes laid out in columns that fill downward and then continue to
 * the right, with a horizontal scrollbar that moves one column per step. DoLayout measures each
 * item, stores its region in content coordinates, records each column's left offset in colOffset
 * and sets the scrollbar range. Scroll_ValueChanged turns the scroll value into _xOffset, which
 * ToScreen subtracts for both painting and hit testing. Releasing the mouse over an item toggles
 * it and raises SelectionChanged. AddRange and resizing run DoLayout, while AddItem and Clear do
 * not.
 */
using SYTAREX.UI.Extensions;
using SYTAREX.UI.Properties;
using System.Collections.Generic;
using System.ComponentModel.Design;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;
using System.Windows.Forms;


namespace SYTAREX.UI.Lists
{
    public class CheckedListBox : UserControl
    {
        public event SimpleEventHandler SelectionChanged;

        /// <summary>
        /// List order is both the layout order and the order of SelectedItems.
        /// </summary>
        List<CheckedListBoxItem> _items = new List<CheckedListBoxItem>();

        private bool _isMouseDown;
        private Point _ptMouse = Point.Empty;
        private Image _itemImage;

        /// <summary>
        /// The left edge of each column minus 2, in content coordinates, indexed by scroll value.
        /// </summary>
        List<int> colOffset = new List<int>();

        public CheckedListBox()
        {
            SetStyle(
                ControlStyles.SupportsTransparentBackColor |
                ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer, true);

            this.BorderStyle = BorderStyle.FixedSingle;

            // The scrollbar is docked at the bottom, and both DoLayout and OnPaint subtract its
            // height from the usable area.
            scroll = new HScrollBar();
            scroll.Dock = DockStyle.Bottom;
            scroll.ValueChanged += Scroll_ValueChanged;
            Controls.Add(scroll);
        }

        /// <summary>
        /// Does not lay out or repaint, so the new item gets its position only when DoLayout next
        /// runs.
        /// </summary>
        public CheckedListBoxItem AddItem(string Text, bool Checked = false)
        {
            CheckedListBoxItem item = new CheckedListBoxItem();
            item.Text = Text;
            item.Checked = Checked;
            _items.Add(item);
            return item;
        }

        public void AddRange(IEnumerable<string> items)
        {
            // A null sequence is ignored. Duplicate texts are added as separate items.
            if (items == null) return;

            foreach (string item in items)
            {
                AddItem(item, false);
            }

            DoLayout();
        }

        public void Clear()
        {
            _items.Clear();
        }

        /// <summary>
        /// Returns the Checked state of the first item whose text matches, or false when no item
        /// matches.
        /// </summary>
        public bool IsSelected(string text)
        {
            foreach (CheckedListBoxItem item in _items)
            {
                if (item.Text == text)
                {
                    return item.Checked;
                }
            }

            return false;
        }

        public Image ItemImage
        {
            get
            {
                return _itemImage;
            }
            set
            {
                _itemImage = value;
            }
        }

        /// <summary>
        /// The getter builds a new list of checked texts. The setter checks exactly the items whose
        /// text appears in the value and unchecks all others, so the value must not be null.
        /// </summary>
        public IEnumerable<string> SelectedItems
        {
            get
            {
                List<string> items = new List<string>();

                foreach (CheckedListBoxItem item in _items)
                {
                    if (item.Checked)
                    {
                        items.Add(item.Text);
                    }
                }

                return items;
            }
            set
            {
                foreach (CheckedListBoxItem item in _items)
                {
                    item.Checked = value.Contains(item.Text);
                }

                Invalidate();
            }
        }

        /// <summary>
        /// The row height is the measured height of "Mj" plus 4, with a minimum of 19. Each item's
        /// width is its text width plus 4, plus 18 for the checkbox, plus the image width. Items
        /// stack with 2-pixel gaps. After placing an item, if the next slot's bottom would pass the
        /// top of the scrollbar, a new column starts 10 pixels to the right of the widest item.
        /// With a client height of 100 and a scrollbar height of 17, the limit is 83, so with h =
        /// 19 the items sit at y = 3, 24 and 45, and the next slot, whose bottom is 85, starts a
        /// new column.
        /// </summary>
        public void DoLayout()
        {
            using (Graphics g = Graphics.FromHwnd(Handle))
            {
                int h = 18;
                int i = 1;
                int w = 0;
                float colWidth = 0;
                int totalWidth = 0;
                colOffset.Clear();

                SizeF size;

                int itemImageWidth = _itemImage == null ? 0 : _itemImage.Width;

                size = g.MeasureString("Mj", Font);
                h = (int)size.Height + 4;
                if (h < 19)
                {
                    h = 19;
                }

                Rectangle r = new Rectangle(2, 3, 0, h);

                foreach (CheckedListBoxItem item in _items)
                {
                    size = g.MeasureString(item.Text, Font);
                    r.Width = (int)size.Width + 4 + 18 + itemImageWidth;

                    if (r.Width > colWidth) colWidth = r.Width;

                    item.region = r;
                    r.Y += h + 2;

                    if (r.Bottom > (ClientSize.Height) - scroll.Height)
                    {
                        colOffset.Add(r.X - 2);

                        // w counts breaks where the current right edge plus 20 passes the control
                        // width, and it caps the scroll range later.
                        if ((r.Right + 20) > Width)
                        {
                            w++;
                        }
                        r.Y = 3;
                        r.X += (int)colWidth + 10;
                        i++;
                        totalWidth += (int)colWidth + 10;
                        colWidth = 0;
                    }
                }

                // Adds one more offset for the column in progress when the loop ends.
                colOffset.Add(r.X - 2);
                if ((r.Right + 20) > Width)
                {
                    w++;
                }

                totalWidth += (int)colWidth + 2;

                if (totalWidth > ClientSize.Width)
                {
                    // Capping at colOffset.Count - 1 keeps every scroll value a valid index into
                    // colOffset.
                    scroll.Maximum = System.Math.Min(w, colOffset.Count - 1);
                    scroll.Minimum = 0;
                    scroll.SmallChange = 1;
                    scroll.LargeChange = 1;
                    scroll.Enabled = true;
                }
                else
                {
                    // Content that fits resets the scroll to the first column and turns the
                    // scrollbar off.
                    scroll.Value = 0;
                    _xOffset = 0;
                    scroll.Enabled = false;
                }
            }

            Invalidate();
        }

        /// <summary>
        /// Only X is shifted, because the list scrolls horizontally only.
        /// </summary>
        private Rectangle ToScreen(Rectangle rect)
        {
            Rectangle r = rect;

            r.X -= _xOffset;

            return r;
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            Graphics g = e.Graphics;
            var r = this.ClientRectangle;
            // Leaves out the strip covered by the docked scrollbar.
            r.Height -= scroll.Height + 1;

            g.FillRectangle(System.Drawing.Brushes.White, r);

            int itemImageWidth = _itemImage == null ? 0 : _itemImage.Width;

            g.SmoothingMode = SmoothingMode.AntiAlias;

            using (StringFormat sf = new StringFormat())
            {
                sf.LineAlignment = StringAlignment.Center;
                foreach (CheckedListBoxItem item in _items)
                {
                    Rectangle r1 = ToScreen(item.region);

                    // A pressed look appears when the button is down inside the item and a hover
                    // look when the pointer is only over it. Otherwise a checked item gets a grey
                    // box.
                    if (_isMouseDown && r1.Contains(_ptMouse))
                    {
                        ControlRenderHelper.DrawToolButton(g, r1, null, true, _isMouseDown && r1.Contains(_ptMouse));
                    }
                    else if (r1.Contains(_ptMouse))
                    {
                        ControlRenderHelper.DrawToolButton(g, r1, null, true, false);
                    }
                    else if (item.Checked)
                    {
                        g.DrawBox(r1, Color.WhiteSmoke, Color.Gray, 3f);
                    }

                    Rectangle r2 = r1.NudgeLeftSide(2);
                    r2.Y += 1;

                    if (item.Checked)
                    {
                        g.DrawImageCenterLeft(Resources.BoxChecked, r2);
                    }
                    else
                    {
                        g.DrawImageCenterLeft(Resources.BoxUnChecked, r2);
                    }

                    // The 18 matches the checkbox width that DoLayout adds to every item.
                    Rectangle textRect = r1.NudgeLeftSide(18);

                    if (_itemImage != null)
                    {
                        g.DrawImageCenterLeft(_itemImage, textRect);
                        textRect = textRect.NudgeLeftSide(itemImageWidth);
                    }

                    g.DrawString(item.Text, Font, System.Drawing.Brushes.Black, textRect, sf);
                }
            }

            g.ResetClip();
        }

        HScrollBar scroll;

        private int _xOffset;

        void Scroll_ValueChanged(object sender, System.EventArgs e)
        {
            // Because the offset comes from the column table, each scroll step jumps by one whole
            // column rather than by pixels.
            _xOffset = colOffset[scroll.Value];

            Invalidate();
        }

        #region Actions

        protected override void OnMouseLeave(System.EventArgs e)
        {
            base.OnMouseLeave(e);
            _ptMouse = Point.Empty;
            Invalidate();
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

            // Hit testing uses the same screen-shifted regions as painting, so a click always
            // matches the item drawn under the pointer.
            var item = IsMouseOverItem(e.Location);

            if (item != null)
            {
                item.Checked = !item.Checked;
                SelectionChanged?.Invoke(this);
            }
            Invalidate();
        }

        protected override void OnResize(System.EventArgs e)
        {
            base.OnResize(e);
            // Column breaks depend on the client height, so every resize lays the items out again.
            DoLayout();
        }

        private CheckedListBoxItem IsMouseOverItem(Point location)
        {
            foreach (CheckedListBoxItem listItem in _items)
            {
                Rectangle r = ToScreen(listItem.region);

                if (r.Contains(location))
                {
                    return listItem;
                }
            }

            return null;
        }

        #endregion
    }
}
