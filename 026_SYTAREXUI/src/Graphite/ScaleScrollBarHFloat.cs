/*
 * An owner-drawn horizontal range bar that selects a span from Start to End inside Min to Max. A
 * press picks a drag mode: a square the height of the client at the bar's left end resizes from
 * the left, one at the right end resizes from the right, and the rest of the bar moves it.
 * OnMouseMove converts the pointer to a value with ScreenToValue, clamps the result and raises
 * Changed on every move while the button is held. The Start, End and Length setters widen Min and
 * Max to fit through UpdateMinMax. Every change ends in CalcLayout, which maps values to pixels
 * for painting and hit-testing.
 */
using SYTAREX.UI.Extensions;
using System;
using System.Drawing;
using System.Windows.Forms;

namespace SYTAREX.UI.Graphite
{
    public class ScaleScrollBarHFloat : Control
    {
        private float _Min = 0;
        private float _Max = 100;

        private float _Start = 10;
        private float _Length = 50;

        private RectangleF _rectBar;
        private RectangleF _rectHandleLeft;
        private RectangleF _rectHandleRight;
        private Point _ptMouseDown = Point.Empty;
        private RectangleF _rectClient;
        private ScrollEditModes _ScrollEditMode;
        /// <summary>
        /// The gap between the pointer and the bar edge being dragged, taken at press time so the
        /// bar does not jump to the cursor.
        /// </summary>
        private float _offsetMouse = 0;

        public ScaleScrollBarHFloat()
        {
            SetStyle(ControlStyles.ResizeRedraw | ControlStyles.SupportsTransparentBackColor | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer, true);
            CalcLayout(true, false);
        }

        public event SimpleEventHandler Changed;

        public void ResetBar()
        {
            _Start = _Min;
            // Length is set to Max - Min, so the bar covers the whole span.
            _Length = _Max - _Min;
            CalcLayout(true, false);
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);

            _ptMouseDown = e.Location;

            // The left handle is tested first, so on a bar narrower than two handles the left end
            // takes the press.
            RectangleF rectHandle = new RectangleF(_rectBar.Left, 0, _rectClient.Height, _rectClient.Height);
            if (rectHandle.Contains(_ptMouseDown))
            {
                _ScrollEditMode = ScrollEditModes.SizeLeft;
                _offsetMouse = _rectBar.Left - e.Location.X;
                return;
            }

            rectHandle = new RectangleF(_rectBar.Right - _rectClient.Height, 0, _rectClient.Height, _rectClient.Height);
            if (rectHandle.Contains(_ptMouseDown))
            {
                _ScrollEditMode = ScrollEditModes.SizeRight;
                _offsetMouse = _rectBar.Right - e.Location.X;
                return;
            }

            if (_rectBar.Contains(_ptMouseDown))
            {
                _ScrollEditMode = ScrollEditModes.Position;
                _offsetMouse = e.Location.X - _rectBar.Left;
                return;
            }

            _ScrollEditMode = ScrollEditModes.None;
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            _ptMouseDown = Point.Empty;
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);

            RectangleF rectHandle = new RectangleF(_rectBar.Left, 0, _rectClient.Height, _rectClient.Height);
            if (rectHandle.Contains(e.Location))
            {
                Cursor = Cursors.PanWest;
            }
            else
            {
                rectHandle = new RectangleF(_rectBar.Right - _rectClient.Height, 0, _rectClient.Height, _rectClient.Height);
                if (rectHandle.Contains(e.Location))
                {
                    Cursor = Cursors.PanEast;
                }
                else if (_rectBar.Contains(e.Location))
                {
                    Cursor = Cursors.SizeWE;
                }
                else
                {
                    Cursor = Cursors.Default;
                }
            }

            // A non-empty _ptMouseDown marks a drag in progress; OnMouseUp resets it to
            // Point.Empty.
            if (!_ptMouseDown.IsEmpty)
            {
                float fltDif;
                if (_ScrollEditMode == ScrollEditModes.SizeLeft)
                {
                    //change the widthStart
                    fltDif = ScreenToValue(e.Location.X + _offsetMouse) - Start;

                    // The step is applied only if Start stays at or above Min and Length stays
                    // positive; End stays fixed because Length shrinks by the same amount.
                    if (_Start + fltDif >= _Min && _Length - fltDif > 0)
                    {
                        _Start += fltDif;
                        _Length -= fltDif;
                    }
                    CalcLayout(true, true);
                    RaiseChanged();
                }
                else if (_ScrollEditMode == ScrollEditModes.SizeRight)
                {
                    fltDif = ScreenToValue(e.Location.X + _offsetMouse) - End;

                    // The new End must not pass Max and must stay greater than Start.
                    if (Start + Length + fltDif <= Max && Start + Length + fltDif > Start)
                    {
                        Length += fltDif;
                    }
                    CalcLayout(true, true);
                    RaiseChanged();
                }
                else if (_ScrollEditMode == ScrollEditModes.Position)
                {
                    // fltDif is the proposed new Start here, clamped so the bar stays inside Min
                    // to Max with its length unchanged.
                    fltDif = ScreenToValue(e.Location.X - _offsetMouse);
                    if (fltDif < _Min)
                    {
                        _Start = _Min;
                    }
                    else if (_Length + fltDif > _Max)
                    {
                        _Start = _Max - _Length;
                    }
                    else
                    {
                        _Start = fltDif;
                    }
                    CalcLayout(true, true);
                    RaiseChanged();
                }
            }
        }

        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            CalcLayout(true, false);
        }

        /// <summary>
        /// Scales by the full control Width and truncates toward zero before adding Min. For
        /// example, with Width 200, Min 0 and Max 100, X 51 gives 25.5, which becomes 25.
        /// </summary>
        private float ScreenToValue(float X)
        {
            return (int)(X * (Max - Min) / Width) + _Min;
        }



        #region Private Members

        private void RaiseChanged()
        {
            if (Changed != null)
            {
                Changed(this);
            }
        }

        public float Min
        {
            get
            {
                return _Min;
            }
            set
            {
                _Min = value;
                CalcLayout(true, false);
            }
        }

        public float Max
        {
            get
            {
                return _Max;
            }
            set
            {
                _Max = value;
                CalcLayout(true, false);
            }
        }

        public float Start
        {
            get
            {
                return _Start;
            }
            set
            {
                _Start = value;
                UpdateMinMax();
                CalcLayout(true, false);
            }
        }

        public float End
        {
            get
            {
                return _Start + _Length;
            }
            set
            {
                _Length = value - _Start;
                UpdateMinMax();
                CalcLayout(true, false);
            }
        }

        public float Length
        {
            get
            {
                return _Length;
            }
            set
            {
                _Length = value;
                UpdateMinMax();
                CalcLayout(true, false);
            }
        }

        /// <summary>
        /// Only ever widens the range, moving Max up to End and Min down to Start.
        /// </summary>
        private void UpdateMinMax()
        {
            _Max = Math.Max(_Max, End);
            _Min = Math.Min(_Min, Start);
        }

        private void CalcLayout(bool Invalidate = true, bool ForcePaint = false)
        {
            // The client rectangle is inset by one pixel on the left and by two on the right.
            _rectClient = new RectangleF(1, 0, Width - 3, Height - 1);

            // flt is pixels per unit. For example, Width 203 gives a client width of 200; with a
            // range of 0 to 100, flt is 2, so Start 10 and Length 50 give a bar at x 20 that is
            // 100 pixels wide.
            float flt = _rectClient.Width / (Max - Min);
            _rectBar = new RectangleF((_Start - _Min) * flt, 0, _Length * flt, _rectClient.Height);

            // The handle dots are squares inset 2 pixels inside each end of the bar.
            _rectHandleLeft = new RectangleF(_rectBar.X + 2, _rectBar.Y + 2, _rectBar.Height - 4, _rectBar.Height - 4);
            _rectHandleRight = new RectangleF(_rectBar.Right - _rectHandleLeft.Width - 2, _rectHandleLeft.Y, _rectHandleLeft.Width, _rectHandleLeft.Height);

            // While dragging, Refresh paints at once; other callers only invalidate.
            if (ForcePaint)
            {
                Refresh();
            }
            else if (Invalidate)
            {
                this.Invalidate();
            }

        }

        protected override void OnPaint(System.Windows.Forms.PaintEventArgs e)
        {
            base.OnPaint(e);

            Graphics g = e.Graphics;
            g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;


            // The track is drawn first so the bar and the handle dots paint over it.
            g.DrawBox(_rectClient, Color.Gray, Color.DimGray, _rectClient.Height / 2, 1);
            g.DrawBox(_rectBar, Color.LightGray, Color.DarkGray, _rectBar.Height / 2, 1);

            g.FillEllipse(Brushes.DimGray, _rectHandleLeft);
            g.FillEllipse(Brushes.DimGray, _rectHandleRight);

        }

        #endregion

        #region Enums

        /// <summary>
        /// Chosen in OnMouseDown; it decides what OnMouseMove changes while the button is held.
        /// </summary>
        private enum ScrollEditModes
        {
            None = 0,
            Position = 1,
            SizeLeft = 2,
            SizeRight = 3
        }

        #endregion
    }
}
