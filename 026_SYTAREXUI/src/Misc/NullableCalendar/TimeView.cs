/*
 * Provides a clock-face time picker: an outer ring for minutes, an inner ring for hours, and hour
 * and minute text boxes with up and down buttons. The hour and minute of _time are the state that
 * every input edits: text boxes, buttons, mouse drags on the rings and the public properties. Each
 * input changes _time and then calls UpdateUI, which rewrites the boxes (unless a box is itself
 * the source), re-runs layout and repaints. OnLayout sizes the rings from the top of cmdHourUp,
 * OnPaint draws the rings and their markers, and the mouse handlers turn the pointer's angle into
 * an hour or minute. In 12-hour mode, clicking the centre toggles AM and PM.
 */
using SYTAREX.UI.Buttons;
using SYTAREX.UI.Extensions;
using SYTAREX.Services;
using System;
using System.Xml.Serialization;
using System.Windows.Forms.Design;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using System.Drawing.Drawing2D;
namespace SYTAREX.UI.Misc.NullableCalendar
{
    public class TimeView : UserControl
    {
        Color _colorHourBackground = Color.FromArgb(240, 240, 255);
        Color _colorMinBackground = Color.FromArgb(240, 255, 240);
        /// <summary>
        /// Recomputed in every OnLayout from the height available above the up buttons.
        /// </summary>
        float _diameter = 10;
        DateTime _time = DateTime.Now;
        bool _24HourMode = true;
        /// <summary>
        /// Radial width of both the minute ring and the hour ring; the white centre is what remains
        /// inside them.
        /// </summary>
        const int LANE_WIDTH = 30;
        const int PAD_TOP = 6;
        const int PAD_BOTTOM = 2;
        Point _mouseLocation = Point.Empty;
        RectangleF _circOutter;
        RectangleF _circHours;
        RectangleF _circInner;
        /// <summary>
        /// Record which region the press began in; they decide whether a drag moves the hour, the
        /// minute, or neither.
        /// </summary>
        bool _mouseDownHour = false;
        bool _mouseDownMin = false;
        bool _mouseDownCenter = false;
        /// <summary>
        /// Snapshot at mouse-down, compared at mouse-up to decide whether a drag changed anything.
        /// </summary>
        int _oldHour = 0;
        int _oldMin = 0;
        private TextBox txtHours;
        private TextBox txtMins;
        private Label lblSeperator;
        private DescriptionButton cmdHourUp;
        private DescriptionButton cmdHourDown;
        private DescriptionButton cmdMinUp;
        private DescriptionButton cmdMinDown;
        /// <summary>
        /// True while a text box's own TextChanged handler is writing the value, so UpdateUI does
        /// not overwrite the text being typed.
        /// </summary>
        bool _inEditText = false;
        /// <summary>
        /// Used in OnPaint as the step between minute labels; the default 10 labels 00, 10, ...,
        /// 50.
        /// </summary>
        private int _hourInterval = 10;
        private bool _snapToInterval = false;
        public event SimpleEventHandler Changed;

        /// <summary>
        /// Rewrites both boxes from _time, so a rejected entry such as 75 minutes is replaced by
        /// the last accepted value when focus leaves.
        /// </summary>
        void LeaveTextBox(object sender, EventArgs e)
        {
            UpdateUI();
        }

        void TextBoxKeyPress(object sender, KeyPressEventArgs e)
        {
            // Printable non-digits are swallowed; control keys such as Backspace still pass
            // through.
            if (!char.IsDigit(e.KeyChar) && !char.IsControl(e.KeyChar))
                e.Handled = true;
        }

        private void txtHours_TextChanged(object sender, EventArgs e)
        {
            if (txtHours.Text.Length > 2)
            {
                txtHours.Text = txtHours.Text.Substring(0, 2);
                txtHours.MoveCursorToEnd();
            }
            _inEditText = true;
            int lastHour = InternalHour;
            // An out-of-range entry like 30 is ignored by the InternalHour setter, so _time keeps
            // its previous hour and no Changed is raised.
            InternalHour = txtHours.Text.ToInt(0);
            if (lastHour != InternalHour)
                RaiseChanged();
            _inEditText = false;
        }

        private void txtMins_TextChanged(object sender, EventArgs e)
        {
            if (txtMins.Text.Length > 2)
            {
                txtMins.Text = txtMins.Text.Substring(0, 2);
                txtMins.MoveCursorToEnd();
            }
            _inEditText = true;
            int lastMin = InternalMinute;
            InternalMinute = txtMins.Text.ToInt(0);
            if (lastMin != InternalMinute)
                RaiseChanged();
            _inEditText = false;
        }

        public TimeView()
        {
            // ResizeRedraw makes every resize repaint the whole face. UpdateUI at the end fills
            // the boxes and computes the ring geometry.
            this.SetStyle(ControlStyles.ResizeRedraw | ControlStyles.SupportsTransparentBackColor |
                                                       ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer, true);
            InitializeComponent();
            UpdateUI();
        }

        /// <summary>
        /// The positions here are starting values; OnResize re-centres the boxes and buttons
        /// horizontally, and OnLayout takes the clock size from cmdHourUp.Top.
        /// </summary>
        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(TimeView));
            this.txtHours = new TextBox();
            this.txtMins = new TextBox();
            this.lblSeperator = new Label();
            this.cmdMinDown = new DescriptionButton();
            this.cmdHourDown = new DescriptionButton();
            this.cmdMinUp = new DescriptionButton();
            this.cmdHourUp = new DescriptionButton();
            this.SuspendLayout();
            // 
            // txtHours
            // 
            this.txtHours.Anchor = AnchorStyles.Left | AnchorStyles.Bottom;
            this.txtHours.BackColor = System.Drawing.Color.White;
            this.txtHours.BorderStyle = BorderStyle.FixedSingle;
            this.txtHours.Location = new System.Drawing.Point(80, 210);
            this.txtHours.Name = "txtHours";
            this.txtHours.Size = new System.Drawing.Size(30, 22);
            this.txtHours.TabIndex = 0;
            this.txtHours.TextAlign = HorizontalAlignment.Center;
            this.txtHours.TextChanged += new System.EventHandler(this.txtHours_TextChanged);
            this.txtHours.KeyPress += new KeyPressEventHandler(TextBoxKeyPress);
            this.txtHours.Leave += new EventHandler(LeaveTextBox);
            // 
            // txtMins
            // 
            this.txtMins.Anchor = AnchorStyles.Left | AnchorStyles.Bottom;
            this.txtMins.BackColor = System.Drawing.Color.White;
            this.txtMins.BorderStyle = BorderStyle.FixedSingle;
            this.txtMins.Location = new System.Drawing.Point(129, 210);
            this.txtMins.Name = "txtMins";
            this.txtMins.Size = new System.Drawing.Size(30, 22);
            this.txtMins.TabIndex = 0;
            this.txtMins.TextAlign = HorizontalAlignment.Center;
            this.txtMins.TextChanged += new EventHandler(this.txtMins_TextChanged);
            this.txtMins.KeyPress += new KeyPressEventHandler(TextBoxKeyPress);
            this.txtMins.Leave += new EventHandler(LeaveTextBox);
            // 
            // lblSeperator
            // 
            this.lblSeperator.Anchor = AnchorStyles.Left | AnchorStyles.Bottom;
            this.lblSeperator.AutoSize = true;
            this.lblSeperator.Font = new Font("Tahoma", 12F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.lblSeperator.Location = new System.Drawing.Point(113, 209);
            this.lblSeperator.Name = "lblSeperator";
            this.lblSeperator.Size = new System.Drawing.Size(15, 19);
            this.lblSeperator.TabIndex = 1;
            this.lblSeperator.Text = ":";
            // 
            // cmdMinDown
            // 
            this.cmdMinDown.Anchor = AnchorStyles.Left | AnchorStyles.Bottom;
            this.cmdMinDown.CaptionPadding = 4;
            this.cmdMinDown.CaptionPosition = DescriptionButton.CaptionPositions.Bottom;
            this.cmdMinDown.Checked = false;
            this.cmdMinDown.Description = "";
            this.cmdMinDown.Font = new Font("Tahoma", 9F);
            this.cmdMinDown.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(64)))), ((int)(((byte)(64)))), ((int)(((byte)(64)))));
            this.cmdMinDown.Image = ((System.Drawing.Image)(resources.GetObject("cmdMinDown.Image")));
            this.cmdMinDown.ImagePosition = DescriptionButton.ImagePositions.Top;
            this.cmdMinDown.Location = new System.Drawing.Point(129, 234);
            this.cmdMinDown.MinimumSize = new System.Drawing.Size(24, 18);
            this.cmdMinDown.Name = "cmdMinDown";
            this.cmdMinDown.ShowBackground = false;
            this.cmdMinDown.Size = new System.Drawing.Size(30, 20);
            this.cmdMinDown.TabIndex = 2;
            this.cmdMinDown.Click += new EventHandler(this.cmdMinDown_Click);
            // 
            // cmdHourDown
            // 
            this.cmdHourDown.Anchor = AnchorStyles.Left | AnchorStyles.Bottom;
            this.cmdHourDown.CaptionPadding = 4;
            this.cmdHourDown.CaptionPosition = DescriptionButton.CaptionPositions.Bottom;
            this.cmdHourDown.Checked = false;
            this.cmdHourDown.Description = "";
            this.cmdHourDown.Font = new Font("Tahoma", 9F);
            this.cmdHourDown.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(64)))), ((int)(((byte)(64)))), ((int)(((byte)(64)))));
            this.cmdHourDown.Image = ((System.Drawing.Image)(resources.GetObject("cmdHourDown.Image")));
            this.cmdHourDown.ImagePosition = DescriptionButton.ImagePositions.Top;
            this.cmdHourDown.Location = new System.Drawing.Point(80, 234);
            this.cmdHourDown.MinimumSize = new System.Drawing.Size(24, 18);
            this.cmdHourDown.Name = "cmdHourDown";
            this.cmdHourDown.ShowBackground = false;
            this.cmdHourDown.Size = new System.Drawing.Size(30, 20);
            this.cmdHourDown.TabIndex = 2;
            this.cmdHourDown.Click += new EventHandler(this.cmdHourDown_Click);
            // 
            // cmdMinUp
            // 
            this.cmdMinUp.Anchor = AnchorStyles.Left | AnchorStyles.Bottom;
            this.cmdMinUp.CaptionPadding = 4;
            this.cmdMinUp.CaptionPosition = DescriptionButton.CaptionPositions.Bottom;
            this.cmdMinUp.Checked = false;
            this.cmdMinUp.Description = "";
            this.cmdMinUp.Font = new Font("Tahoma", 9F);
            this.cmdMinUp.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(64)))), ((int)(((byte)(64)))), ((int)(((byte)(64)))));
            this.cmdMinUp.Image = ((System.Drawing.Image)(resources.GetObject("cmdMinUp.Image")));
            this.cmdMinUp.ImagePosition = DescriptionButton.ImagePositions.Top;
            this.cmdMinUp.Location = new System.Drawing.Point(129, 188);
            this.cmdMinUp.MinimumSize = new System.Drawing.Size(24, 18);
            this.cmdMinUp.Name = "cmdMinUp";
            this.cmdMinUp.ShowBackground = false;
            this.cmdMinUp.Size = new System.Drawing.Size(30, 20);
            this.cmdMinUp.TabIndex = 2;
            this.cmdMinUp.Click += new EventHandler(this.cmdMinUp_Click);
            // 
            // cmdHourUp
            // 
            this.cmdHourUp.Anchor = AnchorStyles.Left | AnchorStyles.Bottom;
            this.cmdHourUp.CaptionPadding = 4;
            this.cmdHourUp.CaptionPosition = DescriptionButton.CaptionPositions.Bottom;
            this.cmdHourUp.Checked = false;
            this.cmdHourUp.Description = "";
            this.cmdHourUp.Font = new Font("Tahoma", 9F);
            this.cmdHourUp.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(64)))), ((int)(((byte)(64)))), ((int)(((byte)(64)))));
            this.cmdHourUp.Image = ((System.Drawing.Image)(resources.GetObject("cmdHourUp.Image")));
            this.cmdHourUp.ImagePosition = DescriptionButton.ImagePositions.Top;
            this.cmdHourUp.Location = new System.Drawing.Point(80, 188);
            this.cmdHourUp.MinimumSize = new System.Drawing.Size(24, 18);
            this.cmdHourUp.Name = "cmdHourUp";
            this.cmdHourUp.ShowBackground = false;
            this.cmdHourUp.Size = new System.Drawing.Size(30, 20);
            this.cmdHourUp.TabIndex = 2;
            this.cmdHourUp.Click += new EventHandler(this.cmdHourUp_Click);
            // 
            // TimeView
            // 
            this.AutoScaleMode = AutoScaleMode.None;
            this.Controls.Add(this.cmdMinDown);
            this.Controls.Add(this.cmdHourDown);
            this.Controls.Add(this.cmdMinUp);
            this.Controls.Add(this.cmdHourUp);
            this.Controls.Add(this.lblSeperator);
            this.Controls.Add(this.txtMins);
            this.Controls.Add(this.txtHours);
            this.Font = new Font("Tahoma", 9F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.Name = "TimeView";
            this.Size = new System.Drawing.Size(239, 257);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        protected override void OnLayout(LayoutEventArgs e)
        {
            base.OnLayout(e);
            // With cmdHourUp at y 188 the diameter is 188 - 6 - 2 = 180. At width 239 the outer
            // circle starts at x 119 - 90 = 29; the hour circle has diameter 120 and the inner
            // circle 60.
            _diameter = (CircButton - PAD_TOP)-PAD_BOTTOM;
            _circOutter = new RectangleF(this.Width / 2 - _diameter / 2, PAD_TOP, _diameter, _diameter);
            _circHours = _circOutter;
            _circHours.Inflate(-(LANE_WIDTH), -(LANE_WIDTH));
            _circInner = _circHours;
            _circInner.Inflate(-(LANE_WIDTH), -(LANE_WIDTH));
        }
        private int CircButton
        {
            get { return cmdHourUp.Top; }
        }
        /// <summary>
        /// Centres the separator label, positions the two boxes relative to it, and aligns each
        /// pair of arrow buttons with the left edge of its box.
        /// </summary>
        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            lblSeperator.CenterInParentHorizontal();
            txtHours.AlignToLeftOf(lblSeperator, 2);
            cmdHourDown.Left = cmdHourUp.Left = txtHours.Left;
            txtMins.AlignToRightOf(lblSeperator, 2);
            cmdMinDown.Left = cmdMinUp.Left = txtMins.Left;
        }
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            Graphics g = e.Graphics;
            g.SmoothingMode = SmoothingMode.AntiAlias;
            RectangleF rect;
            Pen outlinePen = new Pen(Color.DimGray, 2);
            // Disks are filled from largest to smallest, each overpainting the middle of the
            // previous one, which leaves a minute ring, an hour ring and a white centre.
            using (SolidBrush minBrush = new SolidBrush(_colorMinBackground))
                g.FillEllipse(minBrush, _circOutter);
            using (SolidBrush hourBrush = new SolidBrush(_colorHourBackground))
                g.FillEllipse(hourBrush, _circHours);
            g.FillEllipse(Brushes.White, _circInner);
            
            if (!_24HourMode)
            {
                rect = _circInner;
                rect.Inflate(-6, -6);
                // Hover and press feedback for the AM/PM toggle: Moccasin while hovering, Orange
                // while pressed, and none during a ring drag.
                if (_circInner.Contains(_mouseLocation) && !_mouseDownHour && !_mouseDownMin)
                {
                    if (_mouseDownCenter)
                        g.FillEllipse(Brushes.Orange, rect);
                    else
                        g.FillEllipse(Brushes.Moccasin, rect);
                }
            }
            
            g.DrawEllipse(outlinePen, _circOutter);
            g.DrawEllipse(Pens.DimGray, _circHours);
            g.DrawEllipse(outlinePen, _circInner);

            rect = new RectangleF(0, 0, LANE_WIDTH, LANE_WIDTH);

            using (StringFormat format = new StringFormat())
            {
                format.Alignment = StringAlignment.Center;
                format.LineAlignment = StringAlignment.Center;

                // The 24-hour face labels 00, 03, ..., 21; the 12-hour face labels 00, 03, 06 and
                // 09.
                if (_24HourMode)
                    for (int hour = 0; hour < 24; hour += 3)
                    {
                        rect = rect.MoveCenterTo(PointHour(hour));
                        g.DrawString(hour.ToString("00"), this.Font, Brushes.Silver, rect, format);
                    }
                else
                    for (int hour = 0; hour < 12; hour += 3)
                    {
                        rect = rect.MoveCenterTo(PointHour(hour));
                        g.DrawString(hour.ToString("00"), this.Font, Brushes.Silver, rect, format);
                    }
                for (int min = 0; min < 60; min += _hourInterval)
                {
                    rect = rect.MoveCenterTo(PointMin(min));
                    g.DrawString(min.ToString("00"), this.Font, Brushes.LightGray, rect, format);
                }

                // The selected hour and minute markers are drawn last so they sit on top of the
                // labels.
                rect = rect.MoveCenterTo(PointHour(InternalHour));
                g.FillEllipse(Brushes.DarkBlue, rect);
                g.DrawString(HourDisplay, this.Font, Brushes.White, rect, format);

                rect = rect.MoveCenterTo(PointMin(InternalMinute));
                g.FillEllipse(Brushes.ForestGreen, rect);
                g.DrawString(MinDisplay, this.Font, Brushes.White, rect, format);

                if (!_24HourMode)
                {
                    g.DrawString(AMPMDisplay, this.Font, Brushes.Black, _circInner, format);
                }
            }

            // The filled rectangle is slightly larger than each box; the box itself covers the
            // middle, leaving a coloured frame.
            HilightTextBox(g, txtHours, Color.DarkBlue);
            HilightTextBox(g, txtMins, Color.ForestGreen);
            outlinePen.Dispose();
        }
        void HilightTextBox(Graphics g, TextBox textBox, Color color, int padding = 2)
        {
            // A box at (80,210) sized 30x22 becomes (78,208) 34x26 after Inflate, then 33x25 after
            // the decrements.
            Rectangle rect = new Rectangle(textBox.Location, textBox.Size);
            rect.Inflate(padding, padding);
            rect.Width--;
            rect.Height--;
            using (SolidBrush brush = new SolidBrush(color))
                g.FillRectangle(brush, rect);
        }

        [Browsable(false)]
        public DateTime Time
        {
            get
            {
                return _time;
            }
            set
            {
                // Stores the whole DateTime as given and does not raise Changed.
                _time = value;
                this.UpdateUI();
            }
        }

        public bool SnapToInterval
        {
            get{return _snapToInterval;}
            set
            {
               _snapToInterval = value;
            }
        }
        
        public int Hour
        {
            get{return InternalHour;}
            set
            {
                int lastHour = InternalHour;
                // Values outside 0..23 are ignored, leave the hour unchanged and raise no Changed.
                InternalHour = value;
                if (lastHour != InternalHour)
                    RaiseChanged();
            }
        }

        public int HourInterval
        {
            get
            {
                return _hourInterval;
            }
            set
            {
                // Values outside 1..59 are silently ignored.
                if (value > 0 && value<60)
                {
                    _hourInterval = value;
                    this.Invalidate();
                }  
            }
        }

        [Browsable(false)]
        private int InternalHour
        {
            get{return _time.Hour;}
            set
            {
                if (value >= 0 && value <= 23)
                {
                    // Rebuilds _time on a fixed date, keeping the minute and dropping the seconds,
                    // so after any hour or minute edit the date part of Time is 2001-01-01.
                    _time = new DateTime(2001, 1, 1, value, _time.Minute, 0);
                    this.UpdateUI();
                }
            }
        }

        public int Minute
        {
            get{return InternalMinute;}
            set
            {
                int lastMin = InternalMinute;
                InternalMinute = value;
                if (lastMin != InternalMinute)
                    RaiseChanged();
            }
        }

        [Browsable(false)]
        private int InternalMinute
        {
            get{return _time.Minute;}
            set
            {
                if (value >= 0 && value <= 59)
                {
                    _time = new DateTime(2001, 1, 1, _time.Hour, value, 0);
                    this.UpdateUI();
                }
            }
        }

        private string HourDisplay
        {
            get
            {
                int hour = _time.Hour;
                if (!_24HourMode)
                    if (hour > 12)
                        hour -= 12;
                return hour.ToString("00");
            }
        }

        private string MinDisplay
        {
            get { return _time.Minute.ToString("00"); }
        }

        private string AMPMDisplay
        {
            get
            {
                if (PM)
                   return "PM";
                return "AM";
            }
        }

        public bool PM
        {
            get { return _time.Hour > 11; }
            // Shifts by 12 through InternalHour, so UpdateUI runs; the setter itself raises no
            // Changed.
            set
            {
                if (value == true)
                {
                    if (_time.Hour < 12)
                        InternalHour = InternalHour + 12;    
                }
                else
                {
                    if (_time.Hour > 11)
                    {
                        InternalHour = InternalHour - 12;
                    }
                }
            }
        }

        public bool ShowAMPM
        {
            get { return !_24HourMode; }
            set { _24HourMode = !value; UpdateUI(); }
        }

        PointF Center
        {
            get { return _circOutter.Center(); }
        }

        PointF PointHour(int hour)
        {
            // Angle 90 marks hour 0 and each hour subtracts 360/24 degrees; hour 6 gives 0. In
            // 12-hour mode hour 15 becomes 3 and also gives 0.
            float angle = 90 - ((hour / 24f) * 360);
            if (!_24HourMode)
            {
                if (hour > 12)
                    hour -= 12;
                angle = 90 - ((hour / 12f) * 360);
            }
            // LANE_WIDTH / 2 is integer 15. With diameter 180 the radius is 90 - 15 - 30 = 45, the
            // middle of the hour ring that spans radii 30 to 60.
            return Center.Project((_diameter / 2f) - (LANE_WIDTH/2)-(LANE_WIDTH), angle);
        }

        PointF PointMin(int min)
        {
            float angle = 90 - ((min / 60f) * 360);
            // Radius 90 - 15 = 75 for diameter 180, the middle of the minute ring that spans radii
            // 60 to 90.
            return Center.Project((_diameter / 2f) - (LANE_WIDTH / 2), angle);
        }
        int HourAtAngle(float angle)
        {
            // Reverses PointHour's formula and normalises the angle into 0..360. Angle 0 becomes
            // 90, giving hour 6 on the 24-hour face, or 3 (15 when PM) on the 12-hour face; the
            // cast truncates to the hour whose sector contains the point.
            angle = 360 - angle + 90;
            while (angle < 0)
                angle += 360;
            while (angle > 360)
                angle -= 360;
            if (_24HourMode)
                return (int)((angle / 360f) * 24f);
            else
                return (int)((angle / 360f) * 12f) + (PM ? 12 : 0);
        }

        int MinAtAngle(float angle)
        {
            angle = 360 - angle + 90;
            while (angle < 0)
                angle += 360;
            while (angle > 360)
                angle -= 360;
            // Angle 0 normalises to 90, which gives minute 15.
            return (int)((angle / 360f) * 60f);
        }

        public void UpdateUI()
        {
            if (!(_inEditText))
            {
                txtHours.Text = _time.Hour.ToString("00");
                txtMins.Text = _time.Minute.ToString("00");
            }
            // Layout is re-run on every update, so the ring geometry is always recomputed before
            // the repaint.
            this.PerformLayout();
            this.Invalidate();
        }

        bool PointInCenter(Point point)
        {
            return Center.Distance(point) < _circInner.Radius();
        }

        void ProcessSlider(Point point)
        {
            float angle = Center.Angle(point);

            // A point exactly on the hour circle counts as both lanes; the hour is then the one
            // that moves.
            if (_mouseDownHour)
                InternalHour = HourAtAngle(angle);
            else if (_mouseDownMin)
            {
               InternalMinute = MinAtAngle(angle);
            }
            // Also runs on plain mouse moves with no lane pressed, where it only repaints to
            // refresh the centre hover highlight.
            this.Invalidate();
        }

        bool PointInHourLane(Point pt)
        {
            float distance = Center.Distance(pt);
            return distance >= _circInner.Radius() && distance <= _circHours.Radius();
        }

        bool PointInMinLane(Point pt)
        {
            float distance = Center.Distance(pt);
            return distance >= _circHours.Radius() && distance <= _circOutter.Radius();
        }

        void RaiseChanged()
        {
            if (Changed != null)
                Changed(this);
        }
        private void cmdMinDown_Click(object sender, EventArgs e)
        {
            // Adding time rolls across boundaries: 10:00 minus one minute is 09:59, and 23:xx plus
            // one hour wraps to 00:xx. Each click raises Changed.
            _time = _time.AddMinutes(-1);
            UpdateUI();
            RaiseChanged();
        }

        private void cmdMinUp_Click(object sender, EventArgs e)
        {
            _time = _time.AddMinutes(1);
            UpdateUI();
            RaiseChanged();
        }

        private void cmdHourUp_Click(object sender, EventArgs e)
        {
            _time = _time.AddHours(1);
            UpdateUI();
            RaiseChanged();
        }

        private void cmdHourDown_Click(object sender, EventArgs e)
        {
            _time = _time.AddHours(-1);
            UpdateUI();
            RaiseChanged();
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            _oldHour = this.InternalHour;
            _oldMin = this.InternalMinute;
            _mouseDownHour = PointInHourLane(e.Location);
            _mouseDownMin =  PointInMinLane(e.Location);
            _mouseDownCenter = PointInCenter(e.Location);
            _mouseLocation = e.Location;
            // Applying the press point immediately makes a single click jump the marker to where
            // the user clicked.
            ProcessSlider(e.Location);
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            _mouseLocation = e.Location;
            ProcessSlider(e.Location);
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            _mouseDownMin = false;
            _mouseDownHour = false;
            // Point.Empty clears the hover position, so the centre highlight disappears after
            // release.
            _mouseLocation = Point.Empty;
            if (!_24HourMode)
            {
                // Toggles AM/PM only when both the press and the release happen inside the centre.
                if (_mouseDownCenter && _circInner.Contains(e.Location))
                {
                    PM = !this.PM;
                    RaiseChanged();
                    // Resetting the snapshot after this toggle keeps the final comparison from
                    // raising Changed a second time for the same hour change.
                    _oldHour = InternalHour;
                }
            }
            _mouseDownCenter = false;
            this.Invalidate();
            // Raises Changed once for a drag that moved the hour or minute.
            if (_oldMin != InternalMinute || _oldHour != InternalHour)
                RaiseChanged();
        }
    }
}
