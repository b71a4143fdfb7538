/*
 * A user control that shows its Value as a comma-joined string and, when clicked, opens a popup
 * holding a checkbox list view. Value is the state shared by both sides. ListToValue rewrites it
 * whenever an item's check changes, and ValueToList applies it back to the checkboxes just before
 * each open, so a Value set in code appears as checks. The popup is built on the first open and
 * then reused. Painting draws a combo with the current text and the hover and pressed flags.
 */
using SYTAREX.UI.Popups;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace SYTAREX.UI.Lists
{
    [Designer(typeof(GalleryComboDesigner))]
    public class DropDownListView : UserControl
    {
        /// <summary>
        /// When true, a click does not open the drop-down, but it still closes one that is already
        /// open, because OnClick checks visibility first.
        /// </summary>
        public bool ReadOnly;
        /// <summary>
        /// Height in pixels given to the list view on each open. The width always follows the
        /// control's current width.
        /// </summary>
        int _dropDownHeight = 400;
        private bool _isMouseDown;
        private bool _isMouseOver;

        /// <summary>
        /// Stays null until the first ShowDropDown call, which is why Dispose and OnClick test it
        /// before use.
        /// </summary>
        SYTAREX.UI.Popups.Popup _dropDown;

        private ListView _listView;

        String _value = string.Empty;

        public DropDownListView()
        {
            // ResizeRedraw repaints the whole control on resize so the drawn combo stretches with
            // it.
            this.SetStyle(ControlStyles.ResizeRedraw | ControlStyles.DoubleBuffer | ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint, true);
            InitializeComponent();
            _listView = new ListView();
            _listView.View = View.List;
            _listView.CheckBoxes = true;
            _listView.ItemChecked += ListItemChecked;

            // These replace the sizes from InitializeComponent. The minimum width becomes 100, and
            // the height is held at 23 because the maximum height equals the minimum height.
            MinimumSize = new Size(100, 23);
            MaximumSize = new Size(2000, MinimumSize.Height);
        }

        private void ListItemChecked(object sender, ItemCheckedEventArgs e)
        {
            ListToValue();
            Invalidate();
        }

        protected override void Dispose(bool disposing)
        {
            base.Dispose(disposing);

            _listView.ItemChecked -= ListItemChecked;
            if (disposing)
            {
                if (_dropDown != null)
                {
                    _dropDown.Dispose();
                }
                _listView.Dispose();
            }
        }

        private void InitializeComponent()
        {
            this.SuspendLayout();
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.BackColor = System.Drawing.SystemColors.Window;
            this.Cursor = System.Windows.Forms.Cursors.Arrow;
            this.MaximumSize = new System.Drawing.Size(2000, 23);
            this.MinimumSize = new System.Drawing.Size(21, 23);
            this.Name = "DropDownListView";
            this.Size = new System.Drawing.Size(392, 21);
            this.ResumeLayout(false);

        }

        public int DropDownHeight
        {
            get { return _dropDownHeight; }
            set { _dropDownHeight = value; }
        }

        [Browsable(false)]
        public ListView List
        {
            get { return _listView; }
        }

        /// <summary>
        /// The setter only repaints. The checkboxes pick up a new value on the next open, through
        /// ValueToList.
        /// </summary>
        public String Value
        {
            get
            {
                return _value;
            }
            set
            {
                _value = value;
                Invalidate();
            }
        }

        /// <summary>
        /// Adds an unchecked, text-only item and leaves Value unchanged.
        /// </summary>
        public void Add(String text)
        {
            List.Items.Add(text);
        }

        /// <summary>
        /// For example, items A, B and C with A and C checked give "A,C", with no spaces. When
        /// nothing is checked the result is an empty string.
        /// </summary>
        private void ListToValue()
        {
            var list = new List<String>();
            foreach (ListViewItem item in _listView.Items)
            {
                if (item.Checked)
                {
                    list.Add(item.Text);
                }
            }
            Value = String.Join(",", list);
        }

        private void ValueToList()
        {
            // Empty entries are dropped, so "A,,C" yields A and C. Matching is by exact item text.
            // The split is taken before the loop, so check changes made inside the loop do not
            // alter which items are matched.
            var list = new List<String>(Value.Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries));
            foreach (ListViewItem item in _listView.Items)
            {
                item.Checked = list.Contains(item.Text);
            }
        }

        private void ShowDropDown()
        {
            // The size is set on every open so that width and DropDownHeight changes take effect.
            _listView.Size = new Size(Width, _dropDownHeight);
            if (_dropDown == null)
            {
                _dropDown = new Popup(_listView);
            }
            ValueToList();
            // The popup is placed at (0, Height) relative to this control, directly under it.
            _dropDown.Show(this, 0, Height);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            ControlRenderHelper.DrawCombo(
                e.Graphics,
                ClientRectangle,
                ControlRenderHelper.StyleFromFlags(_isMouseOver, Enabled, _isMouseDown, false, false),
                null,
                _value,
                Font,
                true,
                StringAlignment.Near);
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

            _isMouseDown = true;

            Invalidate();
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);

            _isMouseDown = false;

            Invalidate();
        }

        protected override void OnClick(EventArgs e)
        {
            // A click on an open drop-down closes it and stops there, so repeated clicks toggle
            // it.
            if (_dropDown != null && _dropDown.Visible)
            {
                _dropDown.Close();
                return;
            }
            if (ReadOnly)
            {
                return;
            }
            ShowDropDown();
        }
    }
}
