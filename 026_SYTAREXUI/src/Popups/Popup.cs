/*
 * Shows an arbitrary control as a borderless drop-down that opens next to another control. The
 * constructor wraps the content in a single ToolStripControlHost and links it back to the popup
 * when it is a PopupContentControl or PopupContentUserControl. Every Show variant calls
 * ResizeContents before showing, which pins the content to one size and copies its Region so the
 * drop-down matches it. The placement methods then pick above or below, and left or right, from
 * screen bounds.
 */
using SYTAREX.UI.Extensions;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Security.Permissions;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using SYTAREX.Services;

namespace SYTAREX.UI.Popups
{
    [ToolboxItem(false)]
    [ToolboxBitmap(@"P:\_Net\SYTAREX\sytarexLibrary\sytarexPopups\Popup\Toolbox.png")]
    public class Popup
        : ToolStripDropDown
    {
        private bool _blnAcceptAlt;

        private bool _blnFocusOnOpen;
        private Control _content;
        private ToolStripControlHost _host;

        private void SetOwnerItem(Control control)
        {
            if (control != null)
            {
                if (control.Parent != null)
                {
                    SetOwnerItem(control.Parent);
                }
            }
        }

        /// <summary>
        /// When KeepOpen is true, every close request is cancelled, so the popup stays visible
        /// until KeepOpen is cleared and Close is called again.
        /// </summary>
        protected override void OnClosing(ToolStripDropDownClosingEventArgs e)
        {
            base.OnClosing(e);

            if (this.KeepOpen)
            {
                e.Cancel = true;
            }
        }

        /// <summary>
        ///     Create drop-down using given control
        /// </summary>
        /// <param name="content">The content</param>
        public Popup(Control content)
        {
            if (content == null)
            {
                throw new ArgumentNullException("content");
            }
            this.AutoSize = false;
            this.DoubleBuffered = true;
            this.ResizeRedraw = true;

            if (content is PopupContentControl)
            {
                (content as PopupContentControl)._popup = this;
            }

            if (content is PopupContentUserControl)
            {
                (content as PopupContentUserControl)._popup = this;
            }

            _content = content;

            _host = new ToolStripControlHost(content);
            // The chained assignment clears padding and margin on both the host and the drop-down,
            // so the content fills the popup edge to edge with no offset.
            _host.Padding = _host.Margin = this.Margin = this.Padding = Padding.Empty;
            ResizeContents();
        }

        protected override void Dispose(bool disposing)
        {
            if (_content != null && !_content.IsDisposed)
            {
                _content = null;
            }

            if (_host != null && !_host.IsDisposed)
            {
                _host = null;
            }

            base.Dispose(disposing);
        }

        public void ResizeContents()
        {
            Items.Remove(_host);
            // Setting MinimumSize and MaximumSize to the current size stops ToolStrip layout from
            // stretching or shrinking the content. The host is taken out of Items while the sizes
            // change and is added back afterwards.
            _content.MinimumSize = _content.MaximumSize = _content.Size;
            _host.Size = _content.Size;
            this.Size = _content.Size;
            _content.Location = Point.Empty;
            Items.Add(_host);
            UpdateRegion();
        }

        public void ResizeContents(Size newSize)
        {
            this.SuspendLayout();
            // Layout and the resize can move the drop-down, so its screen position is saved here
            // and put back after ResumeLayout.
            Point old = this.Location;
            Items.Remove(_host);
            _content.MinimumSize = newSize;
            _content.MaximumSize = newSize;
            _content.Size = newSize;
            _host.Size = newSize;
            this.Size = newSize;
            Items.Add(_host);
            UpdateRegion();
            this.ResumeLayout();
            this.Location = old; // restore the location
        }

        /// <summary>
        /// The old region is disposed before it is replaced. The content's region is cloned so the
        /// popup owns a copy it can dispose on the next call. With no content region, the popup
        /// stays rectangular.
        /// </summary>
        protected void UpdateRegion()
        {
            if (this.Region != null)
            {
                this.Region.Dispose();
                this.Region = null;
            }

            if (_content.Region != null)
            {
                this.Region = _content.Region.Clone();
            }
        }

        /// <summary>
        /// The extra style lets the popup appear without taking activation from the window that
        /// owns it.
        /// </summary>
        protected override CreateParams CreateParams
        {
            [SecurityPermission(SecurityAction.LinkDemand, Flags = SecurityPermissionFlag.UnmanagedCode)]
            get
            {
                CreateParams cpar = base.CreateParams;
                cpar.ExStyle |= 0x08000000;//Turn on WS_EX_NOACTIVATE flag
                return cpar;
            }
        }

        protected override void SetVisibleCore(bool visible)
        {
            // With FocusOnOpen set, the window is made fully transparent while it becomes visible,
            // and then its opacity is restored. For example, 1.0 becomes 0 during the base call
            // and then 1.0 again.
            double opacityOrg = Opacity;
            if (visible)
            {
                if (_blnFocusOnOpen)
                {
                    Opacity = 0;
                }
            }
            base.SetVisibleCore(visible);
            if (visible)
            {
                if (_blnFocusOnOpen)
                {
                    Opacity = opacityOrg;
                }
            }
        }

        public Control Content
        {
            get { return _content; }
            set
            {
                // A new host with zero padding replaces the old one only for a different, non-null
                // control. Its size is not set until ResizeContents runs, which every Show method
                // does.
                if (value != null && _host != null && value != _content)
                {
                    Items.Remove(_host);
                    _host = new ToolStripControlHost(value);
                    _host.Padding = _host.Margin = Padding.Empty;
                    Items.Add(_host);
                }
                _content = value;
            }
        }

        public bool KeepOpen
        { get; set; }

        public bool FocusOnOpen
        {
            get { return _blnFocusOnOpen; }
            set { _blnFocusOnOpen = value; }
        }

        public bool AcceptAlt
        {
            get { return _blnAcceptAlt; }
            set { _blnAcceptAlt = value; }
        }

        public static Popup DropDownControl(Control content)
        {
            return new Popup(content);
        }

        public void ShowBelow(Control control)
        {
            SetOwnerItem(control);
            ResizeContents();
            // The screen point of the control's bottom-left corner anchors the popup's top-left
            // corner.
            Show(control.PointToScreen(new Point(0, control.Height)), ToolStripDropDownDirection.BelowRight);
        }

        public void ShowAbove(Control control)
        {
            SetOwnerItem(control);
            ResizeContents();
            Show(control.PointToScreen(new Point(0, 0)), ToolStripDropDownDirection.AboveRight);
        }

        public void ShowSmartPlacement(Control control)
        {
            SetOwnerItem(control);
            ResizeContents();

            // If the helper finds no screen, the primary screen's bounds decide whether the popup
            // fits below.
            Screen SaScreen = ScreenHelper.GetControlScreen(control) ?? Screen.PrimaryScreen;

            // Opens above when the popup's height added below the control would pass the screen's
            // bottom edge; otherwise it opens below.
            if (control.GetBLScreen().Y + this.Height > SaScreen.Bounds.Bottom)
            {  // doesn't fit below
                Show(control.GetTLScreen(), ToolStripDropDownDirection.AboveRight);
            }
            else
            {
                Show(control.PointToScreen(control.GetBL()), ToolStripDropDownDirection.BelowRight);
            }
        }

        public void Show(Control control)
        {
            ResizeContents();

            // The whole client rectangle is used as the area the popup opens against.
            Show(control, control.ClientRectangle);
        }

        public void Show(Control control, Rectangle area)
        {
            if (control == null)
            {
                throw new ArgumentNullException("control");
            }
            SetOwnerItem(control);
            // The area's bottom-left corner in screen coordinates. It is used only for the fit
            // tests below; the Show calls pass points relative to the control.
            var position = control.PointToScreen(new Point(area.Left, area.Top + area.Height));

            var screen = Screen.FromControl(control).WorkingArea;

            // The X value is clamped so the popup's right edge meets the working area's right
            // edge. For example, right edge 1920, X 1800 and width 200 give X = 1720.
            if (position.X + this.Size.Width > screen.Left + screen.Width)
            {
                position.X = (screen.Left + screen.Width) - this.Size.Width;
            }

            // Continuing that example with a control 100 wide: 1720 + 100 + 200 = 2020 > 1920, so
            // the popup aligns to the area's right edge and grows leftward.
            if (position.X + control.Width + this.Width > Screen.FromControl(control).WorkingArea.Right) //X Axis out of winBounds
            {
                if (position.Y + control.Height + this.Height > Screen.FromControl(control).WorkingArea.Bottom)//Y Axis out of winBounds
                {
                    // using -6 for the y component, so as the pop-up combobox sits on top
                    // of the control
                    Show(control, new Point(area.Right, area.Top - 6), ToolStripDropDownDirection.AboveLeft);
                }
                else
                {
                    Show(control, new Point(area.Right, area.Bottom), ToolStripDropDownDirection.BelowLeft);
                }
            }
            else
            {
                if (position.Y + control.Height + this.Height > Screen.FromControl(control).WorkingArea.Bottom)//Y Axis out of winBounds
                {
                    Show(control, new Point(area.Left, area.Top - 6), ToolStripDropDownDirection.AboveRight);
                }
                else
                {
                    Show(control, new Point(area.Left, area.Bottom), ToolStripDropDownDirection.BelowRight);
                }
            }
        }
    }
}
