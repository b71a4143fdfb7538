/*
 * Label whose background can be painted from two colors through the DrawBox extension instead of
 * the standard fill. Setting BackColor2 switches this on and repaints. Leaving it at Color.Empty
 * keeps normal label painting, and BorderColor is used only when BorderStyle is FixedSingle.
 */
using System.Drawing;
using System.Windows.Forms;
using SYTAREX.UI.Extensions;

namespace SYTAREX.UI.Misc
{
	public class Header : Label
	{
        private Color _backColor2 = Color.Empty;
        private Color _borderColor = Color.Black;

        public Header()
		{
		}

        protected override void OnPaintBackground(PaintEventArgs e)
        {
            // Color.Empty is the off switch, so the base class paints the plain BackColor.
            if (_backColor2 == Color.Empty)
            {
                base.OnPaintBackground(e);
                return;
            }

            var rc = new Rectangle(0, 0, Width - 1, Height - 1);

            if (BorderStyle == BorderStyle.FixedSingle)
                e.Graphics.DrawBox(rc, BackColor, _backColor2, _borderColor, 0, 90, 1);
            else
                e.Graphics.DrawBox(this.ClientRectangle, this.BackColor, _backColor2, Color.Empty, 0, 90, 1);
        }

        public Color BackColor2
        {
            get { return _backColor2; }
            set { _backColor2 = value; Invalidate(); }
        }

        public Color BorderColor
        {
            get { return _borderColor; }
            // The setter does not repaint, so a new border color shows on the next repaint.
            set { _borderColor = value; }
        }
	}
}
