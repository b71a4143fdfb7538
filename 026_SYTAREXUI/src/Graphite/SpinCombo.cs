/*
 * Shows a caption, a drawn box holding the current selection with a drop-down arrow, and a context
 * menu of choices that opens when the box is clicked. Each choice carries display text and a tag.
 * Picking one sets Value to the text and ValueTag to the tag, repaints, raises Changed, and raises
 * BoundPropertyChanged if the tag object differs. Object binding goes through
 * IObjectBinderColumn.Value, which reads and writes ValueTag, and the ValueTag setter maps a tag
 * back to its item's text by comparing string forms. RectSpinner is the shared layout source for
 * painting and hit testing, and Readout mode hides the arrow and ignores clicks.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing;
using System.Linq;
using System.Reactive.Disposables;
using System.Web;
using System.Windows.Forms;
using System.Xml.Serialization;
using SYTAREX.UI.Extensions;
using SYTAREX.UI;
using SYTAREX.UI.Services;

namespace SYTAREX.UI.Graphite
{
    [Designer(typeof(SpinSliderDesigner))]
    public class SpinCombo : UserControl,IObjectBinderColumn, IObjectBinderChangeNotification
    {
        private const int PAD = 2;
        private CaptionAlignments _captionAlignment;
        private SpinComboDisplayModes _Mode;
        private int _captionWidth = 61;
        private int _comboWidth = 100;
        private ContentSizeModes _contentSizeMode = ContentSizeModes.Combo;
        private object _objValueTag =string.Empty;
        private bool _showUnits = true;
        private string _strValue = string.Empty;
        private ContentAlignment _textAlign = ContentAlignment.MiddleLeft;
        private int _unitWidth = 45;
        private ContentAlignment _valueTextAlign = ContentAlignment.MiddleCenter;
        /// <summary>
        /// The menu is owned by this control and released in Dispose; every choice shown in the
        /// drop-down is an item of it.
        /// </summary>
        private ContextMenuStrip menu = new ContextMenuStrip();

        public SpinCombo()
            : base()
        {
            this.SetStyle(ControlStyles.ResizeRedraw | ControlStyles.Selectable | ControlStyles.SupportsTransparentBackColor | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer, true);
            this.MinimumSize = new Size(100, 15);
            this.MaximumSize = new Size(99100, 15);
            this.Padding = new Padding(0, 0, 47, 0);
            this.menu.Name = "menu";
            this.menu.ShowImageMargin = false;
            this.menu.ShowItemToolTips = false;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                // The menu was created without a components container, so it is disposed here
                // explicitly along with the control.
                menu?.Dispose();
            }
            base.Dispose(disposing);
        }

        public event SimpleEventHandler BoundPropertyChanged;
        public event EventHandler Changed;

        /// <summary>
        /// Clicking the item that already matches Value does nothing, so reselecting raises no
        /// events.
        /// </summary>
        private void MenuItemClicked(object sender, EventArgs e)
        {
            ToolStripItem mnu = (ToolStripItem)sender;
            if (mnu.Text == this.Value)
            {
                return;
            }
            // The previous tag is kept so that BoundPropertyChanged fires only when the tag
            // changes; the comparison is by object reference.
            object prev = this._objValueTag;
            // Value is set before ValueTag. The ValueTag setter then looks the item up by tag and
            // writes its text to Value again, which is normally already equal. If two items share
            // a tag's string form, the first of them supplies the final text.
            this.Value = mnu.Text;
            this.ValueTag = mnu.Tag;
            this.Invalidate();
            Changed?.Invoke(this, new EventArgs());
            if (prev != this._objValueTag)
            {
                this.BoundPropertyChanged?.Invoke(this);
            }
        }

        protected override void OnMouseClick(MouseEventArgs e)
        {
            // Readout returns before the base call, so MouseClick handlers are not raised in that
            // mode either.
            if (_Mode == SpinComboDisplayModes.Readout)
            {
                return;
            }
            base.OnMouseClick(e);
            Rectangle r = RectSpinner;
            if (r.Contains(e.Location))
            {
                // The menu opens at the box's bottom-left corner, converted to screen coordinates.
                menu.Show(this.PointToScreen(new Point(r.X, r.Bottom)));
            }
        }

        /// <summary>
        /// A missing tag defaults to the item text, so every item added here has a non-null tag,
        /// which the ValueTag lookup relies on. Only items added here are wired to MenuItemClicked.
        /// </summary>
        public ToolStripMenuItem AddMenuItem(string Name,object Tag = null)
        {
            ToolStripMenuItem m = new ToolStripMenuItem(Name, null, new EventHandler(this.MenuItemClicked));
            if (Tag == null)
                Tag = Name;
            m.Tag = Tag ;
            this.menu.Items.Add(m);
            return m;
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            Graphics g = e.Graphics;
            g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;

            // The caption fills the space from x 3 up to 2 pixels before the box. Example: a box
            // at X 153 gives a caption width of 153 - 2 - 3 = 148.
            Rectangle rr = RectSpinner;
            Rectangle rcLabel = new Rectangle(PAD+1, 0, rr.Left - 2 - (PAD + 1), rr.Height);

            using (StringFormat sf = GraphicsHelper.FormatFromContentAlignment(_textAlign))
            {
                using (StringFormat sfValue = GraphicsHelper.FormatFromContentAlignment(_valueTextAlign))
                {
                    // This overwrites the horizontal alignment of the format built from TextAlign,
                    // so CaptionAlignment decides left or right for the caption.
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
                    g.DrawBox(rr, StandardColors.ColorSpinnerFill, Color.DimGray,7,1);
                    if (Enabled && _Mode != SpinComboDisplayModes.Readout)
                    {
                        // The arrow sits 14 pixels in from the box's right edge and one pixel
                        // above its top.
                        g.DrawImage(Properties.Resources.ArrowDown, RectSpinner.Right - (14), -1);
                    }

                    // The selected text is drawn only when enabled, so a disabled control shows an
                    // empty box; the 4 pixel inset keeps the text off the border.
                    if (Enabled)
                    {
                        rr.Inflate(-4, 0);
                        g.DrawString(_strValue, this.Font, Brushes.Black, rr, sfValue);
                    }
                }
            }
        }

        /// <summary>
        /// Combo mode anchors the box on the right: X = Width - UnitWidth - ComboWidth - 2 with
        /// units, or Width - ComboWidth - 2 without. Example: Width 300 with the default widths
        /// gives X 153 and width 100. The other mode anchors the box at CaptionWidth + 2. With
        /// units it stretches to leave UnitWidth + PAD on the right, so Width 300 gives X 63 and
        /// width 190; without units it uses ComboWidth.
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

        public CaptionAlignments CaptionAlignment
        {
            get { return _captionAlignment; }
            set {
                if (_captionAlignment == value)
                {
                    return;
                }
                _captionAlignment = value;
                this.Invalidate();
            }
        }

        [Category("Data"),
        Description("Specifies the value.")]
        public string Value
        {
            get
            {
                return this._strValue;
            }
            set
            {
                if (value == this._strValue)
                {
                    return;
                }
                this._strValue=value;
                this.Invalidate();
            }
        }

        /// <summary>
        /// Binders see the tag, not the display text, so bound data stores tags while the control
        /// shows item text.
        /// </summary>
        object IObjectBinderColumn.Value
        {
            get
            {
                return ValueTag;
            }
            set
            {
                ValueTag = value;
            }
        }

        [Browsable(false),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public object ValueTag
        {
            get
            {
                return this._objValueTag;
            }
            set
            {
                // For reference types and boxed values this is a reference comparison, so passing
                // a new but equal boxed number still runs the lookup.
                if (value == this._objValueTag)
                {
                    return;
                }
                this._objValueTag=value;
                bool found = false;
                // Finds the first item whose tag string equals the new value's string. Example: an
                // item "Fast" with tag 3 is matched by either the number 3 or the text "3", and
                // Value becomes "Fast".
                foreach (ToolStripItem m in this.MenuItems)
                {
                    if (value!=null && m.Tag.ToString() == value.ToString())
                    {
                        this.Value=m.Text;
                        found = true;
                        break;
                    }
                }
                // With no matching item, the value's own string becomes the display text, and null
                // shows as empty.
                if (!found)
                {
                    if (value == null)
                    {
                        this.Value= string.Empty;
                    }
                    else
                    {
                        this.Value = value.ToString();
                    }
                }
                this.Invalidate();
            }
        }

        public ContentAlignment TextAlign
        {
            get { return _textAlign; }
            set
            {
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
            get {
                // Rebuilds the menu if it was null, so callers always receive a live collection.
                if (this.menu == null)
                {
                    this.menu = new ContextMenuStrip();
                }
                return this.menu.Items; 
            }
            set {
                if (value == null)
                {
                    return;
                }
                // The setter replaces all existing items and ignores null; items passed here keep
                // only the click handlers they already have.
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
        /// Readout shows the value without the arrow and ignores clicks; every other mode acts as a
        /// normal drop-down.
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
