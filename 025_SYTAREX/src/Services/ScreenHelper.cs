/*
 * Positions WinForms forms relative to other controls, to the screens of a multi-monitor setup,
 * and to the edges of a screen's working area. The lookup methods find the screen under a form,
 * control or the cursor by testing points against each screen's bounds. They try the top-left
 * corner first, then the centre, then the bottom-right corner, and return null when none match.
 * The placement methods compute a new location or size. CenterFormOnForm and MakeFormVisible then
 * call VerifyScreenBounds, which finds the form's screen, falls back to the primary screen, and
 * lets FitFormToScreen pull a normal-state form back inside that screen's working area.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using System.Drawing;

namespace SYTAREX.Services
{
    public static class ScreenHelper
    {
        public static void CenterFormOnForm(Form form, Control centerOn)
        {
            // A top-level form's Left and Top are already screen coordinates. A child control's
            // Location is relative to its parent and must be converted first. Centring a 200×100
            // form on a 400×300 form at (100,100) gives (100+200−100, 100+150−50) = (200,200).
            if (centerOn is Form)
            {
                form.Location = new Point(centerOn.Left + centerOn.Width / 2 - form.Width / 2, centerOn.Top + centerOn.Height / 2 - form.Height / 2);
                VerifyScreenBounds(form);
            }
            else
            {
                Point location;
                if (centerOn.Parent != null)
                {
                    // The conversion uses the parent because the control's Location is expressed
                    // in the parent's client coordinates.
                    location = centerOn.Parent.PointToScreen(centerOn.Location);
                }
                else
                {
                    location = centerOn.PointToScreen(centerOn.Location);
                }
                form.Location = new Point(location.X + centerOn.Width / 2 - form.Width / 2, location.Y + centerOn.Height / 2 - form.Height / 2);
                VerifyScreenBounds(form);
            }
        }
        public static void CenterFormOnScreen(Form form, Screen screen)
        {
            // Centres within the working area, so the taskbar is left out. Unlike
            // CenterFormOnForm, no bounds check follows.
            form.Location = new Point(screen.WorkingArea.Left + screen.WorkingArea.Width / 2 - form.Width / 2, screen.WorkingArea.Top + screen.WorkingArea.Height / 2 - form.Height / 2);
        }
        public static void DockWindowLeft(Form form, Screen screen = null)
        {
            if (screen == null)
            {
                // With no screen given, the screen holding the form's centre is chosen. If the
                // centre lies on no screen, the primary screen is used.
                var formCenter = new Point(form.Left + form.Width / 2, form.Top + form.Height / 2);
                foreach (var x in Screen.AllScreens)
                {
                    if (x.Bounds.Contains(formCenter))
                    {
                        screen = x;
                        break;
                    }
                }
            }
            if (screen == null) screen = Screen.PrimaryScreen;
            // The width is kept. Only the position and the height, which spans the full working
            // area, change.
            form.Left = screen.WorkingArea.Left;
            form.Top = screen.WorkingArea.Top;
            form.Height = screen.WorkingArea.Height;
        }
        public static void DockWindowRight(Form form, Screen screen = null)
        {
            if (screen == null)
            {
                var formCenter = new Point(form.Left + form.Width / 2, form.Top + form.Height / 2);
                foreach (var x in Screen.AllScreens)
                {
                    if (x.Bounds.Contains(formCenter))
                    {
                        screen = x; break;
                    }
                }
            }
            if (screen == null) screen = Screen.PrimaryScreen;
            // For a working area ending at x=1920 and a form 400 wide, Left becomes 1520.
            form.Left = screen.WorkingArea.Right - form.Width;
            form.Top = screen.WorkingArea.Top;
            form.Height = screen.WorkingArea.Height;
        }
        public static void FillScreenWithForm(Screen screen, Form form)
        {
            // The form is shrunk and restored to Normal before it is moved, so the new location
            // applies to a normal window. Maximizing then fills whichever screen the form's
            // location now lies on.
            form.Size = new Size(200, 200);
            form.WindowState = FormWindowState.Normal;
            form.Location = screen.Bounds.Location;
            form.WindowState = FormWindowState.Maximized;
        }
        public static Screen FindPortraitScreen()
        {
            foreach (var x in Screen.AllScreens)
            {
                // Only a screen strictly taller than it is wide counts. A square screen does not.
                // With no such screen, the primary screen is returned.
                if (x.Bounds.Height > x.Bounds.Width)
                    return x;
            }
            return Screen.PrimaryScreen;
        }
        public static void FitFormToScreen(Screen screen, Form form)
        {
            // Maximized and minimized forms are left alone, as are forms already fully inside the
            // working area.
            if (form.WindowState != FormWindowState.Normal) return;
            if (screen.WorkingArea.Contains(form.Bounds)) return;
            // top and left first
            if (form.Top < screen.WorkingArea.Top)
                form.Top = screen.WorkingArea.Top;
            // Top and left are clamped first, so the right and bottom checks below see the
            // corrected position.
            if (form.Left < screen.WorkingArea.Left)
                form.Left = screen.WorkingArea.Left;

            if (form.Right > screen.WorkingArea.Right)
            {
                // A form wider than the working area is shrunk from its already clamped Left. A
                // narrower one is shifted left by its overflow: Left 1800 and width 400 on an area
                // ending at 1920 overflow by 280, giving Left 1520.
                if (form.Width > screen.WorkingArea.Width) // if width is bigger than screen width, resize to fit
                    form.Width = screen.WorkingArea.Right - form.Left;
                else
                    form.Left -= (form.Right - screen.WorkingArea.Right);

            }
            if (form.Bottom > screen.WorkingArea.Bottom)
            {
                if (form.Height > screen.WorkingArea.Height) // if height is bigger than screen height, resize to fit
                    form.Height = screen.WorkingArea.Bottom - form.Top;
                else
                    form.Top -= (form.Bottom - screen.WorkingArea.Bottom);
            }
        }
        /// <summary>
        /// Needs a non-null Parent, because the control's points are converted through the parent's
        /// coordinates. It checks the top-left corner, then the centre, then the bottom-right
        /// corner.
        /// </summary>
        public static Screen GetControlScreen(this Control control)
        {
            var topLeft = control.Parent.PointToScreen(control.Location);
            foreach (var x in Screen.AllScreens)
            {
                if (x.Bounds.Contains(topLeft))
                    return x;
            }
            topLeft = control.Parent.PointToScreen(new Point(control.Left + control.Width / 2, control.Top + control.Height / 2));
            foreach (var x in Screen.AllScreens)
            {
                if (x.Bounds.Contains(topLeft))
                    return x;
            }
            topLeft = control.Parent.PointToScreen(new Point(control.Right, control.Bottom));
            foreach (var x in Screen.AllScreens)
            {
                if (x.Bounds.Contains(topLeft))
                    return x;
            }
            return null;
        }
        public static Screen GetCursorScreen()
        {
            foreach (var x in Screen.AllScreens)
            {
                // Returns null when the cursor lies on no screen's bounds.
                if (x.Bounds.Contains(Cursor.Position))
                    return x;
            }
            return null;
        }
        /// <summary>
        /// The bottom-right test uses Right and Bottom, one pixel past the form's last pixel.
        /// Returns null when none of the three points lies on a screen.
        /// </summary>
        public static Screen GetFormScreen(Form form)
        {
            foreach (var x in Screen.AllScreens)
            {
                if (x.Bounds.Contains(form.Location))
                    return x;
            }
            var formCenter = new Point(form.Left + form.Width / 2, form.Top + form.Height / 2);
            foreach (var x in Screen.AllScreens)
            {
                if (x.Bounds.Contains(formCenter))
                    return x;
            }
            formCenter = new Point(form.Right, form.Bottom);
            foreach (var x in Screen.AllScreens)
            {
                if (x.Bounds.Contains(formCenter))
                    return x;
            }
            return null;
        }
        /// <summary>
        /// Same search as GetFormScreen, offered as an extension method on Form.
        /// </summary>
        public static Screen GetScreen(this Form form)
        {
            foreach (var x in Screen.AllScreens)
            {
                if (x.Bounds.Contains(form.Location))
                    return x;
            }
            var formCenter = new Point(form.Left + form.Width / 2, form.Top + form.Height / 2);
            foreach (var x in Screen.AllScreens)
            {
                if (x.Bounds.Contains(formCenter))
                    return x;
            }
            formCenter = new Point(form.Right, form.Bottom);
            foreach (var x in Screen.AllScreens)
            {
                if (x.Bounds.Contains(formCenter))
                    return x;
            }
            return null;
        }
        public static void MakeFormVisible(Form form)
        {
            // A minimized form is restored first, because FitFormToScreen only adjusts forms in
            // the Normal state.
            if (form.WindowState == FormWindowState.Minimized)
                form.WindowState = FormWindowState.Normal;
            form.BringToFront();
            VerifyScreenBounds(form);
            form.Activate();

        }
        public static int MinScreenHeight()
        {
            // Starts from a large value so that the first screen's height always replaces it.
            int h = 999999999;
            foreach (var x in Screen.AllScreens)
            {
                if (x.WorkingArea.Height < h)
                    h = x.WorkingArea.Height;
            }
            return h;
        }
        public static void MoveToDebugScreen(Form form)
        {
        }
        public static void VerifyScreenBounds(Form form)
        {
            var screen = GetFormScreen(form);
            // A form found on no screen is fitted to the primary screen, which moves it back into
            // view.
            if (screen == null) screen = Screen.PrimaryScreen;
            FitFormToScreen(screen, form);
        }

        public static Screen SecondaryScreen
        {
            get
            {
                foreach (Screen screen in Screen.AllScreens)
                {
                    // Returns the first screen that is not the primary one. With a single monitor,
                    // the primary screen itself is returned.
                    if (screen != Screen.PrimaryScreen)
                        return screen;
                }
                return Screen.PrimaryScreen;
            }
        }
    }
}
