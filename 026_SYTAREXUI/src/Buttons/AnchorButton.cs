/*
 * Provides a fixed 23 by 23 pixel control for choosing anchor edges. Four edge flags are painted
 * as handles over a resource bitmap, and clicking a handle changes the flags and raises Changed.
 * OnMouseMove and OnMouseLeave store the pointer in _ptMouse, which OnPaint reads to draw hover
 * highlights. OnMouseUp edits the flags through the Anchor properties, so each change also
 * repaints. Mode chooses between toggling edges on their own and keeping one edge per axis, and
 * AnchorCorner reads or writes the flags as a single corner.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using SYTAREX.UI.Buttons;

namespace SYTAREX.UI.Buttons
{
    public class AnchorButton : System.Windows.Forms.Control
    {

        #region  Enumerations 

        /// <summary>
        /// In Any mode a click toggles only the hit edge. In SingleAxis mode a click sets that edge
        /// and clears its opposite, and assigning Mode derives bottom and right from top and left.
        /// </summary>
        public enum AnchorButtonModes
        {
            Any,
            SingleAxis
        }

        public enum AnchorCorners
        {
            None,
            TL,
            TR,
            BL,
            BR
        }

        #endregion

        #region Designer Logic

        public AnchorButton()
        {
            SetStyle(ControlStyles.ResizeRedraw | ControlStyles.SupportsTransparentBackColor | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer, true);
            InitializeComponent();
            // Setting MinimumSize and MaximumSize to the same value locks the size to the 23-pixel
            // grid that the handle rectangles below are laid out in.
            Size = MinimumSize = MaximumSize = new Size(23, 23);
        }

        private void InitializeComponent()
        {
            base.SuspendLayout();
            Margin = new System.Windows.Forms.Padding(2);
            Size = MinimumSize = MaximumSize = new Size(23, 23);
            base.ResumeLayout(false);
        }

        #endregion

        #region Mandatory Events

        /// <summary>
        /// Raised only from OnMouseUp after a click on a handle. Setting the Anchor, AnchorCorner
        /// or Mode properties in code does not raise it.
        /// </summary>
        public event SimpleEventHandler Changed;

        #endregion

        #region Private Variables

        /// <summary>
        /// The bitmap is drawn whole as the background, and the handle states are copied from
        /// regions starting at row 23 and below.
        /// </summary>
        private Bitmap _bmpBG = SYTAREX.UI.Properties.Resources.AlignmentButton;
        private bool _anchorLeft = true;
        private bool _anchorRight = true;
        private bool _anchorTop = true;
        private bool _anchorBottom = true;
        private AnchorButtonModes _Mode = AnchorButtonModes.SingleAxis;
        /// <summary>
        /// Last pointer position in client coordinates. Point.Empty, which is (0,0), lies in none
        /// of the handle rectangles, so it means no hover highlight.
        /// </summary>
        private Point _ptMouse = Point.Empty;

        #endregion


        /// <summary>
        /// Disposes the bitmap held by this instance only when disposing is true, after the base
        /// control has been disposed.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            base.Dispose(disposing);
            if (disposing)
            {
                _bmpBG?.Dispose();
            }
        }

        #region Properties

        /// <summary>
        /// Each edge setter only stores its flag and repaints. It does not apply the SingleAxis
        /// rule and does not raise Changed.
        /// </summary>
        public bool AnchorLeft
        {
            get
            {
                return _anchorLeft;
            }
            set
            {
                _anchorLeft = value;
                Invalidate();
            }
        }

        public bool AnchorRight
        {
            get
            {
                return _anchorRight;
            }
            set
            {
                _anchorRight = value;
                Invalidate();
            }
        }

        public bool AnchorTop
        {
            get
            {
                return _anchorTop;
            }
            set
            {
                _anchorTop = value;
                Invalidate();
            }
        }

        public bool AnchorBottom
        {
            get
            {
                return _anchorBottom;
            }
            set
            {
                _anchorBottom = value;
                Invalidate();
            }
        }

        public AnchorCorners AnchorCorner
        {
            get
            {
                AnchorCorners cnr = AnchorCorners.None;

                // Corners are checked in the order TR, TL, BR, BL, so when all four flags are set,
                // as they are at start, the result is TR. If neither top nor bottom is set, the
                // result is None.
                if (_anchorTop && _anchorRight)
                {
                    cnr = AnchorCorners.TR;
                }
                else if (_anchorTop && _anchorLeft)
                {
                    cnr = AnchorCorners.TL;
                }
                else if (_anchorBottom && _anchorRight)
                {
                    cnr = AnchorCorners.BR;
                }
                else if (_anchorBottom && _anchorLeft)
                {
                    cnr = AnchorCorners.BL;
                }

                return cnr;
            }
            set
            {
                // All flags are cleared first, so only the two edges of the chosen corner end up
                // set. For example, BL sets bottom and left, and None leaves all four false.
                _anchorTop = false;
                _anchorBottom = false;
                _anchorLeft = false;
                _anchorRight = false;

                if (value == AnchorCorners.BL | value == AnchorCorners.BR)
                {
                    _anchorBottom = true;
                }
                if (value == AnchorCorners.TL | value == AnchorCorners.TR)
                {
                    _anchorTop = true;
                }
                if (value == AnchorCorners.TL | value == AnchorCorners.BL)
                {
                    _anchorLeft = true;
                }
                if (value == AnchorCorners.TR | value == AnchorCorners.BR)
                {
                    _anchorRight = true;
                }

                Invalidate();
            }
        }

        public AnchorButtonModes Mode
        {
            get
            {
                return _Mode;
            }
            set
            {
                _Mode = value;
                // With all four flags set, switching to SingleAxis clears bottom and right. If top
                // is false, bottom becomes true. Switching to Any leaves the flags unchanged.
                if (_Mode == AnchorButtonModes.SingleAxis)
                {
                    _anchorBottom = !_anchorTop;
                    _anchorRight = !_anchorLeft;
                }
                Invalidate();
            }
        }

        /// <summary>
        /// These are the hit-test rectangles for the handles, and also the destination rectangles
        /// when sprite regions are copied in OnPaint, so they must match the bitmap layout.
        /// </summary>
        private Rectangle handleTop
        {
            get
            {
                return new Rectangle(8, 0, 7, 9);
            }
        }

        private Rectangle handleBottom
        {
            get
            {
                return new Rectangle(8, 13, 7, 9);
            }
        }
        private Rectangle handleLeft
        {
            get
            {
                return new Rectangle(0, 8, 9, 7);
            }
        }

        private Rectangle handleRight
        {
            get
            {
                return new Rectangle(13, 8, 9, 7);
            }
        }

        #endregion



        #region Public Functions

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);

            // The bitmap is drawn at the origin and the 23-pixel control crops it. Each handle is
            // then overdrawn with its hover sprite if the pointer is over it, otherwise with its
            // anchored sprite if its flag is set, otherwise it is left as is.
            e.Graphics.DrawImage(_bmpBG, 0, 0);

            if (handleLeft.Contains(_ptMouse))
            {
                e.Graphics.DrawImage(_bmpBG, handleLeft, new Rectangle(0, 54, 9, 7), GraphicsUnit.Pixel);
            }
            else if (AnchorLeft)
            {
                e.Graphics.DrawImage(_bmpBG, handleLeft, new Rectangle(0, 31, 9, 7), GraphicsUnit.Pixel);
            }

            if (handleRight.Contains(_ptMouse))
            {
                e.Graphics.DrawImage(_bmpBG, handleRight, new Rectangle(13, 54, 9, 7), GraphicsUnit.Pixel);
            }
            else if (AnchorRight)
            {
                e.Graphics.DrawImage(_bmpBG, handleRight, new Rectangle(13, 31, 9, 7), GraphicsUnit.Pixel);
            }

            if (handleTop.Contains(_ptMouse))
            {
                e.Graphics.DrawImage(_bmpBG, handleTop, new Rectangle(8, 46, 7, 9), GraphicsUnit.Pixel);
            }
            else if (AnchorTop)
            {
                e.Graphics.DrawImage(_bmpBG, handleTop, new Rectangle(8, 23, 7, 9), GraphicsUnit.Pixel);
            }

            if (handleBottom.Contains(_ptMouse))
            {
                e.Graphics.DrawImage(_bmpBG, handleBottom, new Rectangle(8, 59, 7, 9), GraphicsUnit.Pixel);
            }
            else if (AnchorBottom)
            {
                e.Graphics.DrawImage(_bmpBG, handleBottom, new Rectangle(8, 36, 7, 9), GraphicsUnit.Pixel);
            }
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);

            // Handles are tested in the order top, bottom, left, right, and only the first hit
            // counts. This matters at pixel (8,8), which lies in both the top and the left
            // rectangle. A click outside every handle changes nothing and raises nothing.
            if (_Mode == AnchorButtonModes.Any)
            {
                if (handleTop.Contains(e.Location))
                {
                    AnchorTop = !AnchorTop;
                    RaiseChanged();
                }
                else if (handleBottom.Contains(e.Location))
                {
                    AnchorBottom = !AnchorBottom;
                    RaiseChanged();
                }
                else if (handleLeft.Contains(e.Location))
                {
                    AnchorLeft = !AnchorLeft;
                    RaiseChanged();
                }
                else if (handleRight.Contains(e.Location))
                {
                    AnchorRight = !AnchorRight;
                    RaiseChanged();
                }
            }
            else
            {
                // Clicking an edge that is already set still raises Changed, even though no flag
                // changes.
                if (handleTop.Contains(e.Location))
                {
                    AnchorTop = true; AnchorBottom = false;
                    RaiseChanged();
                }
                else if (handleBottom.Contains(e.Location))
                {
                    AnchorTop = false; AnchorBottom = true;
                    RaiseChanged();
                }
                else if (handleLeft.Contains(e.Location))
                {
                    AnchorLeft = true; AnchorRight = false;
                    RaiseChanged();
                }
                else if (handleRight.Contains(e.Location))
                {
                    AnchorLeft = false; AnchorRight = true;
                    RaiseChanged();
                }
            }
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            // Every move repaints the whole control so the hover highlight follows the pointer.
            _ptMouse = e.Location;
            Invalidate();
        }

        protected override void OnMouseLeave(EventArgs e)
        {
            base.OnMouseLeave(e);
            _ptMouse = Point.Empty;
            Invalidate();
        }

        #endregion

        #region Private Functions
        private void RaiseChanged()
        {
            // Passes this control as the only argument. Does nothing when no handler is attached.
            Changed?.Invoke(this);
        }
        #endregion
    }
}
