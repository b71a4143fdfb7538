/*
 * Slider that picks a time of day as fractional hours between TimeStart and TimeEnd, for example
 * 8.5 for half past eight. Presses and drags turn the pointer x into hours with PointToTime, snap
 * them to the chosen TimeInterval through IntervalFactor and repaint. OnPaint maps hours back to
 * pixels with ValueFactor and prints Caption on the 45-pixel hand. Changed fires on release when a
 * non-read-only drag ended on a different time than the one it started at.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using SYTAREX.UI.Extensions;

namespace SYTAREX.UI.Misc
{
    /// <summary>
    /// Looking for a time of day slider
    /// </summary>
	public class TimeSlider : Control
	{
        private const int BAR_HEIGHT = 4;
        private float _oldValue;
        /// <summary>
        /// Defaults to Hour, the first enum member, so snapping and tics use whole hours until
        /// TimeInterval is set.
        /// </summary>
        private TimeIntervals _timeInterval;
        private bool _isMouseDown;

        private float _value = 8;
        private float _start = 7f;
        private float _end = 19f;
        private bool _24HourMode = true;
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

        public TimeSlider()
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
            // Placing the left edge at BarWidth times the fraction puts the hand's center at the
            // same x that TimeToX computes for this time.
            Rectangle rcHand = new Rectangle((int)(rcBar.Width * ValueFactor(_value)), 0, HandeWidth, Height);

            float stepInterval = IntervalFactor;

            //Draw tic marks
            if (_showTic)
            {
                // Tics begin one step after TimeStart and stop before TimeEnd; with 7 to 19 in
                // Min30 steps they fall at 7.5 through 18.5.
                float step = _start + stepInterval;
                while (step < _end)
                {
                    int x = TimeToX(step);
                    g.DrawLine(Pens.DimGray, x, rcBar.Top - 3, x, rcBar.Bottom + 3);
                    step += stepInterval;
                }
            }

            //Draw the bar
            g.DrawBox(rcBar, Color.Gray, Color.DimGray, 1, 1);

            //Draw the hand (visual cursor to show the handler)
            Color handColor = Color.Gainsboro;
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
        public float TimeStart
        {
            get { return _start; }
            set { _start = value; Invalidate(); }
        }

        public float TimeEnd
        {
            get { return _end; }
            set { _end = value; Invalidate(); }
        }

        public bool ShowAMPM
        {
            get { return !_24HourMode; }
            set { _24HourMode = !value; Invalidate(); }
        }

        public float Hour
        {
            get { return _value; }
            set
            {
                _value = value;
                // The setter clamps to the range and repaints but raises no Changed event.
                if (_value < _start) _value = _start;
                if (_value > _end) _value = _end;
                Invalidate();
            }
        }

        public bool ReadOnly { get; set; }

        public TimeIntervals TimeInterval
        {
            get { return _timeInterval; }
            set { _timeInterval = value; Invalidate(); }
        }

        public bool ShowTic
        {
            get { return _showTic; }
            set { _showTic = value; Invalidate(); }
        }

        private int HandeWidth
        {
            get { return 45; }
        }

        private float DisplayTime
        {
            get { return _end - _start; }
        }

        private float IntervalFactor
        {
            get 
            {
                // Each case gives the step length in hours, so Min15 is 0.25 and Min30 is 0.5; any
                // other value, including Hour, gives 1.
                switch (_timeInterval)
                {
                    case TimeIntervals.Min1: return .016666668f;
                    case TimeIntervals.Min5: return .083333336f;
                    case TimeIntervals.Min10: return .16666667f;
                    case TimeIntervals.Min15: return .25f;
                    case TimeIntervals.Min20: return .33333334f;
                    case TimeIntervals.Min30: return .5f;
                    default: return 1;
                }
            }
        }

        private int BarWidth
        {
            get { return Width - HandeWidth - 2; }
        }

        public string Caption
        {
            get
            {
                // 24-hour mode prints HH:MM, so 13.5 becomes 13:30.
                if (_24HourMode)
                    return String.Format("{0:00}:{1:00}", Math.Floor(_value), Mins);

                // Hour 12 needs its own branch so that noon shows as 12p rather than 00p.
                if (Math.Floor(_value) == 12)
                    return String.Format("12p{0:00}", Mins);

                // Afternoon hours drop 12 and get a p marker, so 13.5 becomes 01p30; morning hours
                // keep their value with an a marker, so 0.25 becomes 00a15.
                if (Math.Floor(_value) > 12)
                    return String.Format("{0:00}p{1:00}", Math.Floor(_value) - 12, Mins);

                return String.Format("{0:00}a{1:00}", Math.Floor(_value), Mins);
            }
        }

        private int Mins
        {
            // Truncates the fraction of an hour into whole minutes, so 8.25 gives 15.
            get { return (int)(60 * (_value - Math.Truncate(_value))); }
        }

        //Calculates where the hand should be according to the bar width
        private float ValueFactor(float value)
        {
            //An empty or inverted range puts every value at the start
            if (_end <= _start)
                return 0;

            // Example: start 7, end 19 and hour 13 give 6 / 12 = 0.5, the middle of the bar.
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
            // Example: Width 247 makes BarWidth 200 and the integer offset is 22; a mouse x of 122
            // becomes 100, and 7 + 12 * 0.5 gives 13.
            return _start + DisplayTime * ((float)pt.X / (float)BarWidth);
        }

        //Snaps a value to the nearest boundary
        private void SnapValue(float value)
        {
            // Rounds to the nearest multiple of the step counted from hour zero: 8.4 in Min15
            // steps is 33.6 quarters, which rounds to 34 and gives 8.5. Halfway cases go to the
            // even multiple.
            _value = (float)Math.Round(value / IntervalFactor) * IntervalFactor;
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
            // Returning early leaves _isMouseDown false, so a read-only slider ignores drags and
            // OnMouseUp never raises Changed.
            if (ReadOnly)
                return;
            _isMouseDown = true;
            _oldValue = _value;
            SnapValue(PointToTime(e.Location));
            Invalidate();
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            // The _isMouseDown test limits Changed to releases that end a press this control
            // accepted.
            if (_isMouseDown && _oldValue != _value)
                Changed?.Invoke(this);
            _isMouseDown = false;
            Invalidate();
        }

        protected override void OnMouseLeave(EventArgs e)
        {
            base.OnMouseLeave(e);
            // Clearing the point removes the hover tint after the pointer leaves.
            _ptMouse = Point.Empty;
            Invalidate();
        }
    }
}
