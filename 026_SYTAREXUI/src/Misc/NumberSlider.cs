/*
 * Horizontal slider that picks a float between RangeStart and RangeEnd by dragging a 50-pixel hand
 * that shows the current value. Presses and drags turn the pointer x into a value with
 * PointToTime, snap it to the tic interval and repaint. OnPaint maps the value back to pixels with
 * ValueFactor. The value captured at press is compared at release, and Changed fires only if they
 * differ.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using SYTAREX.UI.Extensions;

namespace SYTAREX.UI.Misc
{
	public class NumberSlider : Control
	{
        private const int BAR_HEIGHT = 4;
        private float _oldValue;
        private bool _isMouseDown;

        private float _value = 2;
        private float _start = 2f;
        private float _end = 10f;
        private float _ticInterval = 1f;
        private bool _showTic = true;

        //This is a set of standard time intervals
        public enum TimeIntervals
        {
            Hour,
            Min1,
            Min5,
            Min10,
            Min15,
            Min20,
            Min30
        }

        public NumberSlider()
        {
            SetStyle(ControlStyles.ResizeRedraw | ControlStyles.SupportsTransparentBackColor | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer, true);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            Graphics g = e.Graphics;
            g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;

            int handleOffset = HandeWidth / 2; //Center the bar
            Rectangle rcBar = new Rectangle(handleOffset, Height / 2 - (BAR_HEIGHT / 2), BarWidth, BAR_HEIGHT);
            // The hand's left edge sits at BarWidth times the value fraction, so its center lands
            // at HandeWidth / 2 plus that offset, the same x that TimeToX gives for a tic at that
            // value.
            Rectangle rcHand = new Rectangle((int)(rcBar.Width * ValueFactor(_value)), 0, HandeWidth, Height);

            //Draw tic marks
            if (_showTic)
            {
                // Tics start one interval past RangeStart and stop before RangeEnd, so the ends
                // get no mark; with 2 to 10 and interval 1 they fall at 3 through 9.
                float tic = _start + _ticInterval;
                while (tic < _end)
                {
                    int x = TimeToX(tic);
                    g.DrawLine(Pens.DimGray, x, rcBar.Top - 3, x, rcBar.Bottom + 3);
                    tic += _ticInterval;
                }
            }

            //Draw the bar
            g.DrawBox(rcBar, Color.Gray, Color.DimGray, 1, 1);

            //Draw the hand (visual cursor to show the handler)
            Color handColor = Color.Gainsboro;
            // The hover tint applies while the last mouse position is inside the control; the
            // pressed color set below overrides it because it is assigned last.
            if (ClientRectangle.ContainsValid(_ptMouse))
                handColor = StandardColors.ComboFillMouseOver;
            if (_isMouseDown)
                handColor = StandardColors.ComboFillPressed;
            g.DrawBox(rcHand, handColor, Color.Gray, 3);

            //Paint the time
            using (StringFormat format = new StringFormat())
            {
                format.Alignment = StringAlignment.Center;
                format.LineAlignment = StringAlignment.Center;
                g.DrawString(Caption, Font, Brushes.Black, rcHand, format);
            }
        }

        //Events
        public event SimpleEventHandler Changed;

        //Properties
        public float RangeStart
        {
            get { return _start; }
            set { _start = value; Invalidate(); }
        }

        public float RangeEnd
        {
            get { return _end; }
            set { _end = value; Invalidate(); }
        }

        public float TicInterval
        {
            get { return _ticInterval; }
            set 
            { 
                _ticInterval = value;
                // Intervals below 0.1, including zero and negatives, fall back to 1, which keeps
                // the tic loop advancing and SnapValue dividing by a positive step.
                if (_ticInterval < .1)
                    _ticInterval = 1;
                Invalidate(); 
            }
        }

        public float Value
        {
            get { return _value; }
            set
            {
                _value = value;
                // Clamping keeps a value set in code within RangeStart to RangeEnd; it does not
                // fire Changed.
                if (_value < _start) _value = _start;
                if (_value > _end) _value = _end;
                Invalidate();
            }
        }

        public bool ReadOnly { get; set; }

        public bool ShowTic
        {
            get { return _showTic; }
            set { _showTic = value; Invalidate(); }
        }

        private int HandeWidth
        {
            get { return 50; }
        }

        private float DisplayTime
        {
            get { return _end - _start; }
        }

        private int BarWidth
        {
            get { return Width - HandeWidth - 2; }
        }

        public string Caption
        {
            get
            {
                // A fractional tic interval shows one decimal, otherwise whole numbers: value 4.5
                // with interval 0.5 reads 04.5, and value 4 with interval 1 reads 04.
                if ((_ticInterval - Math.Truncate(_ticInterval)) > 0)
                    return _value.ToString("00.0");
                else
                    return _value.ToString("00");
            }
        }

        //Calculates where the hand should be according to the bar width
        private float ValueFactor(float value)
        {
            //An empty or inverted range puts every value at the start
            if (_end <= _start)
                return 0;

            // Example: start 2, end 10 and value 6 give (6 - 2) / 8 = 0.5.
            return (value - _start) / DisplayTime; //Get the percentage of the displayed hours this time is
        }

        //Takes a time and computes it's x position on the bar
        private int TimeToX(float hour)
        {
            return (int)(HandeWidth / 2 + (BarWidth * ValueFactor(hour)));
        }

        //Takes an x-point from a mouse and computes a time from it
        private float PointToTime(Point pt)
        {
            pt.X -= HandeWidth / 2; //Make it relative to the bar center on the handle
            if (pt.X < 0) return _start;
            if (pt.X > BarWidth) return _end;
            // Example: Width 252 makes BarWidth 200; a mouse x of 125 becomes 100 after the
            // offset, and 2 + 8 * 0.5 gives 6. Points left or right of the bar clamp to the range
            // ends.
            return _start + DisplayTime * ((float)pt.X / (float)BarWidth);
        }

        //Snaps a value to the nearest boundary
        private void SnapValue(float value)
        {
            // Rounds to the nearest multiple of the interval counted from zero, not from
            // RangeStart, so 3.6 with interval 1 becomes 4. Math.Round sends halfway cases to the
            // even multiple.
            _value = (float)Math.Round(value / _ticInterval) * _ticInterval;
        }

        //A point where the mouse is currently located
        private Point _ptMouse = Point.Empty;
        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            _ptMouse = e.Location;
            if (_isMouseDown)
            {
                SnapValue(PointToTime(e.Location));
            }
            Invalidate();
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            // A read-only slider still records the old value but never enters the pressed state or
            // moves the value.
            _isMouseDown = !ReadOnly;
            _oldValue = _value;
            if (!ReadOnly)
                SnapValue(PointToTime(e.Location));
            Invalidate();
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            _isMouseDown = false;
            // Changed fires at most once per press and release, and only if the drag ended on a
            // different value than the one at press.
            if (_oldValue != _value)
                Changed?.Invoke(this);
            Invalidate();
        }

        protected override void OnMouseLeave(EventArgs e)
        {
            base.OnMouseLeave(e);
            _ptMouse = Point.Empty;
            Invalidate();
        }
    }
}
