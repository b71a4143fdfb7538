using SYTAREX.UI.Popups;

namespace SYTAREX.UI.Lists
{
    /// <summary>
    /// A combo box whose drop-down is any control (DropDownControl), shown in a Popup below it.
    /// Subclasses build the drop-down in OnBeforeShowDropDown.
    /// </summary>
    public class CustomComboBox : Control
    {
        private Popup _popup;
        private Control _dropDownControl;
        private bool _isMouseOver;
        private bool _isMouseDown;

        public CustomComboBox()
        {
            SetStyle(ControlStyles.UserPaint | ControlStyles.ResizeRedraw | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer, true);
            BackColor = SystemColors.Window;
            Size = new Size(150, 22);
        }

        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public Control DropDownControl
        {
            get => _dropDownControl;
            set
            {
                if (_dropDownControl == value)
                    return;
                _popup?.Dispose();
                _popup = null;
                _dropDownControl = value;
            }
        }

        public void ShowDropDown()
        {
            OnBeforeShowDropDown();
            if (_dropDownControl == null)
                return;
            if (_popup == null)
                _popup = new Popup(_dropDownControl);
            _popup.ShowBelow(this);
            OnAfterShowDropDown();
        }

        public void HideDropDown()
        {
            _popup?.Close();
            Invalidate();
        }

        protected virtual void OnBeforeShowDropDown() { }

        protected virtual void OnAfterShowDropDown() { }

        protected override void OnClick(EventArgs e)
        {
            base.OnClick(e);
            ShowDropDown();
        }

        protected override void OnTextChanged(EventArgs e)
        {
            base.OnTextChanged(e);
            Invalidate();
        }

        protected override void OnMouseEnter(EventArgs e) { base.OnMouseEnter(e); _isMouseOver = true; Invalidate(); }
        protected override void OnMouseLeave(EventArgs e) { base.OnMouseLeave(e); _isMouseOver = false; Invalidate(); }
        protected override void OnMouseDown(MouseEventArgs e) { base.OnMouseDown(e); _isMouseDown = true; Invalidate(); }
        protected override void OnMouseUp(MouseEventArgs e) { base.OnMouseUp(e); _isMouseDown = false; Invalidate(); }

        protected override void OnPaint(PaintEventArgs e)
        {
            ControlRenderHelper.DrawPicker(e.Graphics, ClientRectangle,
                ControlRenderHelper.StyleFromFlags(_isMouseOver, Enabled, _isMouseDown), null, Text, Font, true);
        }
    }
}
