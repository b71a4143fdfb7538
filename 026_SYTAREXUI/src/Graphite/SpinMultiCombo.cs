/*
 * Multi-select variant of the combo: the drop-down menu shows checkable items, and the box shows
 * every selected item's text joined with ", ". Clicking an item flips its tick. The whole
 * selection is then rebuilt from all ticked items in menu order and written through Values and
 * ValueTags before Changed is raised. Values holds display texts and ValueTags holds the matching
 * tags; the ValueTags setter recomputes Values from the menu, while the Values setter leaves the
 * tags alone. Value and ValueTag are string views of these lists, joined and split on ", ", and
 * ticks are refreshed from the lists each time the menu opens.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing;
using System.Linq;
using System.Web;
using System.Windows.Forms;
using SYTAREX.UI.Extensions;

using SYTAREX.UI;
using SYTAREX.UI;
namespace SYTAREX.UI.Graphite
{
    [Designer(typeof(SpinSliderDesigner))]
    public class SpinMultiCombo : UserControl
    {
        private const int PAD = 2;

        private CaptionAlignments _captionAlignment;
        private SpinComboDisplayModes _Mode;
        private int _captionWidth = 61;
        private int _comboWidth = 100;
        private ContentSizeModes _contentSizeMode = ContentSizeModes.Combo;
        private bool _showUnits = true;
        private ContentAlignment _textAlign = ContentAlignment.MiddleLeft;
        private int _unitWidth = 45;
        /// <summary>
        /// Texts of the selected items; the Values setter replaces this as a whole list, and this
        /// class never edits it in place.
        /// </summary>
        private List<string> _values = new List<string>();
        /// <summary>
        /// Tags of the selected items, kept alongside the texts; a ticked item without a tag adds
        /// null here.
        /// </summary>
        private List<object> _valueTags= new List<object>();
        private ContentAlignment _valueTextAlign = ContentAlignment.MiddleCenter;
        private ContextMenuStrip menu = new ContextMenuStrip();

        public SpinMultiCombo()
            : base()
        {
            this.SetStyle(ControlStyles.ResizeRedraw | ControlStyles.Selectable | ControlStyles.SupportsTransparentBackColor | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer, true);
            this.MinimumSize = new Size(100, 15);
            this.MaximumSize = new Size(99100, 15);
            this.Padding = new Padding(0, 0, 47, 0);
            this.menu.Name = "menu";
            this.menu.ShowImageMargin = true;
            this.menu.ShowItemToolTips = false;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                // The menu was created without a components container, so it is disposed here
                // along with the control.
                menu?.Dispose();
            }
            base.Dispose(disposing);
        }

        public event EventHandler Changed;

        private void MenuItemClicked(object sender, EventArgs e)
        {
            // Every menu item must be a ToolStripMenuItem, because this cast and the loop below
            // cast each item.
            ToolStripMenuItem mnu = (ToolStripMenuItem)sender;
            mnu.Checked = !mnu.Checked;
            List<string> _values2 = new List<string>();
            List<object> _valueTags2 = new List<object>();
            // Building new lists from the menu keeps the selection in menu order, whatever order
            // the items were ticked in.
            foreach (ToolStripMenuItem m in this.MenuItems)
            {
                if (m.Checked)
                {
                    _values2.Add(m.Text);
                    _valueTags2.Add(m.Tag);
                }
            }

            // Values goes first because the ValueTags setter rebuilds Values from the menu and
            // keeps an untagged item only if its text is already in Values. If ValueTags ran
            // first, an untagged item that had just been ticked would be dropped.
            this.Values = _values2;
            this.ValueTags = _valueTags2;

            this.Invalidate();
            // Changed is raised on every click, including one that clears the last tick.
            this.Changed?.Invoke(this, new EventArgs());
        }

        protected override void OnMouseClick(MouseEventArgs e)
        {
            // Readout returns before the base call, so neither the menu nor MouseClick handlers
            // respond.
            if (_Mode == SpinComboDisplayModes.Readout)
            {
                return;
            }
            base.OnMouseClick(e);
            Rectangle r = RectSpinner;
            if (r.Contains(e.Location))
            {
                foreach(ToolStripMenuItem m in this.MenuItems)
                {
                    // Ticks are refreshed from the current values just before showing the menu,
                    // because Values may have been set in code since the last open.
                    m.Checked = _values.Contains(m.Text) || (m.Tag != null && _valueTags.Contains(m.Tag.ToString()));
                }
                menu.Show(this.PointToScreen(new Point(r.X, r.Bottom)));
            }
        }

        /// <summary>
        /// Tag defaults to null here, unlike in SpinCombo. An item with a null Tag is found by its
        /// text, never by a tag.
        /// </summary>
        public ToolStripMenuItem AddMenuItem(string Name, object Tag = null)
        {
            ToolStripMenuItem m = new ToolStripMenuItem(Name, null, new EventHandler(this.MenuItemClicked));
            m.Tag = Tag;
            this.menu.Items.Add(m);
            return m;
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            Graphics g = e.Graphics;
            g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;

            Rectangle rr = RectSpinner;
            // The caption runs from x 3 to 2 pixels before the box.
            Rectangle rcLabel = new Rectangle(PAD+1, 0, rr.Left - 2 - (PAD + 1), rr.Height);

            using (StringFormat sf = GraphicsHelper.FormatFromContentAlignment(_textAlign))
            {
                using (StringFormat sfValue = GraphicsHelper.FormatFromContentAlignment(_valueTextAlign))
                {
                    if (_captionAlignment == CaptionAlignments.Left)
                    {
                        sf.Alignment = StringAlignment.Near;
                    }
                    else
                    {
                        sf.Alignment = StringAlignment.Far;
                    }
                    if (Enabled)
                    {
                        g.DrawString(Text, this.Font, Brushes.Black, rcLabel, sf);
                    }
                    else
                    {
                        g.DrawString(Text, this.Font, Brushes.DimGray, rcLabel, sf);
                    }
                    g.DrawBox(rr, StandardColors.ColorSpinnerFill, Color.DimGray, 7, 1);
                    if (Enabled && _Mode != SpinComboDisplayModes.Readout)
                    {
                        g.DrawImage(Properties.Resources.ArrowDown, RectSpinner.Right - (14), -1);
                    }

                    if (Enabled)
                    {
                        rr.Inflate(-4, 0);
                        // Selected texts are joined in list order, so a selection of "Red" and
                        // "Green" reads "Red, Green"; nothing is drawn in the box when disabled.
                        string sValue = string.Join(", ", this._values);
                        g.DrawString(sValue, this.Font, Brushes.Black, rr, sfValue);
                    }
                }
            }
        }



        /// <summary>
        /// Combo mode gives X = Width - UnitWidth - ComboWidth - 2 with units, so Width 300 gives
        /// 153. Otherwise X = CaptionWidth + 2, with the width stretched to leave UnitWidth + PAD
        /// on the right, or ComboWidth without units.
        /// </summary>
        private Rectangle RectSpinner
        {
            get
            {
                if (_contentSizeMode == ContentSizeModes.Combo)
                {
                    if (_showUnits)
                    {
                        return new Rectangle(this.Width - _unitWidth - _comboWidth - 2, 0, _comboWidth, 15);
                    }
                    else
                    {
                        return new Rectangle(this.Width - _comboWidth - 2, 0, _comboWidth, 15);
                    }
                }
                else
                {
                    if (_showUnits)
                    {
                        return new Rectangle(_captionWidth + 2, 0, this.Width - _captionWidth - 2 - _unitWidth - PAD, 15);
                    }
                    else
                    {
                        return new Rectangle(_captionWidth + 2, 0, _comboWidth, 15);
                    }
                }
            }
        }

        [EditorBrowsable(EditorBrowsableState.Always),
        Browsable(true),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Visible),
        Bindable(true)]
        public override string Text
        {
            get { return base.Text; }
            set {
                if (this.Text == value)
                {
                    return;
                }
                base.Text = value;
                this.Invalidate();
            }
        }

        [Category("Data"),
        Description("Specifies the value.")]
        public List<string> Values
        {
            get
            {
                return this._values;
            }
            set
            {
                // Copies the input so later changes to the caller's list do not affect the
                // selection; the input must not be null.
                List<string> val = new List<string>();
                bool bNewValue = false;
                foreach(string s in value)
                {
                    val.Add(s);
                    // A change is any string not already selected, or a different count. Example:
                    // with ["A","B"] selected, ["B","A"] counts as no change and the old order
                    // stays. ["A","A"] also counts as no change, since both entries are present
                    // and the count is 2.
                    if(!_values.Contains(s))
                        bNewValue = true;
                }

                if (val.Count != _values.Count)
                    bNewValue = true;

                if (!bNewValue)
                {
                    return;
                }

                _values = val;
                this.Invalidate();
            }
        }

        public string Value
        {
            get
            {
                return string.Join(", ", this._values);
            }
            set
            {
                // Splits on ", " exactly: "A, B" gives ["A","B"], while "A,B" stays one entry and
                // an empty string gives a single empty entry.
                string[] split = { ", " };
                string[] _values = value.Split(split, StringSplitOptions.None);
                this.Values=_values.ToList();
            }
        }

        public List<object> ValueTags
        {
            get
            {
                return this._valueTags;
            }
            set
            {
                // val gathers item texts for the new Values, valtags the new tags, and valtes
                // their string forms for matching against item tags.
                List<string> val = new List<string>();
                List<object> valtags = new List<object>();
                List<string> valtes = new List<string>();
                bool bNewValue = false;
                foreach (object s in value)
                {
                    valtags.Add(s);
                    valtes.Add(s?.ToString());
                    // Contains uses object equality, so the same tags in a different order do not
                    // count as a change.
                    if (!_valueTags.Contains(s))
                        bNewValue = true;
                }
                if (valtags.Count != _valueTags.Count)
                    bNewValue = true;

                // Tags are stored even when unchanged, and Values is always rebuilt, so Values can
                // still change when the tag set stays the same.
                this._valueTags = valtags;
                foreach (ToolStripMenuItem m in this.MenuItems)
                {
                    // A tagged item is selected when its tag's string form is in the new set; an
                    // untagged item keeps its current selection by text. Example: with items "Red"
                    // (tag 1), "Green" (tag 2) and "Other" (no tag) and "Other" selected, setting
                    // the tags to [2] gives Values ["Green", "Other"].
                    if (m.Tag == null ? _values.Contains(m.Text) : valtes.Contains(m.Tag.ToString()))
                    {
                        val.Add(m.Text);
                    }
                }
                // The Values setter repaints on its own when the texts change; the Invalidate
                // below covers a change to the tags alone.
                this.Values = val;

                if (!bNewValue)
                {
                    return;
                }
                this.Invalidate();
            }
        }

        /// <summary>
        /// String form of the tags, each converted with ToString and joined by ", ".
        /// </summary>
        public string ValueTag
        {
            get
            {
                return string.Join(", ", this._valueTags);
            }
            set
            {
                string[] split = { ", " };
                string[] _values = value.Split(split, StringSplitOptions.None);
                List<object> newVals = new List<object>();

                // Only strings that match some item's tag survive, in menu order, and the item's
                // own tag object is stored rather than the string. Example: "2, 9" with items
                // tagged 1 and 2 selects only the tag 2 item. Untagged items are never picked
                // here, though ValueTags keeps those already selected.
                foreach (ToolStripMenuItem m in this.MenuItems)
                {
                    if (m.Tag != null && _values.Contains(m.Tag.ToString()))
                    {
                        newVals.Add(m.Tag);
                    }
                }

                this.ValueTags = newVals;
            }
        }

        public ContentAlignment TextAlign
        {
            get { return _textAlign; }
            set {
                if (_textAlign == value)
                {
                    return;
                }
                _textAlign = value;
                this.Invalidate();
            }
        }

        public ContentAlignment ValueTextAlign
        {
            get { return _valueTextAlign; }
            set
            {
                if (_valueTextAlign == value)
                {
                    return;
                }
                _valueTextAlign = value;
                this.Invalidate();
            }
        }

        public ToolStripItemCollection MenuItems
        {
            get
            {
                if (this.menu == null)
                {
                    this.menu = new ContextMenuStrip();
                }
                return this.menu.Items;
            }
            set
            {
                if (value == null)
                {
                    return;
                }
                // Replaces all items and ignores null. Items passed in are not wired to
                // MenuItemClicked, and they must be ToolStripMenuItem for the loops in this class.
                this.menu.Items.Clear();
                this.menu.Items.AddRange(value);
            }
        }

        public ContextMenuStrip DropDownMenu
        {
            get
            {
                if (this.menu == null)
                {
                    this.menu = new ContextMenuStrip();
                }
                return this.menu;
            }
        }

        public ContentSizeModes ContentSizeMode
        {
            get { return _contentSizeMode; }
            set {
                if (_contentSizeMode == value)
                {
                    return;
                }
                _contentSizeMode = value;
                this.Invalidate();
            }
        }

        public int CaptionWidth
        {
            get { return _captionWidth; }
            set {
                if (_captionWidth == value)
                {
                    return;
                }
                _captionWidth = value;
                this.Invalidate();
            }
        }

        public int ComboWidth
        {
            get { return _comboWidth; }
            set
            {
                if (_comboWidth == value)
                {
                    return;
                }
                _comboWidth = value;
                this.Invalidate();
            }
        }

        public int UnitWidth
        {
            get { return _unitWidth; }
            set
            {
                if (_unitWidth == value)
                {
                    return;
                }
                _unitWidth = value;
                this.Invalidate();
            }
        }

        public bool ShowUnits
        {
            get { return _showUnits; }
            set
            {
                if (_showUnits == value)
                {
                    return;
                }
                _showUnits = value;
                this.Invalidate();
            }
        }

        /// <summary>
        /// Readout hides the arrow and ignores clicks.
        /// </summary>
        public SpinComboDisplayModes DisplayMode
        {
            get { return _Mode; }
            set {
                if (_Mode == value)
                {
                    return;
                }
                _Mode = value;
                this.Invalidate();
            }
        }
    }
}
