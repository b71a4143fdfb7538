using SYTAREX.UI.Extensions;

namespace SYTAREX.UI.Style
{
    /// <summary>
    /// A small button showing a line of the current weight; clicking offers other weights.
    /// </summary>
    [DefaultEvent("Changed")]
    public class StyleLineWeight : Control
    {
        static readonly float[] Weights = { 1, 2, 3, 4, 6, 8 };
        private float _lineWeight = 1;
        private Image _glyph;

        public event SimpleEventHandler Changed;

        public StyleLineWeight()
        {
            SetStyle(ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw, true);
            Size = new Size(60, 16);
        }

        public float LineWeight
        {
            get => _lineWeight;
            set { _lineWeight = value; Invalidate(); }
        }

        public Image Glyph
        {
            get => _glyph;
            set { _glyph = value; Invalidate(); }
        }

        protected override void OnClick(EventArgs e)
        {
            base.OnClick(e);
            var menu = new ContextMenuStrip();
            foreach (float weight in Weights)
            {
                var item = (ToolStripMenuItem)menu.Items.Add(weight + " pt");
                item.Checked = weight == _lineWeight;
                item.Click += (s, a) =>
                {
                    LineWeight = weight;
                    Changed?.Invoke(this);
                };
            }
            menu.Show(this, this.GetBL());
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            var rect = ClientRectangle;
            if (_glyph != null)
            {
                e.Graphics.DrawImageCenterLeft(_glyph, rect);
                rect = rect.NudgeLeftSide(_glyph.Width + 2);
            }
            using (var pen = new Pen(ForeColor, _lineWeight))
                e.Graphics.DrawLine(pen, rect.Left + 2, rect.Top + rect.Height / 2, rect.Right - 2, rect.Top + rect.Height / 2);
        }
    }
}
