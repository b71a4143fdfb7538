using SYTAREX.UI.Extensions;
using SYTAREX.UI.Popups;

namespace SYTAREX.UI.Style
{
    /// <summary>
    /// A small button showing a colour swatch beside its glyph; clicking opens the colour palette.
    /// </summary>
    [DefaultEvent("Changed")]
    public class StyleColor : Control, IColorPicker
    {
        public enum ColorPreviewStyles { Solid, Split }

        private Color _color = Color.Black;
        private Color _oldColor;
        private Image _glyph;
        private sytarexColorPickerPalette _palette;
        private Popup _popup;

        public event SimpleEventHandler Changed;

        public StyleColor()
        {
            SetStyle(ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw, true);
            Size = new Size(60, 16);
        }

        public Color Color
        {
            get => _color;
            set { _color = value; Invalidate(); }
        }

        public Image Glyph
        {
            get => _glyph;
            set { _glyph = value; Invalidate(); }
        }

        public ColorPreviewStyles PreviewStyle { get; set; }
        public bool ShowAlpha { get; set; }
        public bool ShowNone { get; set; }

        protected override void OnClick(EventArgs e)
        {
            base.OnClick(e);
            if (_palette == null)
            {
                _palette = new sytarexColorPickerPalette(this);
                _popup = new Popup(_palette);
                _popup.Closed += (s, a) =>
                {
                    _color = _oldColor;
                    Invalidate();
                    Changed?.Invoke(this);
                };
            }
            _oldColor = _color;
            _palette.ShowAlpha = ShowAlpha;
            _palette.ShowNone = ShowNone;
            _palette.Alpha.Value = _color.IsEmpty ? 0 : 255 - _color.A;
            _palette.PreviewColor = _color;
            _palette.Size = _palette.MinimumSize = _palette.MaximumSize = new Size(_palette.Width, 103 + (ShowAlpha ? 15 : 0) + (ShowNone ? 13 : 0));
            _popup.ShowBelow(this);
        }

        public void AlphaChanged()
        {
            _color = _oldColor = Color.FromArgb(_palette.PreviewColor.A, _oldColor);
            Invalidate();
        }

        public void ColorChanged() => _oldColor = _palette.PreviewColor;

        protected override void Dispose(bool disposing)
        {
            if (disposing)
                _popup?.Dispose();
            base.Dispose(disposing);
        }

        public void ColorPreview()
        {
            _color = _palette.PreviewColor;
            Invalidate();
        }

        public void ColorReset()
        {
            _color = _oldColor;
            Invalidate();
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            var g = e.Graphics;
            var rect = ClientRectangle;
            if (_glyph != null)
            {
                g.DrawImageCenterLeft(_glyph, rect);
                rect = rect.NudgeLeftSide(_glyph.Width + 2);
            }
            rect.Width -= 1;
            rect.Height -= 1;
            if (_color.IsEmpty)
            {
                g.DrawLine(Pens.Black, rect.Left, rect.Top, rect.Right, rect.Bottom);
                g.DrawLine(Pens.Black, rect.Left, rect.Bottom, rect.Right, rect.Top);
            }
            else
                using (var brush = new SolidBrush(PreviewStyle == ColorPreviewStyles.Solid ? Color.FromArgb(255, _color) : _color))
                    g.FillRectangle(brush, rect);
            g.DrawRectangle(Pens.SlateGray, rect);
        }
    }
}
