/*
 * Draws a container panel with a background in one of four styles, an optional caption strip along
 * its bottom edge holding text and a small options button, and handles mouse input over that
 * button and the caption. The mouse handlers work out a button state of 0, 1 or 2, which selects a
 * row of a sprite image, and OptionsClicked fires when the left button is released over the
 * button. A double-click on the caption opens an inline TextBox for renaming, where Enter commits
 * the text and raises CaptionChanged. ShowToolGroupPopup hands the control to a Popup as its
 * content and records its parent and location, which PopupClosing puts back when the popup closes.
 */
using SYTAREX.UI.Popups;
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace SYTAREX.UI.Containers
{
    /// <summary>
    /// ParentControlDesigner makes the control accept child controls dropped onto it in the Windows
    /// Forms designer.
    /// </summary>
    [DesignerAttribute(
        "System.Windows.Forms.Design.ParentControlDesigner, System.Design", typeof(IDesigner))]

    public class ToolGroup : UserControl
    {   
        /// <summary>
        /// Puts the control back under the parent and at the location that ShowToolGroupPopup
        /// recorded before it showed the popup.
        /// </summary>
        private void PopupClosing(object sender, ToolStripDropDownClosingEventArgs e)
        {
            this.Parent = _Parent;
            this.Location = _Location;
        }

        /// <summary>
        /// Parent must be non-null, because the screen point is taken from it. The location is
        /// saved only while no popup is visible, so a second call while the popup is showing does
        /// not overwrite the saved home position. The Popup is created once and then reused, so the
        /// Closing handler is attached only once.
        /// </summary>
        public void ShowToolGroupPopup()
        {
            if (popup == null || !popup.Visible)
            {
                _Location = this.Location;
            }

            var pt = this.Parent.PointToScreen(this.Location);

            if (popup == null)
            {
                popup = new Popup(this);
                popup.Closing += PopupClosing;
            }
            else
            {
                popup.Content = this;
            }

            if (!popup.Visible)
            {
                _Parent = this.Parent;
                popup.Show(pt);
            }
        }

        /// <summary>
        /// Custom paints with FillGradientStart and FillGradientEnd, and it draws a rounded outline
        /// in BorderColor, as Office2007 does.
        /// </summary>
        public enum ToolGroupStyles
        {
            Office2007,
            Office2010,
            Office2016,
            Custom
        }

        private bool _blnTextShadow = false;
        private TextBox _txtEditBox = null;
        /// <summary>
        /// 0 is normal, 1 is hover and 2 is pressed. The value is also the row index into the
        /// 14-pixel-tall frames of the options button sprite.
        /// </summary>
        private int _intOptionButtonState = 0;
        /// <summary>
        /// The caption strip's height in pixels, measured up from the bottom edge of the control.
        /// </summary>
        private const int HEIGHT_CAPTION = 16;

        public event EventHandler OptionsClicked;
        public event EventHandler CaptionChanged;

        private Control _Parent;
        private Popup popup = null;
        private Point _Location;

        public event EventHandler Load;

        private ToolGroupStyles _Style = ToolGroupStyles.Office2016;
        private Color _FillGradientStart = Color.White;
        private Color _FillGradientEnd = Color.FromArgb(234, 237, 241);
        private Color _ColorBorder = Color.DarkGray;
        protected string _strText = "ToolGroup";
        private ContentAlignment _TextAlignment = ContentAlignment.MiddleCenter;
        private bool _blnShowCaption = true;
        private bool _blnShowOptionButton = true;
        private bool _blnAllowRename = true;
        /// <summary>
        /// The last mouse-down point, kept for OnDoubleClick, whose EventArgs carries no position.
        /// </summary>
        private Point _ptMouseDown = Point.Empty;

        public ToolGroup()
        {
            // ResizeRedraw repaints the whole control on resize, which matters because the caption
            // and button positions are computed from the current size. The double-buffering flags
            // avoid flicker while the control repaints on mouse moves.
            this.SetStyle(
                ControlStyles.ContainerControl | ControlStyles.ResizeRedraw |
                ControlStyles.SupportsTransparentBackColor |
                ControlStyles.AllPaintingInWmPaint |
                ControlStyles.OptimizedDoubleBuffer, true);

            InitializeComponent();
        }

        private void InitializeComponent()
        {
            this.Font = StandardUI.GetStandardFont(FontStyle.Bold, 8.0f);
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            Load?.Invoke(this, e);
        }

        /// <summary>
        /// Paints in three stages: the background for the style, then the caption, then the border.
        /// path is set only for Office2007 and Custom, and those are the only styles that reach the
        /// DrawPath border call at the end.
        /// </summary>
        protected override void OnPaint(PaintEventArgs e)
        {
            e.Graphics.InterpolationMode = InterpolationMode.High;
            e.Graphics.SmoothingMode = SmoothingMode.AntiAlias;

            GraphicsPath path = null;

            if (_Style == ToolGroupStyles.Office2016)
            {
                using (SolidBrush brush = new SolidBrush(Color.FromArgb(247, 248, 250))) e.Graphics.FillRectangle(brush, this.ClientRectangle);
                Rectangle rect = this.ClientRectangle;
                // Shifting X left by one puts the outline's left edge at x = -1 and its bottom
                // edge at y = Height, both outside the client area, so only the top and right
                // lines show. For a width of 100, the right line lands at x = 99.
                rect.X--;
                using (Pen pen = new Pen(Color.FromArgb(210, 210, 210))) e.Graphics.DrawRectangle(pen, rect);

            }
            else if (_Style == ToolGroupStyles.Office2010)
            {
                using (LinearGradientBrush brursh = new LinearGradientBrush(this.ClientRectangle, Color.White, Color.FromArgb(229, 233, 238), 90.0f))
                {
                    e.Graphics.FillRectangle(brursh, this.ClientRectangle);
                }
            }
            else if (_Style == ToolGroupStyles.Office2007)
            {
                using (LinearGradientBrush brursh = new LinearGradientBrush(this.ClientRectangle, Color.FromArgb(240, 243, 247), Color.FromArgb(237, 243, 244), 90.0f))
                {
                    // The rounded rectangle is one pixel narrower and shorter than the client
                    // area, so the border stroke drawn later stays fully visible.
                    path = GraphicsHelper.GetRoundedRect(new RectangleF(this.ClientRectangle.X, this.ClientRectangle.Y, this.ClientRectangle.Width - 1, this.ClientRectangle.Height - 1), 3.0f);
                    e.Graphics.FillPath(brursh, path);
                }
            }
            else
            {
                using (LinearGradientBrush brursh = new LinearGradientBrush(this.ClientRectangle, _FillGradientStart, _FillGradientEnd, 90.0f))
                {
                    path = GraphicsHelper.GetRoundedRect(new RectangleF(this.ClientRectangle.X, this.ClientRectangle.Y, this.ClientRectangle.Width - 1, this.ClientRectangle.Height - 1), 3.0f);
                    e.Graphics.FillPath(brursh, path);
                }
            }



            if (_blnShowCaption)
            {
                RectangleF rectCaption = CaptionRectangle();

                // Only Office2007 and Custom get a gradient caption strip. The two newer styles
                // draw the caption text straight onto the background.
                if (_Style != ToolGroupStyles.Office2010 && _Style != ToolGroupStyles.Office2016)
                {
                    using (LinearGradientBrush brursh = new LinearGradientBrush(rectCaption, Color.FromArgb(222, 226, 238), Color.FromArgb(179, 185, 199), 90.0f))
                    {
                        e.Graphics.FillRectangle(brursh, rectCaption);
                    }
                }

                using (StringFormat format = GraphicsHelper.FormatFromContentAlignment(_TextAlignment))
                {
                    if (_blnTextShadow == true)
                    {
                        // The white shadow is drawn first, offset by one pixel down and right, so
                        // the dark text drawn next lands on top of it.
                        RectangleF rectShadow = new RectangleF(rectCaption.X + 1, rectCaption.Y + 1, rectCaption.Width, rectCaption.Height);
                        e.Graphics.DrawString(_strText, this.Font, Brushes.White, rectShadow, format);
                    }

                    using (SolidBrush brush = new SolidBrush(Color.FromArgb(64, 64, 64))) e.Graphics.DrawString(_strText, this.Font, brush, rectCaption, format);
                }

                if (_blnShowOptionButton)
                {
                    Rectangle rectBtn = RectOptionButton();
                    // The source rectangle takes a 15×14 slice starting at y = state × 14, so the
                    // pressed state 2 reads from y = 28. The sprite is expected to stack three
                    // frames vertically.
                    using (Bitmap bmp = Properties.Resources.ToolGroupMoreButton) e.Graphics.DrawImage(bmp, rectBtn, 0, _intOptionButtonState * 14, 15, 14, GraphicsUnit.Pixel);
                }
            }


            // Office2010 has no path and instead draws its edges as separate lines: white on the
            // left, solid colours on the top and bottom, and a vertical gradient on the right.
            if (_Style == ToolGroupStyles.Office2010)
            {
                e.Graphics.DrawLine(Pens.White, 0, 0, 0, this.Height);
                using (Pen pen = new Pen(Color.FromArgb(182, 186, 191))) e.Graphics.DrawLine(pen, 0, 0, this.Width, 0);
                using (Pen pen = new Pen(Color.FromArgb(139, 144, 151))) e.Graphics.DrawLine(pen, 0, this.Height - 1, this.Width, this.Height - 1);

                using (LinearGradientBrush brursh = new LinearGradientBrush(this.ClientRectangle, Color.FromArgb(182, 186, 191), Color.FromArgb(139, 144, 151), 90.0f))
                {
                    using (Pen pen = new Pen(brursh)) e.Graphics.DrawLine(pen, this.Width - 1, 0, this.Width - 1, this.Height);
                }
            }
            else if (_Style != ToolGroupStyles.Office2016)
            {
                using (Pen pen = new Pen(_ColorBorder)) e.Graphics.DrawPath(pen, path);
            }

            path?.Dispose();


        }

        private RectangleF CaptionRectangle()
        {
            // For a height of 80, this gives a strip from y = 63 that is 16 pixels tall, ending
            // one pixel above the bottom edge.
            return new Rectangle(0, this.Height - HEIGHT_CAPTION - 1, this.Width - 1, HEIGHT_CAPTION);
        }

        private Rectangle RectOptionButton()
        {
            // A 15×14 box in the bottom-right corner, inside the caption strip. With a size of
            // 120×80, it sits at (104, 65).
            return new Rectangle(this.Width - 16, this.Height - 15, 15, 14);
        }

        /// <summary>
        /// The state is 2 when the left button is held over the options button, 1 when the pointer
        /// only hovers over it, and 0 anywhere else.
        /// </summary>
        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);

            int state = 0;

            if (RectOptionButton().Contains(e.Location))
            {
                if (e.Button == MouseButtons.Left)
                {
                    state = 2;
                }
                else
                {
                    state = 1;
                }
            }

            UpdateOptionButtonState(state);
        }

        protected override void OnLeave(EventArgs e)
        {
            base.OnLeave(e);
            UpdateOptionButtonState(0);
        }

        protected override void OnMouseLeave(EventArgs e)
        {
            base.OnMouseLeave(e);
            UpdateOptionButtonState(0);
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            int state = 0;

            if (RectOptionButton().Contains(e.Location))
            {
                if (e.Button == MouseButtons.Left)
                {
                    state = 2;
                }
                else
                {
                    state = 1;
                }
            }

            // Saved for OnDoubleClick, which decides from this point whether the caption was hit.
            _ptMouseDown = e.Location;

            UpdateOptionButtonState(state);
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);


            // Fires on any left-button release over the button, with null as the event args, even
            // when the press began elsewhere.
            if (RectOptionButton().Contains(e.Location))
            {
                if (e.Button == MouseButtons.Left)
                {
                    OptionsClicked?.Invoke(this, null);
                }
            }
            UpdateOptionButtonState(0);
        }

        protected override void OnDoubleClick(EventArgs e)
        {
            base.OnDoubleClick(e);

            if (_blnAllowRename)
            {
                // Rename starts only when the preceding press was inside the caption strip. That
                // strip also covers the options button area.
                if (CaptionRectangle().Contains(_ptMouseDown))
                {
                    StartRename();
                }
            }
        }

        /// <summary>
        /// Repaints only when the state actually changes, so plain mouse movement inside one state
        /// does not cause a repaint.
        /// </summary>
        private void UpdateOptionButtonState(int NewOptionButtonState)
        {
            if (NewOptionButtonState != _intOptionButtonState)
            {
                _intOptionButtonState = NewOptionButtonState;
                this.Invalidate();
            }
        }

        /// <summary>
        /// The caption text lives in _strText rather than in the base Text, and setting it repaints
        /// the control.
        /// </summary>
        [Bindable(true)]
        [Browsable(true), EditorBrowsable(EditorBrowsableState.Always), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        public override string Text
        {
            get
            {
                return _strText;
            }
            set
            {
                _strText = value;
                this.Invalidate();
            }
        }
        public bool ShowCaption
        {
            get
            {
                return _blnShowCaption;

            }
            set
            {
                _blnShowCaption = value;
                this.Invalidate();
            }
        }

        public Color BorderColor
        {
            get
            {
                return _ColorBorder;
            }
            set
            {
                _ColorBorder = value;
                this.Invalidate();
            }
        }
        public Color FillGradientEnd
        {
            get
            {
                return _FillGradientEnd;
            }
            set
            {
                _FillGradientEnd = value;
                this.Invalidate();
            }
        }
        public Color FillGradientStart
        {
            get
            {
                return _FillGradientStart;
            }
            set
            {
                _FillGradientStart = value;
                this.Invalidate();
            }
        }
        public bool ShowOptionButton
        {
            get
            {
                return _blnShowOptionButton;
            }
            set
            {
                _blnShowOptionButton = value;
                this.Invalidate();
            }
        }

        public ToolGroupStyles Style
        {
            get
            {
                return _Style;
            }
            set
            {
                _Style = value;
                this.Invalidate();
            }
        }

        public bool AllowRename
        {
            get
            {
                return _blnAllowRename;
            }
            // No repaint is needed, because this flag is read only when a double-click happens.
            set
            {
                _blnAllowRename = value;
            }
        }

        public ContentAlignment TextAlign
        {
            get
            {
                return _TextAlignment;
            }
            set
            {
                _TextAlignment = value;
                this.Invalidate();
            }
        }

        public bool TextShadow
        {
            get
            {
                return _blnTextShadow;
            }
            // The setter does not invalidate, so the change shows at the next repaint.
            set
            {
                _blnTextShadow = value;
            }
        }

        /// <summary>
        /// The edit TextBox is created on first use, added to Controls and then reused. Each call
        /// places it over the caption inset by one pixel on every side, loads the current text,
        /// selects it all and focuses it.
        /// </summary>
        public void StartRename()
        {
            if (_txtEditBox == null)
            {
                _txtEditBox = new TextBox();
                _txtEditBox.BackColor = Color.Gainsboro;
                _txtEditBox.BorderStyle = BorderStyle.None;
                _txtEditBox.Size = new Size(10, 13);
                _txtEditBox.TextAlign = HorizontalAlignment.Center;
                _txtEditBox.Visible = false;
                _txtEditBox.KeyDown += txtEditBox_KeyDown;
                _txtEditBox.Leave += txtEditBox_Leave;

                this.Controls.Add(_txtEditBox);
            }

            RectangleF rectCaption = CaptionRectangle();
            // The caption's float rectangle is truncated to integers for the TextBox bounds.
            Rectangle rect = new Rectangle((int)rectCaption.X, (int)rectCaption.Y, (int)rectCaption.Width, (int)rectCaption.Height);
            rect.Inflate(-1, -1);

            _txtEditBox.Location = rect.Location;
            _txtEditBox.Size = rect.Size;
            _txtEditBox.Text = _strText;
            _txtEditBox.Visible = true;
            _txtEditBox.SelectAll();
            _txtEditBox.Focus();
        }

        /// <summary>
        /// Losing focus hides the box and discards the edit.
        /// </summary>
        private void txtEditBox_Leave(object sender, EventArgs e)
        {
            _txtEditBox.Visible = false;
        }

        private void txtEditBox_KeyDown(object sender, KeyEventArgs e)
        {
            // Enter copies the edited text into the caption field and raises CaptionChanged before
            // hiding the box. Escape only hides it.
            if (e.KeyCode == Keys.Return)
            {
                _strText = _txtEditBox.Text;

                CaptionChanged?.Invoke(this, null);

                _txtEditBox.Visible = false;
            }
            else if (e.KeyCode == Keys.Escape)
            {
                _txtEditBox.Visible = false;
            }
        }
    }
}
