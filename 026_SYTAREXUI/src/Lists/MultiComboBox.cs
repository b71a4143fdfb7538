/*
 * A picker for several entries of a key-to-label dictionary. Each entry becomes a checkable popup
 * item with the label as its text and the key in its Tag. Text joins the checked labels with ", "
 * for display and falls back to "(ALL)". Value joins the checked keys with ",", and its setter
 * checks the items whose key appears in the given string. The popup and its list view are created
 * in the constructor and owned until Dispose. Painting draws the frame and image, then Text, then
 * the virtual DoOwnerDraw hook. Changed is raised only through UpdateState.
 */
using SYTAREX.UI.Extensions;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace SYTAREX.UI.Lists
{
    [Designer(typeof(MultiComboBoxDesigner))]
    public class MultiComboBox : Control
    {
        /// <summary>
        /// Raised only by UpdateState, with null event args. Checking items in the popup does not
        /// raise it.
        /// </summary>
        public event EventHandler Changed;
        private Image _image;
        private bool _isMouseDown;
        private bool _isMouseOver;
        private bool _isReadOnly;
        private SYTAREX.UI.Popups.Popup _popupAttributes;
        private ListView _popupListView;

        /// <summary>
        /// Replaced by the Items setter and by Clear, so its reference can change during the
        /// control's life.
        /// </summary>
        private Dictionary<string, string> _items = new Dictionary<string, string>();

        public MultiComboBox()
        {
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.UserPaint | ControlStyles.DoubleBuffer, true);
            InitializeComponent();
            _popupListView = new ListView();
            // The width stays 400. The height is set again to 200 on every click.
            _popupListView.Size = new Size(400, 200);
            _popupAttributes = new SYTAREX.UI.Popups.Popup(_popupListView);

            _popupListView.CheckBoxes = true;
            _popupListView.View = View.List;
            // The handler only repaints, so the drawn Text follows each check change at once.
            _popupListView.ItemChecked += UpdateValue;
            _popupAttributes.Closed += new ToolStripDropDownClosedEventHandler(_popupAttributes_Closed);
            // The field now holds a fresh empty dictionary for each instance.
            _items = new Dictionary<string, string>();
        }

        private void _popupAttributes_Closed(object sender, ToolStripDropDownClosedEventArgs e)
        {
            Invalidate();
        }

        private void InitializeComponent()
        {
            SuspendLayout();
            MinimumSize = new Size(100, 24);
            MaximumSize = new Size(2000, MinimumSize.Height);
            Size = new Size(21, 24);
            ResumeLayout(false);
        }

        protected override void OnClick(EventArgs e)
        {
            // The base call comes first, so Click handlers run even when the control is read-only.
            base.OnClick(e);
            if (_isReadOnly)
                return;
            _popupAttributes.Show(this);
            int height = 10;
            height = 200;
            // After the popup is shown, the popup and the list are both forced to a height of 200,
            // and their current widths are kept.
            _popupAttributes.Size = new Size(_popupAttributes.Width, height);
            _popupListView.Size = new Size(_popupListView.Width, height);
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);

            _isMouseDown = true;
            Invalidate();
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

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            _isMouseDown = false;
            Invalidate();
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            Graphics g = e.Graphics;
            // draw background
            ControlRenderHelper.DrawPicker(g, ClientRectangle, ControlRenderHelper.StyleFromFlags(_isMouseOver, Enabled, _isMouseDown, false, _isReadOnly),
                                           _image, string.Empty, Font, !_isReadOnly && Enabled, StringAlignment.Near);

            // draw text
            Rectangle textRect = ClientRectangle;
            // For a 200×24 control: the inset of 2 pixels per side gives x=2 and width 196.
            // Removing 12 more gives width 184, and the height drops to 23.
            textRect.Inflate(-2, 0);
            textRect.Height -= 1;
            textRect.Width -= 12;
            if (_image != null)
            {
                // With an image, the text rectangle is adjusted by the image width plus 3 pixels.
                textRect = textRect.NudgeLeftSide(_image.Width + 3);
            }
            using (StringFormat sf = new StringFormat())
            {
                sf.LineAlignment = StringAlignment.Center;
                sf.Trimming = StringTrimming.EllipsisCharacter;
                // The text stays on one line, is centered vertically, and ends in an ellipsis when
                // it does not fit.
                sf.FormatFlags = StringFormatFlags.NoWrap;

                if (_isReadOnly)
                {
                    g.DrawString(Text, Font, Brushes.DimGray, textRect, sf);
                }
                else
                {
                    g.DrawString(Text, Font, Brushes.Black, textRect, sf);
                }
            }

            // Runs after the built-in drawing, so anything a subclass paints sits on top.
            DoOwnerDraw(e);
        }

        internal void ClosePopup()
        {
            _popupAttributes.Close();
        }

        public void ClearList()
        {
            // Empties the dictionary and the popup list.
            _items.Clear();
            // Because the Items setter stores the caller's dictionary by reference, the Clear call
            // above also empties that caller's dictionary.
            _popupListView.Items.Clear();
            Invalidate();
        }

        public virtual void DoOwnerDraw(PaintEventArgs e)
        {
        }

        /// <summary>
        /// Callers must invoke this themselves to signal a change. It repaints and raises Changed.
        /// </summary>
        public void UpdateState()
        {
            Invalidate();

            if (Changed != null)
            {
                Changed(this, null);
            }
        }

        public Image Image
        {
            get
            {
                return _image;
            }
            set
            {
                _image = value;
                Invalidate();
            }
        }

        public bool ReadOnly
        {
            get
            {
                return _isReadOnly;
            }
            set
            {
                _isReadOnly = value;
                Invalidate();
            }
        }

        /// <summary>
        /// Declared without override, so code holding a Control reference reads the base Text
        /// instead. For example, with Red and Blue checked it returns "Red, Blue".
        /// </summary>
        public string Text
        {
            get
            {
                var list = new List<string>();
                foreach (ListViewItem item in _popupListView.Items)
                {
                    if (item.Checked)
                    {
                        list.Add(item.Text);
                    }
                }
                if (list.Count > 0)
                {
                    return String.Join(", ", list);
                }
                else
                {
                    return "(ALL)";
                }
            }
        }

        /// <summary>
        /// Each Tag holds a dictionary key, which is never null. For example, checked keys r and b
        /// give "r,b".
        /// </summary>
        public string Value
        {
            get
            {
                var list = new List<string>();
                foreach (ListViewItem item in _popupListView.Items)
                {
                    if (item.Checked)
                    {
                        list.Add(item.Tag.ToString());
                    }
                }
                return string.Join(",", list);
            }
            set
            {
                // Empty entries are kept, so "" checks only an item whose key is empty. The setter
                // repaints but does not raise Changed.
                List<string> list = new List<string>(value.Split(new[] { ',' }));
                foreach (ListViewItem item in _popupListView.Items)
                {
                    item.Checked = list.Contains(item.Tag.ToString());
                }
                Invalidate();
            }
        }

        public Dictionary<string, string> Items
        {
            set
            {
                // New entries replace the earlier entries in the popup list. A
                // null value stores null and adds nothing.
                _items = value;
                _popupListView.Items.Clear();
                if (value == null)
                    return;
                // Items are added in the dictionary's enumeration order.
                foreach (KeyValuePair<string, string> attribute in value)
                {
                    var item = new ListViewItem();
                    item.Text = attribute.Value;
                    item.Tag = attribute.Key;
                    _popupListView.Items.Add(item);
                }
                Invalidate();
            }
            get
            {
                return _items;
            }
        }

        void UpdateValue(object sender, EventArgs e)
        {
            Invalidate();
        }

        public void Clear()
        {
            // Unlike ClearList, this swaps in a new dictionary, so a dictionary passed earlier to
            // Items is left intact.
            _items = new Dictionary<string, string>();
            _popupListView.Items.Clear();
            Invalidate();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                // The popup and list view are created in the constructor, so both are non-null
                // here.
                _popupAttributes.Dispose();
                _popupListView.Dispose();
            }
            base.Dispose(disposing);
        }
    }

    class MultiComboBoxDesigner : System.Windows.Forms.Design.ControlDesigner
    {
        public override System.Collections.IList SnapLines
        {
            get
            {
                System.Collections.IList snapLines = base.SnapLines;
                // Adds a baseline snapline 15 pixels from the top for alignment in the designer.
                snapLines.Add(new System.Windows.Forms.Design.Behavior.SnapLine(System.Windows.Forms.Design.Behavior.SnapLineType.Baseline, 15));
                return snapLines;
            }
        }
    }
}
