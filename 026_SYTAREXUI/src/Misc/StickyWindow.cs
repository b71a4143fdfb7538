/*
 * Keeps a top-level child form attached to a parent form. TransparentMove wraps a control in the
 * child and is the only way to build an instance. Every parent event runs UpdateChild, which shows
 * or hides the child, and then MoveChild. On the first show after each Shown event, the child is
 * docked against the parent's right edge. After that, the child follows the parent's movements by
 * the same offset. When the parent is disposed, the handlers are removed and the child is
 * disposed.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace SYTAREX.UI.Misc
{
    public class StickyWindow
    {
        Form _child;
        Point _childLoc;
        Form _parent;
        Point _parentLoc;
        bool _visible;
        bool _firstShow = true;
        /// <summary>
        /// Kept so that the lambda subscribed to Shown can be unsubscribed in parentDisposed.
        /// </summary>
        EventHandler _parentShown;

        StickyWindow(Form parent, Form child)
        {
            _parent = parent;
            _child = child;

            init();
        }

        void childChanged(Object sender, EventArgs e)
        {
        }

        private void init()
        {
            _parent.Move += new EventHandler(parentChanged);
            _parent.Resize += new EventHandler(parentChanged);
            _parent.FormClosed += new FormClosedEventHandler(parentChanged);
            _parent.Disposed += new EventHandler(parentDisposed);
            _parent.ClientSizeChanged += new EventHandler(parentChanged);
            _parent.LocationChanged += new EventHandler(parentChanged);
            _parent.SizeChanged += new EventHandler(parentChanged);
            _parent.VisibleChanged += new EventHandler(parentChanged);
            _parentShown = new EventHandler((o, e) =>
            {
                // Each Shown resets _firstShow, so the child is docked again every time the parent
                // is shown.
                _firstShow = true;
                parentChanged(o, e);
            });
            _parent.Shown += _parentShown;

            _child.Move += new EventHandler(childChanged);
            _child.Resize += new EventHandler(childChanged);
            _child.FormClosed += new FormClosedEventHandler(childChanged);
            _child.ClientSizeChanged += new EventHandler(childChanged);
            _child.LocationChanged += new EventHandler(childChanged);
            _child.SizeChanged += new EventHandler(childChanged);
            _child.VisibleChanged += new EventHandler(childChanged);
            // _visible starts false, so this first call hides the child until Visible is set.
            UpdateChild();
        }

        public bool Visible
        {
            get
            {
                return _visible;
            }
            set
            {
                _visible = value;
                UpdateChild();
            }
        }

        void MoveChild()
        {
            if (Visible)
            {
                // Applies the parent's movement since the last recorded location: a parent moving
                // from (100, 50) to (130, 45) moves a child at (400, 50) to (430, 45). While
                // Visible is false, the record is not updated, so the next move applies the whole
                // change since then.
                int moveX = _parent.Location.X - _parentLoc.X;
                int moveY = _parent.Location.Y - _parentLoc.Y;

                _child.Location = new Point(_child.Location.X + moveX, _child.Location.Y + moveY);

                _parentLoc = _parent.Location;
                _childLoc = _child.Location;
            }
        }

        // A dialog parent may be shown again after it closes, so the child is released only when
        // the parent is disposed.
        private void parentDisposed(Object sender, EventArgs e)
        {
            _parent.Move -= parentChanged;
            _parent.Resize -= parentChanged;
            _parent.FormClosed -= parentChanged;
            _parent.Disposed -= parentDisposed;
            _parent.ClientSizeChanged -= parentChanged;
            _parent.LocationChanged -= parentChanged;
            _parent.SizeChanged -= parentChanged;
            _parent.VisibleChanged -= parentChanged;
            _parent.Shown -= _parentShown;
            _child.Dispose();
        }

        void parentChanged(Object sender, EventArgs e)
        {
            // UpdateChild runs first so that a first-show DockRight resets both recorded
            // locations, making the following move zero.
            UpdateChild();
            MoveChild();
        }

        void UpdateChild()
        {
            if (_visible && _parent.Visible)
            {
                if (_parent.Visible && _parent.Created)
                {
                    if (_firstShow)
                    {
                        _firstShow = false;
                        // The child is owned by the parent's Owner, not by the parent. With no
                        // Owner it is not shown here, though docking still runs.
                        if (!_child.Visible && _parent.Owner != null)
                        {
                            _child.Show(_parent.Owner);
                        }
                        DockRight();
                    }
                    else
                    {
                        if (!_child.Visible && _parent.Owner != null)
                        {
                            _child.Show(_parent.Owner);
                        }
                    }
                }
            }
            else
            {
                _child.Visible = false;
            }
        }

        public void DockRight()
        {
            _child.Top = _parent.Top;
            _child.Height = _parent.Height;
            // The child overlaps the parent's right edge by 16 pixels and matches its top and
            // height. Both locations become the baseline for MoveChild.
            _child.Left = _parent.Right - 16;
            _childLoc = _child.Location;
            _parentLoc = _parent.Location;
        }

        /// <summary>
        /// Because the constructor is private, this is the only way to build an instance. The
        /// returned window stays hidden until Visible is set to true.
        /// </summary>
        public static StickyWindow TransparentMove(Form parent, Control ctl)
        {
            ctl.Dock = DockStyle.Fill;
            NoCloseTransparentMoveForm child = new NoCloseTransparentMoveForm();
            child.Controls.Add(ctl);
            child.TopLevel = true;
            child.ShowInTaskbar = false;
            child.FormBorderStyle = FormBorderStyle.SizableToolWindow;

            return new StickyWindow(parent, child);
        }
    }
}
