using SYTAREX.UI.Extensions;
using SYTAREX.UI.Popups;

namespace SYTAREX.UI.Buttons
{
    /// <summary>
    /// A flat tool button with image, text and an optional drop-down (menu or control).
    /// </summary>
    [DefaultEvent("Click")]
    public class ToolButton : Control, IButtonControl
    {
        public enum ToolButtonType { Normal, Toggle }
        public enum ToolButtonStyle { RowFull, ImageOnly }
        public enum ToolButtonDropStyle { Always, Never }
        public enum TextAlignments { Left, Center, Right }
        public enum ToolButtonBackground { Normal, Invisible }

        private bool _isMouseOver;
        private bool _isMouseDown;
        private bool _checked;
        private Image _image;
        private Popup _popup;

        public ToolButton()
        {
            SetStyle(ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw | ControlStyles.SupportsTransparentBackColor, true);
            BackColor = Color.Transparent;
            Size = new Size(24, 22);
        }

        public ToolButtonBackground BackgroundStyle { get; set; }
        public ToolButtonStyle ButtonStyle { get; set; }
        public ToolButtonType ButtonType { get; set; }
        public ToolButtonDropStyle DropArrowBehaviour { get; set; }
        public TextAlignments TextAlignment { get; set; }
        public bool ShowArrow { get; set; }
        public bool ShowDisabledBackground { get; set; }
        public DialogResult DialogResult { get; set; }

        /// <summary>
        /// Paints the button instead of the standard look when set.
        /// </summary>
        [Browsable(false)]
        public PaintEventHandler CustomDraw { get; set; }

        /// <summary>
        /// Shown below the button on click.
        /// </summary>
        public Control DropDownControl { get; set; }

        public ContextMenuStrip DropDownMenu { get; set; }

        public bool Checked
        {
            get => _checked;
            set { _checked = value; Invalidate(); }
        }

        public Image Image
        {
            get => _image;
            set { _image = value; Invalidate(); }
        }

        /// <summary>
        /// Places this button right of previous, on the same row.
        /// </summary>
        public void Position(ToolButton previous)
        {
            Left = previous.Right + previous.Margin.Right + Margin.Left;
            Top = previous.Top;
        }

        public void NotifyDefault(bool value) { }

        public void PerformClick() => OnClick(EventArgs.Empty);

        protected override void OnClick(EventArgs e)
        {
            if (ButtonType == ToolButtonType.Toggle)
                Checked = !Checked;
            base.OnClick(e);
            if (DialogResult != DialogResult.None && FindForm() is Form form)
                form.DialogResult = DialogResult;
            if (DropDownMenu != null)
                DropDownMenu.Show(this, this.GetBL());
            else if (DropDownControl != null)
            {
                if (_popup == null || _popup.Content != DropDownControl)
                    _popup = new Popup(DropDownControl);
                _popup.ShowBelow(this);
            }
        }

        protected override void OnMouseEnter(EventArgs e) { _isMouseOver = true; Invalidate(); base.OnMouseEnter(e); }
        protected override void OnMouseLeave(EventArgs e) { _isMouseOver = false; Invalidate(); base.OnMouseLeave(e); }
        protected override void OnMouseDown(MouseEventArgs e) { _isMouseDown = true; Invalidate(); base.OnMouseDown(e); }
        protected override void OnMouseUp(MouseEventArgs e) { _isMouseDown = false; Invalidate(); base.OnMouseUp(e); }
        protected override void OnTextChanged(EventArgs e) { Invalidate(); base.OnTextChanged(e); }

        protected override void OnPaint(PaintEventArgs e)
        {
            if (CustomDraw != null)
            {
                CustomDraw(this, e);
                return;
            }
            var g = e.Graphics;
            var rect = ClientRectangle;
            if (!Enabled)
            {
                if (ShowDisabledBackground && BackgroundStyle == ToolButtonBackground.Normal)
                    PlasticGradientRenderer.DrawGradientRectangle(g, rect, PlasticGradientRenderer.ColorsDisabled, ButtonBorders.Full);
            }
            else if (_isMouseOver || _isMouseDown || _checked || BackgroundStyle == ToolButtonBackground.Normal)
                PlasticGradientRenderer.PaintBackground(g, rect, true, _checked, _isMouseOver, _isMouseDown && _isMouseOver, ButtonBorders.Full, null);

            var content = rect;
            content.Inflate(-3, 0);
            bool arrow = ShowArrow && (DropDownMenu != null || DropDownControl != null || DropArrowBehaviour == ToolButtonDropStyle.Always);
            if (arrow)
            {
                var ptArrow = new Point(content.Right - 4, content.Top + content.Height / 2);
                g.FillPolygon(Enabled ? Brushes.Black : Brushes.Gray, new[] { new Point(ptArrow.X - 3, ptArrow.Y - 1), new Point(ptArrow.X + 3, ptArrow.Y - 1), new Point(ptArrow.X, ptArrow.Y + 2) });
                content.Width -= 10;
            }
            if (_image != null)
            {
                if (string.IsNullOrEmpty(Text) || ButtonStyle == ToolButtonStyle.ImageOnly)
                {
                    if (Enabled) g.DrawImageCentered(_image, content);
                    else g.DrawDisabledImageCenterLeft(_image, new Rectangle(content.X + (content.Width - _image.Width) / 2, content.Y, _image.Width, content.Height));
                    return;
                }
                if (Enabled) g.DrawImageCenterLeft(_image, content);
                else g.DrawDisabledImageCenterLeft(_image, content);
                content = content.NudgeLeftSide(_image.Width + 3);
            }
            var flags = TextFormatFlags.VerticalCenter | TextFormatFlags.EndEllipsis | TextFormatFlags.SingleLine
                | (TextAlignment == TextAlignments.Center ? TextFormatFlags.HorizontalCenter : TextAlignment == TextAlignments.Right ? TextFormatFlags.Right : TextFormatFlags.Left);
            TextRenderer.DrawText(g, Text, Font, content, Enabled ? ForeColor : SystemColors.GrayText, flags);
        }
    }
}
