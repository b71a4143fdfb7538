namespace SYTAREX.UI.Popups
{
    /// <summary>
    /// A tool tip that can show an image beside its text.
    /// </summary>
    public class SuperTooltip : ToolTip
    {
        private readonly Dictionary<Control, Image> _images = new Dictionary<Control, Image>();

        public SuperTooltip() { Init(); }

        public SuperTooltip(IContainer container) : base(container) { Init(); }

        void Init()
        {
            Popup += OnPopup;
            Draw += OnDraw;
        }

        /// <summary>
        /// How long a tip stays shown, in milliseconds.
        /// </summary>
        public int ShowDelay
        {
            get => AutoPopDelay;
            set => AutoPopDelay = value;
        }

        public void SetToolTipImage(Control control, Image image)
        {
            if (image == null)
                _images.Remove(control);
            else
                _images[control] = image;
            OwnerDraw = _images.Count > 0;
        }

        public Image GetToolTipImage(Control control) => _images.TryGetValue(control, out Image image) ? image : null;

        void OnPopup(object sender, PopupEventArgs e)
        {
            var image = GetToolTipImage(e.AssociatedControl);
            if (image != null)
                e.ToolTipSize = new Size(e.ToolTipSize.Width + image.Width + 4, Math.Max(e.ToolTipSize.Height, image.Height + 4));
        }

        void OnDraw(object sender, DrawToolTipEventArgs e)
        {
            e.DrawBackground();
            e.DrawBorder();
            var image = GetToolTipImage(e.AssociatedControl);
            var bounds = e.Bounds;
            if (image != null)
            {
                e.Graphics.DrawImage(image, bounds.X + 2, bounds.Y + 2, image.Width, image.Height);
                bounds = Rectangle.FromLTRB(bounds.X + image.Width + 4, bounds.Y, bounds.Right, bounds.Bottom);
            }
            TextRenderer.DrawText(e.Graphics, e.ToolTipText, e.Font, bounds, SystemColors.InfoText, TextFormatFlags.VerticalCenter | TextFormatFlags.Left | TextFormatFlags.WordBreak);
        }
    }
}
