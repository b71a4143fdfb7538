using SYTAREX.UI.Services;

namespace SYTAREX.UI.Graphite
{
    /// <summary>
    /// A captioned text entry in the Graphite style: the caption (Text) at the left, the value box
    /// beside it.
    /// </summary>
    [Designer(typeof(SpinSliderDesigner))]
    public class SpinTextbox : UserControl, IObjectBinderColumn, IObjectBinderChangeNotification
    {
        private readonly TextBox _box = new TextBox { BorderStyle = BorderStyle.FixedSingle, Dock = DockStyle.Right };
        private int _captionWidth = 61;

        public event SimpleEventHandler BoundPropertyChanged;
        public event EventHandler Changed;

        public SpinTextbox()
        {
            SetStyle(ControlStyles.ResizeRedraw | ControlStyles.SupportsTransparentBackColor | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer, true);
            Size = new Size(200, 20);
            Controls.Add(_box);
            _box.TextChanged += (s, e) =>
            {
                Changed?.Invoke(this, EventArgs.Empty);
                BoundPropertyChanged?.Invoke(this);
            };
            LayoutBox();
        }

        [Browsable(true), EditorBrowsable(EditorBrowsableState.Always), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        public override string Text
        {
            get => base.Text;
            set { base.Text = value; Invalidate(); }
        }

        public int CaptionWidth
        {
            get => _captionWidth;
            set { _captionWidth = value; LayoutBox(); }
        }

        public string Value
        {
            get => _box.Text;
            set => _box.Text = value ?? string.Empty;
        }

        object IObjectBinderColumn.Value
        {
            get => Value;
            set => Value = SYTAREX.Services.SafeDataCaster.ToString(value);
        }

        void LayoutBox() => _box.Width = Math.Max(20, Width - _captionWidth);

        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            LayoutBox();
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            TextRenderer.DrawText(e.Graphics, Text, Font, new Rectangle(2, 0, _captionWidth - 4, Height), ForeColor, TextFormatFlags.VerticalCenter | TextFormatFlags.EndEllipsis);
        }
    }
}
