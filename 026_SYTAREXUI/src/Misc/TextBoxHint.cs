/*
 * Text box that draws a gray, centered hint over itself while it holds no text. WndProc lets the
 * base control handle WM_PAINT first and then draws the hint on top with its own Graphics, inset 2
 * pixels from the client edges. Setting Hint invalidates the control so the change shows.
 */
using System.Drawing;
using System.Windows.Forms;

namespace SYTAREX.UI.Misc
{
    /// <summary>
    /// Control that allows a textbox to show a hint when it's empty
    /// </summary>
    public class TextBoxHint : TextBox
    {
        private string _hint = string.Empty;
        private const int WM_PAINT = 0x000F;

        public TextBoxHint()
        {
        }

        protected override void WndProc(ref Message m)
        {
            base.WndProc(ref m);
            if (m.Msg == WM_PAINT)
            {
                // Both checks are needed: typed text hides the hint, and an empty hint draws
                // nothing.
                if (string.IsNullOrEmpty(Text) && !string.IsNullOrEmpty(_hint))
                {
                    using (var g = CreateGraphics())
                    {
                        using (StringFormat format = new StringFormat())
                        {
                            format.Alignment = StringAlignment.Center;
                            format.LineAlignment = StringAlignment.Center;
                            var rc = ClientRectangle;
                            rc.Inflate(-2, -2);
                            g.DrawString(_hint, Font, Brushes.DarkGray, rc, format);
                        }
                    }
                }
            }
        }

        public string Hint
        {
            get { return _hint; }
            set
            {
                _hint = value;
                Invalidate();
            }
        }
    }
}
