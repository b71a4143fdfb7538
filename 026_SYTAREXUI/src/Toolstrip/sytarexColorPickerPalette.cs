namespace SYTAREX.UI
{
    /// <summary>
    /// The colour grid shown by the colour pickers. Hovering previews a colour, clicking picks it
    /// and closes the popup; the optional rows set transparency and "no colour". The owner
    /// (IColorPicker) is told of each step.
    /// </summary>
    public class sytarexColorPickerPalette : UserControl
    {
        const int CELL = 16, COLUMNS = 10, ROWS = 6, PAD = 3;
        static readonly Color[] Colors = BuildColors();

        internal IColorPicker _Parent;
        private Color _previewColor;
        private bool _showAlpha, _showNone;

        /// <summary>
        /// Transparency, 0 (opaque) to 255.
        /// </summary>
        public readonly TrackBar Alpha = new TrackBar { Minimum = 0, Maximum = 255, TickStyle = TickStyle.None, AutoSize = false, Height = 15 };

        public sytarexColorPickerPalette(IColorPicker parent)
        {
            _Parent = parent;
            SetStyle(ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer, true);
            BackColor = Color.White;
            Size = new Size(COLUMNS * CELL + PAD * 2, 103);
            Alpha.SetBounds(PAD, ROWS * CELL + PAD * 2, COLUMNS * CELL, 15);
            Alpha.Visible = false;
            Alpha.ValueChanged += (s, e) =>
            {
                if (_previewColor.IsEmpty)
                    return;
                _previewColor = Color.FromArgb(255 - Alpha.Value, _previewColor);
                _Parent?.AlphaChanged();
            };
            Controls.Add(Alpha);
        }

        static Color[] BuildColors()
        {
            var colors = new List<Color>();
            for (int i = 0; i < COLUMNS; i++)
            {
                int grey = 255 * i / (COLUMNS - 1);
                colors.Add(Color.FromArgb(grey, grey, grey));
            }
            Color[] hues = { Color.Red, Color.OrangeRed, Color.Orange, Color.Gold, Color.Yellow, Color.LimeGreen, Color.Green, Color.DeepSkyBlue, Color.Blue, Color.Purple };
            foreach (float light in new[] { 0.2f, 0.4f, 0f, -0.3f, -0.55f })
                foreach (var hue in hues)
                    colors.Add(light >= 0 ? ControlPaint.Light(hue, light * 4) : ControlPaint.Dark(hue, -light));
            return colors.ToArray();
        }

        public Color PreviewColor
        {
            get => _previewColor;
            set { _previewColor = value; Invalidate(); }
        }

        public bool ShowAlpha
        {
            get => _showAlpha;
            set { _showAlpha = value; Alpha.Visible = value; }
        }

        public bool ShowNone
        {
            get => _showNone;
            set { _showNone = value; Invalidate(); }
        }

        Rectangle CellRect(int index) => new Rectangle(PAD + index % COLUMNS * CELL, PAD + index / COLUMNS * CELL, CELL - 2, CELL - 2);

        Rectangle NoneRect => new Rectangle(PAD, Height - 13 - PAD, COLUMNS * CELL, 13);

        int CellAt(Point pt)
        {
            for (int i = 0; i < Colors.Length; i++)
                if (CellRect(i).Contains(pt))
                    return i;
            return -1;
        }

        Color WithAlpha(Color color) => _showAlpha ? Color.FromArgb(255 - Alpha.Value, color) : color;

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            int cell = CellAt(e.Location);
            if (cell < 0)
                return;
            _previewColor = WithAlpha(Colors[cell]);
            _Parent?.ColorPreview();
            Invalidate();
        }

        protected override void OnMouseLeave(EventArgs e)
        {
            base.OnMouseLeave(e);
            _Parent?.ColorReset();
        }

        protected override void OnMouseClick(MouseEventArgs e)
        {
            base.OnMouseClick(e);
            int cell = CellAt(e.Location);
            if (cell >= 0)
                _previewColor = WithAlpha(Colors[cell]);
            else if (_showNone && NoneRect.Contains(e.Location))
                _previewColor = Color.Empty;
            else
                return;
            _Parent?.ColorChanged();
            (Parent as ToolStripDropDown)?.Close();
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            var g = e.Graphics;
            for (int i = 0; i < Colors.Length; i++)
            {
                var r = CellRect(i);
                using (var brush = new SolidBrush(Colors[i]))
                    g.FillRectangle(brush, r);
                g.DrawRectangle(Colors[i].ToArgb() == Color.FromArgb(255, _previewColor).ToArgb() ? Pens.Black : Pens.Silver, r);
            }
            if (_showNone)
                TextRenderer.DrawText(g, "No Colour", Font, NoneRect, ForeColor, TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter);
        }
    }
}
