/*
 * An owner-drawn, one-line control that builds a sort list and returns it as "Name ASC, Other
 * DESC" through OrderBy. Fields are registered by name in _colFields, and the chosen sort entries
 * are kept in order in _colItems. OnPaint lays out the optional Text caption, then each entry,
 * then an add glyph from left to right, and stores the rectangle of each one. OnMouseUp hit-tests
 * against those stored rectangles, so clicks rely on the last paint. Clicking an entry's arrow
 * flips its direction, clicking the rest of an entry opens a menu to swap its field or remove it,
 * and clicking the add glyph opens a menu of unused fields; user edits raise Changed.
 */
using SYTAREX.UI.Properties;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Text;
using System.Windows.Forms;

namespace SYTAREX.UI.Graphite
{
    public class OrderBuilder : Control
    {
        /// <summary>
        /// Set on every paint. It is zero-sized when no unused field remains, so it then contains
        /// no point.
        /// </summary>
        private Rectangle _rectAdd;
        private ContextMenuStrip _menuFields;

        /// <summary>
        /// Null while the menu is adding a new entry; when set, a menu choice replaces or removes
        /// this entry.
        /// </summary>
        internal OrderBuilderItem _selectedItem;
        private Dictionary<string, OrderBuilderField> _colFields = new Dictionary<string, OrderBuilderField>();
        private List<OrderBuilderItem> _colItems = new List<OrderBuilderItem>();
        /// <summary>
        /// Cleared the first time an entry is added from the menu, which hides the hint text for
        /// good.
        /// </summary>
        private bool _blnShowStartupHelp = true;

        public OrderBuilder()
        {
            SetStyle(
                ControlStyles.ResizeRedraw |
                ControlStyles.Selectable |
                ControlStyles.SupportsTransparentBackColor |
                ControlStyles.AllPaintingInWmPaint |
                ControlStyles.OptimizedDoubleBuffer
                ,
                true);
            base.Text = string.Empty;

            // Minimum and maximum heights of 24 pin the control to a single 24-pixel row.
            MaximumSize = new System.Drawing.Size(10000, 24);
            MinimumSize = new System.Drawing.Size(24, 24);
            Height = 24;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                // The menu is created only on the first click that needs it, so it may still be
                // null here.
                _menuFields?.Dispose();
            }
            base.Dispose(disposing);
        }

        public event SimpleEventHandler Changed;

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);

            // The brush and pen created here are disposed once the frame is drawn.
            using (SolidBrush b = new SolidBrush(Color.FromArgb(232, 232, 232)))
            using (Pen p = new Pen(Color.FromArgb(168, 168, 168)))
            {
                e.Graphics.FillRectangle(b, ClientRectangle);
                e.Graphics.DrawRectangle(p, 0, 0, Width - 1, Height - 1);
            }

            // X is the running left edge. For example, a caption measuring 50 px moves X from 3 to
            // 59, and each entry then advances X by its width plus 3.
            int X = 3;
            if (Text.Length > 0)
            {
                using (Font f = new Font("Tahoma", 9))
                {
                    SizeF szf = e.Graphics.MeasureString(Text, f);
                    e.Graphics.DrawString(Text, f, Brushes.Black, 3, 4);
                    X += (int)szf.Width + 3 + 3;
                }
            }

            foreach (OrderBuilderItem item in _colItems)
            {
                item.Paint(e.Graphics, X);
                X += item.rect.Width + 3;
            }

            // The add glyph is drawn while unused fields remain, and also when no field is
            // registered at all; in that case the menu has nothing to show.
            if (_colFields.Count > _colItems.Count || _colFields.Count == 0)
            {
                _rectAdd = new Rectangle(X, 3, 17, 17);
                using (Bitmap bmpAdd = Resources.OrderBuilderAdd)
                    e.Graphics.DrawImage(bmpAdd, _rectAdd, new Rectangle(0, 0, 17, 17), GraphicsUnit.Pixel);
            }
            else
            {
                _rectAdd = new Rectangle(X, 3, 0, 0);
            }

            // Draws a Marlett glyph, then the hint, just to the right of the add glyph.
            if (_blnShowStartupHelp)
            {
                using (Font f = new Font("Tahoma", 8))
                using (Font fm = new Font("Marlett", 10))
                {
                    e.Graphics.DrawString("3", fm, Brushes.DimGray, _rectAdd.Right, _rectAdd.Top + 2);
                    e.Graphics.DrawString("Click the add to add a field to sort", f, Brushes.DimGray, _rectAdd.Right + 9, _rectAdd.Top + 2);
                }
            }
        }

        [System.ComponentModel.Browsable(true), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
        [System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible)]
        [System.ComponentModel.Bindable(true)]
        public override string Text
        {
            get
            {
                return base.Text;
            }
            set
            {
                // Invalidate repaints the caption and shifts every entry after it.
                base.Text = value;
                Invalidate();
            }
        }

        /// <summary>
        /// Joins each entry's "Name ASC" or "Name DESC" with ", " in list order; returns an empty
        /// string when there are no entries.
        /// </summary>
        public string OrderBy
        {
            get
            {
                StringBuilder sb = new StringBuilder();

                foreach (OrderBuilderItem item in _colItems)
                {
                    if (sb.Length > 0)
                    {
                        sb.Append(", ");
                    }
                    sb.Append(item.OrderBy);
                }

                return sb.ToString();
            }
        }

        /// <summary>
        /// Dictionary.Add throws on a repeated name; an empty caption becomes the name in
        /// OrderBuilderField.
        /// </summary>
        public void AddField(string Name, string Caption = "")
        {
            OrderBuilderField _field = new OrderBuilderField(Name, Caption);
            _colFields.Add(Name, _field);
        }

        /// <summary>
        /// Unknown names and fields already in the list are ignored, so a field is listed at most
        /// once. Changed is not raised.
        /// </summary>
        public void AddCriteria(string FieldName, bool DESC = false)
        {
            OrderBuilderField _field;
            if (!_colFields.TryGetValue(FieldName, out _field))
            {
                return;
            }

            if (FieldInUse(_field))
            {
                return;
            }

            _colItems.Add(new OrderBuilderItem(_field, DESC));
        }

        /// <summary>
        /// Compares by reference against the registered instance.
        /// </summary>
        private bool FieldInUse(OrderBuilderField field)
        {
            foreach (OrderBuilderItem item in _colItems)
            {
                if (Object.ReferenceEquals(item.Field, field))
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Entries already in the list keep their field objects.
        /// </summary>
        public void ClearFields()
        {
            _colFields.Clear();
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            // Reset first, so a click on the add glyph opens the menu in add mode.
            _selectedItem = null;

            foreach (OrderBuilderItem item in _colItems)
            {
                // OrderRect is the left 13 pixels of rect, so it must be tested before rect or the
                // arrow could never be hit.
                if (item.OrderRect.Contains(e.Location))
                {
                    item.DESC = !item.DESC;
                    Invalidate();
                    RaiseChanged();
                    return;
                }
                else if (item.rect.Contains(e.Location))
                {
                    _selectedItem = item;
                    ShowPopupMenu(item.rect);
                    return;
                }
            }

            if (_rectAdd.Contains(e.Location))
            {
                ShowPopupMenu(_rectAdd);
            }
        }

        /// <summary>
        /// The single menu is rebuilt on every open and lists only unused fields. Remove is added
        /// only when an entry was clicked, and nothing is shown when the list ends up empty.
        /// </summary>
        private void ShowPopupMenu(Rectangle rect)
        {
            if (_menuFields == null)
            {
                _menuFields = new ContextMenuStrip();
            }
            _menuFields.Items.Clear();

            ToolStripMenuItem mi;
            foreach (OrderBuilderField field in _colFields.Values)
            {
                if (!FieldInUse(field))
                {
                    mi = new ToolStripMenuItem(field.Caption, null, OrderBuilderFieldClicked);
                    mi.Tag = field;
                    _menuFields.Items.Add(mi);
                }
            }

            if (_selectedItem != null)
            {
                _menuFields.Items.Add(new ToolStripSeparator());
                mi = (ToolStripMenuItem)_menuFields.Items.Add("Remove Item", Resources.SortArrowRemove, RemoveItemClicked);
            }
            if (_menuFields.Items.Count > 0)
            {
                // The menu opens at the top-left corner of the clicked rectangle, in this
                // control's coordinates.
                _menuFields.Show(this, rect.Location);
            }
        }

        private void RemoveItemClicked(object sender, EventArgs e)
        {
            _colItems.Remove(_selectedItem);
            _selectedItem = null;
            Invalidate();
            RaiseChanged();
        }

        private void OrderBuilderFieldClicked(object sender, EventArgs e)
        {
            OrderBuilderField field = (OrderBuilderField)(sender as ToolStripMenuItem).Tag;

            // Adding always starts in ascending order; replacing keeps the entry's existing
            // direction.
            if (_selectedItem == null)
            {
                _colItems.Add(new OrderBuilderItem(field, false));
                _blnShowStartupHelp = false;
            }
            else
            {
                _selectedItem.Field = field;
            }

            Invalidate();
            RaiseChanged();
        }

        private void RaiseChanged()
        {
            if (Changed != null)
            {
                Changed(this);
            }
        }

    }

    /// <summary>
    /// A sortable field name with a display caption; an empty caption falls back to the name.
    /// </summary>
    public class OrderBuilderField
    {
        public string Name = string.Empty;
        public string Caption = string.Empty;

        public OrderBuilderField(string Name, string Caption = "")
        {
            if (Caption.Length == 0)
            {
                Caption = Name;
            }
            this.Name = Name;
            this.Caption = Caption;

        }

        public string OrderByName
        {
            get
            {
                return string.Format("{0}", Name);
            }
        }
    }

    /// <summary>
    /// One sort entry. Its rect is filled in by Paint and read by OrderBuilder's hit-testing.
    /// </summary>
    class OrderBuilderItem
    {
        internal bool DESC = false;
        internal OrderBuilderField Field = null;
        internal Rectangle rect;

        public OrderBuilderItem(OrderBuilderField Field, bool DESC = false)
        {
            this.Field = Field;
            this.DESC = DESC;
        }

        /// <summary>
        /// Draws a combo-like frame from three slices of one bitmap: a 7-pixel left cap taken from
        /// x 0, a middle stretched from the single column at x 6, and a 12-pixel right cap taken
        /// from x 8. The arrow is drawn at +6 and the caption at +16.
        /// </summary>
        public void Paint(Graphics g, int X)
        {
            //Measure the text, draw the image, then draw the text...
            using (Font f = new Font("Tahoma", 9))
            {
                using (StringFormat sf = new StringFormat())
                {
                    sf.LineAlignment = StringAlignment.Center;
                    sf.Alignment = StringAlignment.Center;

                    SizeF sz = g.MeasureString(Field.Caption, f);
                    // Width is the caption width plus 24 pixels for the arrow and the right cap;
                    // for example, a caption measuring 40 px gives a 64 by 20 rectangle starting
                    // at y 3.
                    rect = new Rectangle(X, 3, (int)sz.Width + 24, 20);

                    Bitmap orderBuilderCombo = Resources.OrderBuilderCombo;
                    g.DrawImage(orderBuilderCombo, new Rectangle(X + 7, rect.Top, rect.Width - 7 - 12, 17), new Rectangle(6, 0, 1, 17), GraphicsUnit.Pixel);
                    g.DrawImage(orderBuilderCombo, rect.Left, rect.Top, new Rectangle(0, 0, 7, 17), GraphicsUnit.Pixel);
                    g.DrawImage(orderBuilderCombo, new Rectangle(rect.Right - 12, rect.Top, 12, 17), new Rectangle(8, 0, 12, 17), GraphicsUnit.Pixel);
                    orderBuilderCombo.Dispose();

                    if (DESC)
                    {
                        using (Bitmap bmpArrow = Resources.SortArrowDESC) g.DrawImage(bmpArrow, rect.Left + 6, rect.Top + 5);
                    }
                    else
                    {
                        using (Bitmap bmpArrow = Resources.SortArrowAsc) g.DrawImage(bmpArrow, rect.Left + 6, rect.Top + 4);
                    }
                    g.DrawString(Field.Caption, f, Brushes.Black, rect.Left + 16, rect.Top + 1);
                }
            }

        }

        public string OrderBy
        {
            get
            {
                if (DESC)
                {
                    return string.Format("{0} DESC", Field.Name);
                }
                else
                {
                    return string.Format("{0} ASC", Field.Name);
                }
            }
        }

        /// <summary>
        /// The 13 by 17 area at the left of rect, where the direction arrow sits; a click there
        /// toggles DESC.
        /// </summary>
        public Rectangle OrderRect
        {
            get
            {
                return new Rectangle(rect.X, rect.Y, 13, 17);
            }
        }
    }
}
