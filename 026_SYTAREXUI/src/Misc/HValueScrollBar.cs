/*
 * Lays out, draws and hit-tests a horizontal value scroll bar made of three elements in _elems: a
 * left button, a right button and a thumb that shows the current value as text.
 * UpdateElementsLayout pins the buttons to both ends and sizes the thumb, then places it through
 * UpdateTrackerPosition. SetPosition maps a pointer x back to a value over the same track range.
 * OnPaint uses visual-style theme parts when a Scrollbar theme opens and classic ControlPaint
 * drawing otherwise.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using SYTAREX.UI.OS;

namespace SYTAREX.UI.Misc
{
    public class HValueScrollBar : ValueScrollBar
    {
        protected override void OnPaint(PaintEventArgs e)
        {
            IntPtr hTheme = Win32.OpenThemeData2(Handle, "Scrollbar");
            if (hTheme != IntPtr.Zero)
            {
                // GDI+ calls on e.Graphics fail while this device context is held, so it is
                // released before the value text is drawn below.
                IntPtr hdc = e.Graphics.GetHdc();

                Win32.RECT bounds = new Win32.RECT(0, 0, Width, Height);
                Win32.DrawThemeBackground2(hTheme, hdc, 4, 4, ref bounds);

                bounds = (Win32.RECT)_elems[0].Bounds;
                // Moving Top up one pixel draws each themed part one pixel taller than its stored
                // bounds.
                --bounds.Top;
                Win32.DrawThemeBackground2(hTheme, hdc, 1, (int)_elems[0].State + 8, ref bounds);

                bounds = (Win32.RECT)_elems[1].Bounds;
                --bounds.Top;
                Win32.DrawThemeBackground2(hTheme, hdc, 1, (int)_elems[1].State + 12, ref bounds);

                bounds = (Win32.RECT)_elems[2].Bounds;
                --bounds.Top;
                Win32.DrawThemeBackground2(hTheme, hdc, 2, (int)_elems[2].State, ref bounds);

                e.Graphics.ReleaseHdc(hdc);
                Win32.CloseThemeData2(hTheme);
            }
            else
            {
                e.Graphics.FillRectangle(SystemBrushes.ControlLightLight, ClientRectangle);

                ControlPaint.DrawScrollButton(e.Graphics, _elems[0].Bounds, ScrollButton.Left, _elems[0].ToButtonState());
                ControlPaint.DrawScrollButton(e.Graphics, _elems[1].Bounds, ScrollButton.Right, _elems[1].ToButtonState());

                ControlPaint.DrawButton(e.Graphics, _elems[2].Bounds, ButtonState.Normal);
            }

            using (StringFormat fmt = new StringFormat(StringFormatFlags.NoWrap))
            {
                fmt.LineAlignment =
                    fmt.Alignment = StringAlignment.Center;
                e.Graphics.DrawString(Value.ToString(), Font, Enabled ? Brushes.Black : Brushes.Gray, _elems[2].Bounds, fmt);
            }
        }

        protected override void SetPosition(int x, int y)
        {
            // Only x is used: the offset starts at the left button's right edge, and the range is
            // the gap between the buttons minus the thumb width. With buttons ending at 17 and
            // starting at 183 and a 40-pixel thumb, the range is 126. ValueChanged is raised only
            // when SetPercentage returns true.
            if (SetPercentage(
                x - _elems[0].Bounds.Right,
                _elems[1].Bounds.Left - _elems[0].Bounds.Right - _elems[2].Bounds.Width))
            {
                RaiseValueChanged();
            }
        }

        protected override void UpdateElementsLayout()
        {
            _elems[0].Bounds = new Rectangle(
                0, 0,
                SystemInformation.HorizontalScrollBarHeight, Height);
            _elems[1].Bounds = Rectangle.FromLTRB(
                Width - _elems[0].Bounds.Width, 0,
                Width, Height);
            _elems[2].Bounds.Height = Height;

            using (Graphics gfx = CreateGraphics())
            {
                // The thumb must fit the longest value text, so both bounds are measured and 4
                // pixels of padding are added; for example, with Minimum -100 and Maximum 50,
                // "-100" sets the width.
                float widMax = Math.Max(
                    gfx.MeasureString(Maximum.ToString(), Font).Width,
                    gfx.MeasureString(Minimum.ToString(), Font).Width) + 4
                    ;
                _elems[2].Bounds.Width = (int)widMax;
            }

            // Runs last because the thumb position depends on the width just computed.
            UpdateTrackerPosition();
        }

        protected override void UpdateTrackerPosition()
        {
            // The inverse of SetPosition: GetPercentage over the same range gives an offset, which
            // is shifted past the left button.
            _elems[2].Bounds.Location = new Point(
                GetPercentage(_elems[1].Bounds.Left - _elems[0].Bounds.Right - _elems[2].Bounds.Width) + _elems[0].Bounds.Right,
                0);
        }
    }
}
