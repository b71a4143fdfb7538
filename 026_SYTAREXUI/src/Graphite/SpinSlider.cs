/*
 * Implements a WinForms numeric control that lays out a caption, an optional icon, a horizontal
 * slider with tics, a spin box with up and down arrow zones, and a units label inside a fixed
 * 15-pixel height. The value is held in internal units in _fltValue (millimetres for the length
 * modes). ScaleValue, together with the scale factor and format chosen by UpdateUnitState,
 * converts it to the displayed units. Slider dragging, arrow clicks (with a repeat timer) and the
 * mouse wheel all go through DoChangeValue, and the in-place text box goes through
 * ProcessTextValue. Both of these snap or clamp the value, let Validate handlers cancel it,
 * repaint, and raise Changed and BoundPropertyChanged. The Value, Min, Max and hard-limit setters
 * only adjust the range and repaint, without raising Changed; with OverrideMax on, values past Min
 * or Max widen the range and raise MaxChanged.
 */
namespace SYTAREX.UI.Graphite
{
    using System;
    using System.ComponentModel;
    using System.Drawing;
    using System.Drawing.Drawing2D;
    using System.Windows.Forms;
    using SYTAREX.UI.Extensions;
    using SYTAREX.Services;
    using SYTAREX.UI.Properties;
    using SYTAREX.UI.Services;
    using System.Reactive.Linq;
    using System.Linq;


    /// <summary>Summary description for SpinSlider.</summary>
    [DefaultEvent("Changed")]
    [Designer(typeof(SpinSliderDesigner))]
    public class SpinSlider : Control, IObjectBinderChangeNotification, IObjectBinderColumn
    {
        #region enum
        /// <summary>
        /// Only Edit draws the slider and tics, and only Edit and SmallEdit draw spin arrows.
        /// ReadoutAlignRight and SmallReadout ignore mouse presses and the wheel. SmallReadout also
        /// skips caption and units and pins the spinner to the right edge. ReadoutAlignLeft places
        /// the spinner just after the caption width.
        /// </summary>
        public enum SpinSliderDisplayModes
        {
            Edit,
            ReadoutAlignRight,
            SmallEdit,
            SmallReadout,
            ReadoutAlignLeft,
            PlusMinus
        }
        #endregion

        #region event
        public event EventHandler Changed;
        #endregion

        /// <summary>
        /// Used as the corner radius argument to DrawBox and as the left inset of the caption
        /// rectangle.
        /// </summary>
        private const int	BG_SIZE_WIDTH = 3;
        protected const int BG_SLIDE_HEIGHT = 4;
        protected const int BG_TOP = 5;
		private bool _blnHideDisabledText;
        
        /// <summary>
        /// When true, DoOverrideMinMax widens Min and Max to take in any value set through Value or
        /// the text box, instead of clamping to them.
        /// </summary>
        private bool _blnOverrideMax = true;
		private float _fltMin;
		private float _fltMax = 100f;
        /// <summary>
        /// Outer limits that DoOverrideMinMax clamps to before widening the range. The Min and Max
        /// setters push these outward if a new bound exceeds them.
        /// </summary>
        private float _fltHardMax =  10000000f;
        private float _fltHardMin = -10000000f;
		private int _intCaptionWidth = 100;
		private int _intUnitWidth = 45;
		protected float	_fltValue;
		private float _fltIncrement = 1f;
		/// <summary>
		/// Baseline captured when the edit box gains focus. ProcessTextValue compares against it
		/// for validation and for deciding whether Changed fires.
		/// </summary>
		private float _fltOldValue;
		/// <summary>
		/// Internal units per displayed unit. For example, 25.4 in English custom mode means an
		/// increment of 0.1 displayed inches moves the internal millimetre value by 2.54.
		/// </summary>
		private float _fltScaleFactor = 1f;
		/// <summary>
		/// Spacing between tics in internal units. Zero disables both the tic drawing and the
		/// snapping in DoChangeValue.
		/// </summary>
		private float _fltTicSpace;
		private string _strFormat = "0.0";
		private string _strUnits;
        private int _intSpinWidth = 61;
        private Bitmap _bmpArrorUpDown = Resources.ArrowUpDown1;
        private SpinSliderDisplayModes _Mode;
		private CaptionAlignments _CaptionAlignment;
					
        /* State */
        private bool IsTextValueProcessed;

        /// <summary>
        /// Gap in pixels between caption, slider, spinner and units; SPIN_WIDTH is the width of
        /// each arrow hit zone at the spinner's ends.
        /// </summary>
        private const int PAD = 2;
		private const int SPIN_WIDTH = 10;

		/// <summary>
		/// Last mouse position over the control, reset to Point.Empty on leave; OnPaint tests it
		/// against the handle rectangle.
		/// </summary>
		protected Point _ptMouse;
        /// <summary>
        /// Press replayed by the repeat timer; cleared on mouse up so pending ticks do nothing.
        /// </summary>
        private MouseEventArgs _argsMouseDown;
        private Timer _timerClick;

		private TextBox _txtEditBox;

		private System.Drawing.Image _image;
        private bool _showDisabledValue = true;

		/// <summary>
		/// Common commit path for slider, arrow and wheel input. It stores the new value, snaps it
		/// to the nearest tic, lets Validate handlers veto, repaints synchronously and raises
		/// Changed.
		/// </summary>
		private void DoChangeValue(float NewValue)
		{
			// Kept so a cancelled validation can restore it.
			float OldValue = _fltValue;

			_fltValue = NewValue;

			/* Set to selected tic */
			if (_fltTicSpace > 0f && _fltValue!=this._fltMin && _fltValue != _fltMax)
			{
				// Rounds to the nearest tic measured from Min. For example, Min 0, tic 5 and value
				// 12 give round(2.4) = 2, so 10. Values exactly at Min or Max skip snapping, so
				// the ends stay reachable even when the range is not a multiple of the tic.
				_fltValue = (float) (System.Math.Round((_fltValue - _fltMin) / _fltTicSpace) * _fltTicSpace) + _fltMin;
				if (_fltValue > _fltMax)
					_fltValue = _fltMax;
			}

			// Handlers see old and snapped new values; setting Cancel reverts to the old value,
			// but Refresh and Changed still follow.
			if (Validate!=null)
			{
				ValidationEventArgs CancelArgs = new ValidationEventArgs(OldValue, _fltValue);
				Validate(this,CancelArgs);
				if (CancelArgs.Cancel)
					_fltValue = OldValue;
			}
			// Refresh repaints immediately, unlike Invalidate, so the handle tracks the mouse
			// during a drag.
			Refresh();
			RaiseChanged();
		}

        /// <summary>
        /// Clamps to the hard limits, then widens Min or Max to include the value. A symmetric
        /// range stays symmetric: with Min -10 and Max 10, a value of 15 gives Min -15 and Max 15.
        /// </summary>
        private void DoOverrideMinMax()
        {
            if (!this._blnOverrideMax)
                return;

            // Hard limits win over widening, so the range never grows beyond HardMin..HardMax
            // here.
            if (_fltValue > _fltHardMax)
                _fltValue = _fltHardMax;
            if (_fltValue < _fltHardMin)
                _fltValue = _fltHardMin;

            if (_fltValue > _fltMax)
            {
                // Checked before Max is overwritten so the symmetry test uses the old bounds.
                if (_fltMin == -_fltMax)
                    _fltMin = -_fltValue;
                _fltMax = _fltValue;
                if (this.MaxChanged != null)
                    MaxChanged(this, new EventArgs());
            }
            // Widening downward also raises MaxChanged, so that event covers either bound.
            if(_fltValue < _fltMin)
            {
                if (_fltMin == -_fltMax)
                    _fltMax = -_fltValue;
                _fltMin = _fltValue;
                if (this.MaxChanged != null)
                    MaxChanged(this, new EventArgs());
            }
        }
		/// <summary>
		/// Handle is 7 by 12 pixels with its left edge at the value's slider position; OnPaint adds
		/// 3.5 to tic positions to line them up with the handle centre.
		/// </summary>
		private Rectangle RectHandle()
		{
			return new Rectangle(ValueToScreen(_fltValue), 1, 7, 12);
		}

		/// <summary>
		/// Caption spans from the left inset to just before the slider in Edit mode, or before the
		/// spinner otherwise. An icon takes its width off the caption and shifts it right when the
		/// caption is left-aligned, because the icon then sits at x 0.
		/// </summary>
		private Rectangle RectCaption
		{
			get
			{
				Rectangle recCaption;
				if (_Mode == SpinSliderDisplayModes.Edit)
					recCaption = new Rectangle(BG_SIZE_WIDTH, 0, RectSlider.X - PAD - BG_SIZE_WIDTH, 15 );
				else
					recCaption = new Rectangle(BG_SIZE_WIDTH, 0, RectSpinner.X - PAD - BG_SIZE_WIDTH, 15 );
				if (_image != null)
				{
					recCaption.Width -= _image.Width;
					if(_CaptionAlignment == CaptionAlignments.Left)
						recCaption.X += _image.Width;
				}
				return recCaption;
			}
		}
		/// <summary>
		/// One wheel notch (delta 120) moves by one increment in display units. For example,
		/// increment 0.1 with scale 25.4 adds 2.54 internal units.
		/// </summary>
		protected override void OnMouseWheel(MouseEventArgs e)
		{
			base.OnMouseWheel (e);

            if (!_allowMouseScrollWheel || 
                this.DisplayMode == SpinSliderDisplayModes.ReadoutAlignRight || 
                this.DisplayMode == SpinSliderDisplayModes.SmallReadout)
                return;
            
            // Delta is divided with integer division, so partial deltas below 120 produce no step.
            float fltValue = _fltValue + (_fltIncrement * (e.Delta / 120) * _fltScaleFactor);
			if(fltValue < _fltMin) 
				fltValue = _fltMin; 
			if(fltValue > _fltMax) 
				fltValue = _fltMax;
            DoChangeValue(fltValue);
		}
		/// <summary>
		/// Paints the icon, then caption and units, then the slider with tics and handle (Edit
		/// only), then the spin box with arrows, and last the formatted value. Everything is drawn
		/// in the 15-pixel-high rectangles computed by the Rect properties.
		/// </summary>
		protected override void OnPaint(PaintEventArgs e)
		{
			Graphics g = e.Graphics;
			g.SmoothingMode = SmoothingMode.AntiAlias;
			Rectangle recSlider = RectSlider;
			Rectangle  recSpinner = RectSpinner;

			/* Draw Image */
			if (_image != null)
			{
				// Left-aligned captions leave the icon at x 0; right-aligned captions put it just
				// before the slider or spinner.
				int intImageX = 0;
				if(_CaptionAlignment == CaptionAlignments.Right)
					if(_Mode == SpinSliderDisplayModes.Edit) 
                        intImageX = recSlider.X - _image.Width - PAD;
					else 
                        intImageX = recSpinner.X - _image.Width - PAD;

				if (Enabled)
					g.DrawImage(_image, intImageX, 0);
				else
					ControlPaint.DrawImageDisabled(g, _image, intImageX, 0, Color.Gray);
			}

            /* Draw caption and units */
            if (_Mode != SpinSliderDisplayModes.SmallReadout)
            {
                // SmallReadout has no room for caption or units, so this block is skipped in that
                // mode.
                Rectangle recCaption = RectCaption;
                using (StringFormat sfCaption = new StringFormat())
                {
                    if (_CaptionAlignment == CaptionAlignments.Left)
                        sfCaption.Alignment = StringAlignment.Near;
                    else
                        sfCaption.Alignment = StringAlignment.Far;

                    if (Enabled)
                    {
                        g.DrawString(Text, Font, Brushes.Black, recCaption, sfCaption);
                        g.DrawString(_strUnits, Font, Brushes.Black, recSpinner.Right + PAD, 0f);
                    }
                    else
                    {
                        // When disabled, the caption is drawn only if ShowDisabledValue is set,
                        // and the units move to Width minus UnitWidth.
                        if (_showDisabledValue)
                            g.DrawString(Text, Font, Brushes.DimGray, recCaption, sfCaption);
                        g.DrawString(_strUnits, Font, Brushes.DimGray, Width - UnitWidth, 0f);
                    }
                }
            }

			/* Draw Slider */
			if (_Mode == SpinSliderDisplayModes.Edit)
			{
				//Draw tics
				if (_fltTicSpace > 0f)
				{
					using (Pen p = new Pen(Color.DimGray))
					{
						// One tic per TicSpace step from Min up to Max.
						for (float f = _fltMin; f <= _fltMax ; f += _fltTicSpace)
						{
							float fInt = ValueToScreen(f) + 3.5f;
							g.DrawLine(p,fInt,recSlider.Top + 2,fInt,recSlider.Bottom - 4);
						}
					}
				}
				// Pixel x of the handle. The bar left of it is drawn light gray as the filled
				// part, and the rest slate gray.
				int intIndicatorWidth = ValueToScreen(_fltValue);
				if (Enabled)
				{
					//Draw slider
					g.DrawBox(
						new Rectangle(recSlider.Left, BG_TOP, intIndicatorWidth - recSlider.Left + 2, BG_SLIDE_HEIGHT),
						Color.LightGray, Color.DimGray, BG_SIZE_WIDTH, 1
					);
					g.DrawBox(
						new Rectangle(intIndicatorWidth, BG_TOP, recSlider.Right - intIndicatorWidth - 1, BG_SLIDE_HEIGHT),
						Color.SlateGray, Color.DimGray, BG_SIZE_WIDTH, 1
					);
				}
				else
				{
					// A disabled slider is drawn as one uniform bar with no handle.
					intIndicatorWidth = recSlider.Left + 3;
					g.DrawBox(new Rectangle(recSlider.Left, BG_TOP, recSlider.Width - 1, BG_SLIDE_HEIGHT), Color.LightGray, Color.DimGray, BG_SIZE_WIDTH, 1);
				}

				//Draw handle
				if (Enabled)
				{
					Rectangle recHandle = RectHandle(); 
					if (recHandle.Contains(_ptMouse)) // IsMouseOverControl?
						g.DrawBox(recHandle, Color.White, Pens.DimGray, 1);	
					else
						g.DrawBox(recHandle, Color.White, Pens.DimGray, 1);	
				}
			}
			//Draw Spin Box
			g.DrawBox(recSpinner, StandardColors.ColorSpinnerFill, Color.DimGray, BG_SIZE_WIDTH * 2 + 1, 1);
			if (Enabled)
			{
				// Arrow glyphs are two 7x4 slices of one bitmap: the lower slice goes in the left
				// (down) zone and the upper slice in the right (up) zone.
				if (_Mode == SpinSliderDisplayModes.Edit || _Mode == SpinSliderDisplayModes.SmallEdit)
				{
					// Draw arrows
					g.DrawImage(_bmpArrorUpDown, new Rectangle(recSpinner.Left + 3, recSpinner.Top + 7, 7, 4), new Rectangle(0,0,7,4), GraphicsUnit.Pixel);
					g.DrawImage(_bmpArrorUpDown, new Rectangle(recSpinner.Right - SPIN_WIDTH, recSpinner.Top + 4, 7, 4), new Rectangle(0,4,7,4), GraphicsUnit.Pixel);
				}
            }
            
            // Draw control value
            using (StringFormat sf = new StringFormat())
            {
                sf.Alignment = StringAlignment.Center;
                // The value is drawn in display units via ScaleValue and Format; it is hidden when
                // the control is disabled and HideDisabledText is set.
                if(Enabled || (!_blnHideDisabledText))
                    g.DrawString(this.ScaleValue.ToString(this.Format), Font, Brushes.Black, recSpinner, sf);
            }
		}
		/// <summary>
		/// Raises Changed for ordinary listeners and BoundPropertyChanged for the object binder.
		/// Both commit paths call it after validation.
		/// </summary>
		protected void RaiseChanged()
		{
			if (Changed!=null)
				Changed(this,null);

            if (this.BoundPropertyChanged != null)
                BoundPropertyChanged(this);
		}
        #region Constructor
        /// <summary>
        /// Turns on double buffering and resize redraw, fixes the height to the 15-pixel layout,
        /// and applies the default Custom unit mode, which takes the unit system from
        /// StaticLocalization.
        /// </summary>
        public SpinSlider()
		{
			SetStyle(ControlStyles.ResizeRedraw | ControlStyles.Selectable | ControlStyles.SupportsTransparentBackColor | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer, true);
            // Field initializers run before this body, so the handle bitmap is already loaded and
            // its width replaces the initial 4.
            this.HANDLE_WIDTH = _imgHandle.Width;
			MinimumSize = new Size(80,15);
			MaximumSize = new Size(99100,15);
            // Inherited makes UnitSystem follow the global localization setting. It must be set
            // before UpdateUnitState, which branches on it.
            _unitSystem = UnitsSystems.Inherited;
            UpdateUnitState();

            _timerClick = new Timer();
            _timerClick.Tick += new EventHandler(_timerClick_Tick);
		}
        /// <summary>
        /// Releases the arrow bitmap after the base control has been disposed.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            base.Dispose(disposing);
            if (disposing)
            {
                if(_bmpArrorUpDown != null)
                    _bmpArrorUpDown.Dispose();
            }
        }
        #endregion

        #region IObjectBinderColumn Members

        public string Key { get; set; }

        #endregion

        #region Public properties
		/// <summary>
		/// gets or sets the small icon to show to the left of the caption and slider.  
		/// </summary>
		public System.Drawing.Image Image
		{
			get
			{
				return _image;
			}
			set
			{
				if (_image == value)
					return;
				_image = value;
				Invalidate();
			}
		}
		public bool FillVisible { get { return true; } set {}}
		[Browsable(true)]
		[EditorBrowsable(EditorBrowsableState.Always)]
		[Bindable(true)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public override string Text
		{
			get
			{
				return base.Text;
			}
			set
			{
				if (base.Text == value)
					return;
				base.Text = value;
				Invalidate();
			}
		}
		/// <summary>
		/// gets or sets the different display modes for the control. 
		/// </summary>
		public SpinSliderDisplayModes DisplayMode
		{
			get
			{
				return _Mode;
			}
			set
			{
				if (_Mode == value)
					return;
				_Mode = value;
				Invalidate();
			}
		}

		public CaptionAlignments CaptionAlignment
		{
			get
			{
				return _CaptionAlignment;
			}
			set
			{
				if (_CaptionAlignment == value)
					return;
				_CaptionAlignment = value;
				Invalidate();
			}
		}
		public string Format
		{
			get
			{
				return _strFormat;
			}
			set
			{
				if (_strFormat == value)
					return;
				_strFormat = value;
				Invalidate();
			}
		}
        /// <summary>
        /// Turning this off makes Value assignments clamp to Min and Max in ValidateProperties
        /// instead of widening the range.
        /// </summary>
        public bool OverrideMax
        {
            get
            {
                return _blnOverrideMax;
            }
            set
            {
                _blnOverrideMax = value;
            }
        }
		public int CaptionWidth
		{
			get
			{
				return _intCaptionWidth;
			}
			set
			{
				if (_intCaptionWidth == value)
					return;
				_intCaptionWidth = value;	
				Invalidate();
			}
		}
		/// <summary>
		/// Step is expressed in display units; arrow and wheel handlers multiply it by the scale
		/// factor before adding it to the internal value.
		/// </summary>
		[Description("Specifies the amount to increment to decrement the value by when a spin button is pressed."),Category("Data")]
		public float Increment
		{
			get
			{
				return _fltIncrement;
			}
			set
			{
				if (_fltIncrement == value)
					return;
				_fltIncrement = value;
				Invalidate();
			}
		}

		/// <summary>
		/// Raising Min pulls the current value up with it, and lowering it below HardMin drags
		/// HardMin down. It repaints only if the bound actually changed.
		/// </summary>
		public float Min
		{
			get
			{
				return _fltMin;
			}
			set
			{
				float fltOldMin = _fltMin;
				_fltMin = value;
				if (_fltValue < _fltMin)
					_fltValue = _fltMin;
                if (_fltMin < _fltHardMin)
                    _fltHardMin = _fltMin;
				if (_fltMin != fltOldMin)
					Invalidate();
			}
		}
		/// <summary>
		/// Mirrors Min: it clamps the value down and extends HardMax when the new bound exceeds it.
		/// </summary>
		public float Max
		{
			get
			{
				return _fltMax;
			}
			set
			{
				float fltOldMax = _fltMax;
				_fltMax = value;
				if (_fltValue > _fltMax)
					_fltValue = _fltMax;
                if (_fltMax > _fltHardMax)
                    _fltHardMax = _fltMax;
				if (fltOldMax != _fltMax)
					Invalidate();
			}
		}
		
        /// <summary>
        /// Raising the hard floor above Min moves Min up through its setter, which also clamps the
        /// value.
        /// </summary>
        public float HardMin
		{
			get
			{
				return _fltHardMin;
			}
			set
			{
                float MinimumBeforeOverride = this.Min;
                
                _fltHardMin = value;
                if(_fltHardMin > _fltMin)
                    Min = _fltHardMin;

				if (MinimumBeforeOverride != Min)
					Invalidate();
			}
		}
        /// <summary>
        /// Lowering the hard ceiling below Max moves Max down through its setter, which also clamps
        /// the value.
        /// </summary>
        public float HardMax
        {
            get
            {
                return _fltHardMax;
            }
            set
            {
                float MaximumBeforeOverride = this.Max;
                
                _fltHardMax = value;
                if(_fltHardMax < _fltMax)
                    Max = _fltHardMax;

                if (MaximumBeforeOverride != Max)
                    Invalidate();
            }
        }
		/// <summary>
		/// Convert.ToInt32 rounds to the nearest integer with ties to even, so 2.5 gives 2 and 3.5
		/// gives 4.
		/// </summary>
		public int ValueInt
		{
			get
			{
				return Convert.ToInt32(_fltValue);
			}
		}
		public string UnitLabel
		{
			get
			{
				return _strUnits;
			}
			set
			{
				if (_strUnits == value)
					return;
				_strUnits = value;
				Invalidate();
			}
		}
        /// <summary>
        /// Value as shown to the user. English temperature converts Celsius to Fahrenheit (20 gives
        /// 68); otherwise it divides by the scale factor (25.4 mm gives 1 inch).
        /// </summary>
        public float ScaleValue
        {
            get
            {
                if (_UnitMode == UnitModes.Temperature && UnitSystem == UnitsSystems.English)
                    return (_fltValue * 1.8f) + 32;
                return _fltValue / _fltScaleFactor;
            }
            set
            {
                // Inverse conversions: 68 °F stores 20, and 1 inch stores 25.4. Both go through
                // the Value setter.
                if (_UnitMode == UnitModes.Temperature && UnitSystem == UnitsSystems.English)
                    Value = (value - 32) * (5f / 9f);
                else Value = value * _fltScaleFactor;
            }
        }
        #region Units
        private UnitModes _UnitMode=UnitModes.Custom;

        private UnitsSystems _unitSystem;

        /// <summary>
        /// gets or sets the different unit modes for the control.
        /// </summary>
        public UnitModes UnitMode
        {
            get
            {
                return _UnitMode;
            }
            set
            {
                if (this._UnitMode == value)
                    return;

                this._UnitMode = value;
                UpdateUnitState();
            }
        }
        /// <summary>
        /// Inherited resolves to the global StaticLocalization.UnitSystem on every read, so a
        /// change there shows up at the next paint or unit update.
        /// </summary>
        public UnitsSystems UnitSystem
        {
            get
            {
                if (_unitSystem == UnitsSystems.Inherited)
                    return StaticLocalization.UnitSystem;
                else
                    return _unitSystem;
            }
            set { }
        }
        public int ExtraDecimalPoints
        {
            get
            {
                return StaticLocalization.ExtraDecimalPoints;
            }
        }
        /// <summary>
        /// Decimal places are the mode default plus the global extra, clamped to 0..3. For example,
        /// default 2 with one extra gives "0.000".
        /// </summary>
        private string GetDecimalFormat(int defaultPoints)
        {
            return "0." + new string('0', Math.Min(3, Math.Max(0, defaultPoints + ExtraDecimalPoints)));
        }
        /// <summary>
        /// Sets the scale factor, format, increment and unit label for the current mode and unit
        /// system, then repaints. Increment and label are written to the fields directly, so their
        /// setters' change checks are skipped.
        /// </summary>
        public void UpdateUnitState()
        {
            if (_UnitMode == UnitModes.Custom)
            {
                // default units mm
                if (UnitSystem == UnitsSystems.English)
                {
                    // Internal value stays in millimetres, and 25.4 converts it to inches for
                    // display.
                    this._fltScaleFactor = 25.4f;
                    this.Format = GetDecimalFormat(2);
                    this._fltIncrement = (float)0.1;
                    this._strUnits = "IN";
                }
                else
                {
                    this._fltScaleFactor = 1;
                    this.Format = GetDecimalFormat(2);
                    this._fltIncrement = (float)1;
                    this._strUnits = "mm";
                }
            }

            else if (_UnitMode == UnitModes.Velocity)
            {
                // default units mm/us
                if (UnitSystem == UnitsSystems.English)
                {
                    this._fltScaleFactor = 25.4f;
                    this.Format = GetDecimalFormat(3);
                    this._fltIncrement = (float)0.1;
                    this._strUnits = "IN/µs";
                }
                else
                {
                    this._fltScaleFactor = 1;
                    this.Format = GetDecimalFormat(3);
                    this._fltIncrement = (float)0.1;
                    this._strUnits = "mm/µs";
                }
            }

            else if (_UnitMode == UnitModes.Quantity)
            {
                this._fltScaleFactor = 1;
                this.Format = "0";
                this._fltIncrement = (float)1;
                this._strUnits = string.Empty;
            }

            else if (_UnitMode == UnitModes.Angle)
            {
                this._fltScaleFactor = 1;
                this.Format = GetDecimalFormat(2);
                this._fltIncrement = (float)1;
                this._strUnits = "°";
            }
            else if (_UnitMode == UnitModes.Frequency)
            {
                this._fltScaleFactor = 1;
                this.Format = GetDecimalFormat(2);
                this._fltIncrement = (float)0.1;
                this._strUnits = "MHz";
            }
            else if (_UnitMode == UnitModes.Time)
            {
                this._fltScaleFactor = 1;
                this.Format = GetDecimalFormat(2);
                this._fltIncrement = (float)1;
                this._strUnits = "µs";
            }
            else if (_UnitMode == UnitModes.Percent)
            {
                this._fltScaleFactor = 1;
                this.Format = GetDecimalFormat(2);
                this._fltIncrement = (float)1;
                this._strUnits = "%";
                // Percent mode also fixes the range to 0..100 by writing the bound fields
                // directly.
                this._fltMin = 0f;
                this._fltMax = 100f;
            }
            else if (_UnitMode == UnitModes.Temperature)
            {
                if (UnitSystem == UnitsSystems.English)
                {
                    // Used only as the step multiplier, so 0.1 °F steps move the internal Celsius
                    // value by about 0.056. ScaleValue handles the offset conversion itself.
                    this._fltScaleFactor = 5f / 9f;
                    this.Format = GetDecimalFormat(1);
                    this._fltIncrement = (float)0.1;
                    this._strUnits = "°F";
                }
                else
                {
                    this._fltScaleFactor = 1;
                    this.Format = GetDecimalFormat(1);
                    this._fltIncrement = (float)0.1;
                    this._strUnits = "°C";
                }
            }
            Invalidate();
        }
        #endregion
        /// <summary>
        /// Internal-unit value. Setting it repaints but does not validate or raise Changed; those
        /// happen only on the user-input paths.
        /// </summary>
        [Description("Specifies the value."),Category("Data")]
		public float Value
		{
			get
			{
                // Quantity mode reports whole numbers even while a drag holds a fractional value.
                if (this.UnitMode == UnitModes.Quantity)
                    return (float)Math.Round(_fltValue, 0);
				return _fltValue;
			}
			set
			{
				if (_fltValue == value)
					return;
				_fltValue = value;

                // Widening (when OverrideMax is on) happens before the clamp below, so the clamp
                // only bites when widening is off or the hard limits stop it.
                this.DoOverrideMinMax();

				ValidateProperties();
 				Invalidate();
			}
        }
        private bool _allowMouseScrollWheel = true;
        /// <summary>
        /// Allows this control to respond to mouse wheel events for value change
        /// </summary>
        public bool AllowMouseScrollWheel { get { return _allowMouseScrollWheel; } set { _allowMouseScrollWheel = value; } }

        /// <summary>
        /// Expands current Max and Min range limits (this.HardMin, this.HardMax) to include new value
        /// </summary>
        /// <param name="values"></param>
        public void ExpandMinMaxToIncludeValues(params float[] values)
        {
            // Goes through the Min and Max setters, so the hard limits also move outward when a
            // value lies beyond them.
            foreach (var val in values)
            {
                if (val < this.Min)
                    this.Min = val;
                if (val > this.Max)
                    this.Max = val;
            }
        }
		/// <summary>
		/// Final clamp into Min..Max.
		/// </summary>
		private void ValidateProperties()
		{
			if (_fltValue < _fltMin)
				_fltValue = _fltMin;
			if (_fltValue > _fltMax)
				_fltValue = _fltMax;
		}
        [Browsable(false)]
		public float ValueMM
		{
			get
			{
				return _fltValue;
			}
			set
			{
				Value = value;
			}
		}
        /// <summary>
        /// The conversion properties treat the internal value as millimetres; each setter routes
        /// through Value, so range widening and clamping apply. For example, ValueCM = 2.5 stores
        /// 25.
        /// </summary>
        [Browsable(false)]
		public float ValueM
		{
			get
			{
				return _fltValue/1000;
			}
			set
			{
				Value = value*1000;
			}
		}
        [Browsable(false)]
		public float ValueCM
		{
			get
			{
				return _fltValue/10;
			}
			set
			{
				Value = value*10;
			}
		}
        [Browsable(false)]
		public float ValueDM
		{
			get
			{
				return _fltValue/100;
			}
			set
			{
				Value = value*100;
			}
		}
        /// <summary>
        /// 0.0393701 inches per millimetre, so 25.4 mm reads as about 1.0.
        /// </summary>
        [Browsable(false)]
		public float ValueIN
		{
			get
			{
				return _fltValue*0.0393701F;
			}

			set
			{
				Value = value/0.0393701F;
			}
		}
        /// <summary>
        /// 0.00328084 feet per millimetre, so 304.8 mm reads as about 1.0.
        /// </summary>
        [Browsable(false)]
		public float ValueFT
		{
			get
			{
				return _fltValue*0.00328084F;
			}

			set
			{
				Value = value/0.00328084F;
			}
		}

		#endregion

		#region Rects
		//Value Rect
		private Rectangle RectSpinner
		{
			// The spinner is _intSpinWidth wide. It sits at the right edge in SmallReadout, right
			// after the caption in ReadoutAlignLeft, and otherwise just left of the units column.
			get
			{
                // Special mode
                if(_Mode == SpinSliderDisplayModes.SmallReadout)
                    return new Rectangle(Width - _intSpinWidth - PAD, 0, _intSpinWidth, 15);
                if (_Mode == SpinSliderDisplayModes.ReadoutAlignLeft)
					return new Rectangle(_intCaptionWidth + PAD, 0, _intSpinWidth , 15);
                else
					return new Rectangle(Width - UnitWidth - _intSpinWidth - PAD , 0, _intSpinWidth , 15);
			}
        }
		private Rectangle RectSpinText
		{
			get
			{
				Rectangle recSpin = RectSpinner;
				// Trims 10 pixels off each side, the width of the arrow zones, so clicks on the
				// arrows never open the edit box.
				recSpin.Inflate(-10, 0);
				return recSpin;
			}
        }
		//down spin
		private Rectangle RectSpinDown
		{
			// The left SPIN_WIDTH pixels of the spinner act as the decrement zone.
			get
			{
				Rectangle recSpin = RectSpinner;
				return new Rectangle(
					recSpin.Left, recSpin.Top, SPIN_WIDTH,
					recSpin.Height
				);
			}
        }
		//up spin 
		private Rectangle RectSpinUp
		{
			// The right SPIN_WIDTH pixels of the spinner act as the increment zone.
			get
			{
				Rectangle recSpin = RectSpinner;
				return new Rectangle(
					recSpin.Right - SPIN_WIDTH, recSpin.Top, SPIN_WIDTH,
					recSpin.Height
				);
			}
		}

		// Slider rect
		protected Rectangle RectSlider
		{
			get
			{
				// The slider starts after the caption column when there is caption text, otherwise
				// after the icon, otherwise at 0. For example, Width 300 and caption 100 give x
				// 102 and width 300-102-45-61-4 = 88.
				int intSliderX = 0;
				if(Text != null && Text.Length > 0)
					intSliderX = _intCaptionWidth + PAD;
				else if(_image != null)
					intSliderX = _image.Width + PAD;

				return new Rectangle(
					intSliderX, 0,
					Width - intSliderX - _intUnitWidth - _intSpinWidth - PAD * 2, 15
				);
			}
        }
		//the units to the right of the spinner 
		public int UnitWidth
		{
			get
			{
				return _intUnitWidth;
			}
			set
			{
				 _intUnitWidth = value;
			}
		}

		public bool HideDisabledText
		{
			get
			{
				return _blnHideDisabledText;
			}
			set
			{
				_blnHideDisabledText = value;
			}
		}
        #endregion

        #region Public Methods
        public float TicSpace
        {
            get { return _fltTicSpace; }
            set
            {
                _fltTicSpace = value;
                this.Invalidate();
            }
        }
        public bool ShowDisabledValue
        {
            get { return _showDisabledValue; }
            set
            {
                _showDisabledValue = value;
                this.Invalidate();
            }
        }
        /// <summary>
        /// IObjectBinderColumn interface property
        /// </summary>
        object IObjectBinderColumn.Value
        {
            get { return this.Value; }
            set { Value = SafeDataCaster.ToFloat(value, 0f); }
        }
		/// <summary>
		/// Maps a value linearly onto the slider width less the handle width, so the handle never
		/// overruns the right edge. For example, width 100, handle 4 and range 0..100 put value 50
		/// at left + floor(0.96*50) = left + 48.
		/// </summary>
		public int ValueToScreen(float Value)
		{
			Rectangle recSlider = RectSlider;
			float fltRange = _fltMax-_fltMin;
			// A zero range would divide by zero, so everything maps to the slider's left edge.
			if (fltRange==0) return recSlider.Left;
			return (int)(Math.Floor((recSlider.Width-HANDLE_WIDTH)/fltRange * 
				(Value-_fltMin)))+recSlider.Left;
		}
		/// <summary>
		/// Inverse of ValueToScreen, clamped to Min..Max. Callers subtract half the handle width
		/// from the mouse x so the handle centres under the pointer.
		/// </summary>
		public float ScreenToValue(int X)
		{
			Rectangle recSlider = RectSlider;
			float fltValue = (float)(X-recSlider.Left)/((float)(recSlider.Width-
				HANDLE_WIDTH))*(float)(_fltMax-_fltMin) + _fltMin;
			if (fltValue<_fltMin)
				fltValue = _fltMin;
			if (fltValue>_fltMax)
				fltValue = _fltMax;
			return fltValue;
		}
        #endregion

        #region Mouse Events

        /// <summary>
        /// Set only when a left press starts inside the slider; it lets later moves drag the value
        /// and makes mouse up raise SliderMouseUp.
        /// </summary>
        private bool _blnInDrawSlider = false;
        public event MouseEventHandler SliderMouseDown;
        public event MouseEventHandler SliderMouseUp;
        /// <summary>
        /// Every move repaints for the handle hover test. The value changes only while the left
        /// button is held, the control is enabled and interactive, and the drag began on the
        /// slider.
        /// </summary>
        protected override void OnMouseMove(MouseEventArgs e)
		{
			base.OnMouseMove (e);
			_ptMouse = e.Location;
			Invalidate();
			if (((e.Button & MouseButtons.Left) == MouseButtons.Left && Enabled) && (_Mode != SpinSliderDisplayModes.ReadoutAlignRight && _Mode != SpinSliderDisplayModes.SmallReadout)) 
			{
				if (_blnInDrawSlider)
					DoChangeValue(ScreenToValue(e.X-HANDLE_WIDTH/2));
			}
		}
		protected override void OnMouseLeave(EventArgs e)
		{
			base.OnMouseLeave (e);
			_ptMouse = Point.Empty;
			Invalidate();
		}
		/// <summary>
		/// Stops arrow auto-repeat when focus leaves, since no mouse up may arrive.
		/// </summary>
		protected override void OnLeave(EventArgs e)
		{
			base.OnLeave (e);
            if (_timerClick != null)
                _timerClick.Enabled = false;
			Invalidate();
		}
		/// <summary>
		/// A left press on the slider starts a drag and jumps the value to the pointer. A press on
		/// an arrow zone steps the value and arms auto-repeat. Any left press also hides the edit
		/// box.
		/// </summary>
		protected override void OnMouseDown(MouseEventArgs e)
		{
			base.OnMouseDown (e);

			if (((e.Button & MouseButtons.Left) == MouseButtons.Left && Enabled) && (_Mode != SpinSliderDisplayModes.ReadoutAlignRight && _Mode != SpinSliderDisplayModes.SmallReadout)) 
			{
				_blnInDrawSlider = false;
				// The slider test comes first; a press in the spinner but between the arrow zones
				// changes nothing here and is handled on release.
				if (RectSlider.Contains(e.Location))
				{
					//We are changing the slider value so start dragging the slider
					_blnInDrawSlider = true;
                    if (this.SliderMouseDown != null)
                        SliderMouseDown(this, e);
					DoChangeValue(ScreenToValue(e.X-HANDLE_WIDTH/2));
				}
				else if(RectSpinner.Contains(e.Location) && e.Button == MouseButtons.Left)
				{
					if (RectSpinDown.Contains(e.Location))
					{
						float fltNewValue = _fltValue;

						// The larger of tic spacing and increment is used as the step. For
						// example, increment 1 with tic 5 steps by 5, which DoChangeValue then
						// keeps on the tic grid.
						if(_fltTicSpace > _fltIncrement)
							fltNewValue = fltNewValue - _fltTicSpace * _fltScaleFactor;
						else
							fltNewValue = fltNewValue - _fltIncrement * _fltScaleFactor;

						if(fltNewValue < _fltMin) 
							fltNewValue = _fltMin;

                        // Armed before the change so timer replays of this same press keep
                        // stepping until release.
                        StartRepeatTimer(e);
                        DoChangeValue(fltNewValue);
					}
					else if (RectSpinUp.Contains(e.Location))
					{
						float fltNewValue = _fltValue;
						if(_fltTicSpace > _fltIncrement)
							fltNewValue = fltNewValue + _fltTicSpace * _fltScaleFactor;
						else
							fltNewValue = fltNewValue + _fltIncrement * _fltScaleFactor;

						if(fltNewValue > _fltMax) 
                            fltNewValue = _fltMax;

                        StartRepeatTimer(e);
                        DoChangeValue(fltNewValue);
					}
                }

                // Timer replays come through here too, so the box is hidden on every repeat step.
                this.TextBoxHide();
            }
		}
		/// <summary>
		/// Ends the repeat and any drag, then on release either shows an attached context menu
		/// below the control or toggles the edit box depending on whether the press landed in the
		/// spinner's text area.
		/// </summary>
		protected override void OnMouseUp(MouseEventArgs e)
		{
			base.OnMouseUp (e);
            // Clearing the stored press makes any tick still queued a no-op.
            _argsMouseDown = null;
            _timerClick.Enabled = false;
			if ((Enabled) && (_Mode != SpinSliderDisplayModes.ReadoutAlignRight && _Mode != SpinSliderDisplayModes.SmallReadout)) 
			{
				// Quantity drags produce fractional values, so the final value is rounded and
				// committed through DoChangeValue on release.
				if (_blnInDrawSlider)
				{
					_blnInDrawSlider = false;
                    if (this.SliderMouseUp != null)
                        SliderMouseUp(this, e);
					// If unit mode == quantity, change the value to the user rounded value
					if(UnitMode == UnitModes.Quantity)
					{
						float Val = (float) Math.Round(_fltValue,0);
						DoChangeValue(Val);
					}
				}

				// Do on RELEASE so we can still trap ReadOnly mode
				if (ContextMenuStrip != null)
				{		
                    // The menu is placed at the control's bottom-left in screen coordinates, and
                    // returning skips the edit box entirely.
                    Point menuLoc = Parent.PointToScreen(new Point(Left, Bottom));
					ContextMenuStrip.Show(menuLoc);
				return;	
				}
				//check if we clicked on the container rect
				if (RectSpinText.Contains(e.Location)) 
					TextBoxShow();
				else
                    TextBoxHide();
			}						
		}
        /// <summary>
        /// Overridable so derived controls can extend hiding; the box may not exist yet.
        /// </summary>
        protected virtual void TextBoxHide()
        {
            if (_txtEditBox != null)
                _txtEditBox.Visible = false;
        }
		#region Editbox functions

		//Create and display a new textbox
		private void TextBoxShow()
		{
			// Created once on first use and kept as a child control for later edits.
			if (_txtEditBox == null)
			{
				_txtEditBox = new TextBox();
				_txtEditBox.BackColor = Color.FromArgb(214, 214, 214);
				_txtEditBox.BorderStyle = BorderStyle.None;
				_txtEditBox.Size = new Size(SPIN_WIDTH,13);
				_txtEditBox.TextAlign = HorizontalAlignment.Center;
				_txtEditBox.Visible = false;
				
				_txtEditBox.KeyDown += new KeyEventHandler(this.txtEditBox_KeyDown);
				_txtEditBox.Leave += new EventHandler(this.txtEditBox_Leave);
				_txtEditBox.KeyPress += new KeyPressEventHandler(this.txtEditBox_KeyPress);
                // Leave and LostFocus share one handler; the IsTextValueProcessed flag stops the
                // second call from committing again.
                _txtEditBox.LostFocus += new EventHandler(this.txtEditBox_Leave);
				_txtEditBox.Enter += new EventHandler(this.txtEditBox_Enter);
				Controls.Add(_txtEditBox);
			}
			// Fitted to the spinner's text area with one pixel trimmed top and bottom.
			Rectangle rec = RectSpinText;
			rec.Inflate(0,-1);
			_txtEditBox.Location = rec.Location;
			_txtEditBox.Size = rec.Size;
			// Editing starts from the displayed value in display units and format, fully selected
			// so typing replaces it.
			_txtEditBox.Text = this.ScaleValue.ToString(Format);
			_txtEditBox.Visible = true;
			_txtEditBox.SelectAll();
			_txtEditBox.Focus();
			// Reset so the next leave or Return commits this edit.
			IsTextValueProcessed = false;
		}
		/// <summary>
		/// Filters keystrokes to digits, control keys, sign, decimal point and the unit characters
		/// ' " m c. It also blocks a second '.' or '-' unless the whole text is selected.
		/// </summary>
		private void txtEditBox_KeyPress(object sender, KeyPressEventArgs e)
		{
            TextBox txt = (TextBox)sender;
			// Any other character is suppressed by marking the key handled.
			if(!(Char.IsControl(e.KeyChar) || Char.IsDigit(e.KeyChar))
				&& e.KeyChar != '\''  && e.KeyChar != '"' && e.KeyChar != 'm' && e.KeyChar != 'c'
				&& e.KeyChar != '-' && e.KeyChar != '.')
				e.Handled = true;

			/* Do not allow - replacement of selection */
			if (txt.Text.Length == txt.SelectionLength)
				return;

			// A second point is allowed only when the selection being replaced contains the
			// existing one.
			if (e.KeyChar == '.' && !txt.SelectedText.Contains(".") && txt.Text.IndexOf('.') > -1)			
				e.Handled = true;
			if (e.KeyChar == '-' && txt.Text.IndexOf('-') > -1)			
				e.Handled = true;
		}
		/// <summary>
		/// Hides the box and commits its text; Return also comes here.
		/// </summary>
		private void txtEditBox_Leave(object sender, EventArgs e)
		{
			_txtEditBox.Visible = false;
			ProcessTextValue();
		}

		/// <summary>
		/// Try parse textbox value and change internal value
		/// </summary>
		private void ProcessTextValue()
		{
			// Protect from multiple call
			if(IsTextValueProcessed)
				return;

			// Get original value
			float fltNewValue = 0;
			// The value after a round trip through the display format. For example, with "0.00",
			// typing 1.234 commits 1.23, matching what the spinner will show.
			float fltNewValueRounded = 0;

			// Get text and try to separate value and unit
			string txt = _txtEditBox.Text.Trim();
			// A trailing unit suffix overrides the display unit, for example "25cm" stores 250
			// internally.
			string unit = String.Empty;

			// Empty input returns without setting the processed flag, leaving the value unchanged.
			if(String.IsNullOrEmpty(txt))
				return;

			// Scans for the end of the numeric part. The first character is always accepted, and
			// after it only digits, '-' and '.' continue the number.
			int i = 0;
			for (; i < txt.Length; i++)
			{
				Char ch = txt[i];
				if(i == 0 || ch == '-' || ch == '.' || Char.IsDigit(ch))
					continue;

				break;
			}

			// Take unit
			if(i < txt.Length)
			{
				// Splits "3.5 mm" into "3.5 " and "mm"; both are trimmed before use.
				unit = txt.Substring(i);
				txt = txt.Substring(0, i);
			}

			// Convert text into float value
            try
            {
                // A parse failure returns with the value untouched.
                if (!float.TryParse(txt, out fltNewValue))
                    return;
                // Round value with the same exact format as display
                if (!float.TryParse(fltNewValue.ToString(this.Format), out fltNewValueRounded))
                    return;
            }
            catch
            {
                // Reports the raw text and format to the console and leaves the value unchanged.
                Console.WriteLine("Unable to parse text value: {0}, format: {1}", this._txtEditBox.Text, this.Format);
                return;
                
            }

            // Take value from known unit
			if(!String.IsNullOrEmpty(unit))
			{
				// Suffixes are matched case-insensitively: ' is feet, " is inches, mm, cm, dm and
				// m are metric, and anything else falls back to display units.
				unit = unit.Trim().ToLower();
				if(unit == "'") { ValueFT = fltNewValueRounded; }
				else if(unit == "\"") { ValueIN = fltNewValueRounded; }
				else if(unit == "mm") { ValueMM = fltNewValueRounded; }
				else if(unit == "dm") { ValueDM = fltNewValueRounded; }
				else if(unit == "cm") { ValueCM = fltNewValueRounded; }
				else if(unit == "m") { ValueM = fltNewValueRounded; }
				else { ScaleValue = fltNewValueRounded; }
			}
			else // Use default UI units
			{
				// No suffix means the number is in the displayed unit, so it goes through
				// ScaleValue.
				ScaleValue = fltNewValueRounded;
			}

            // Widens the range when OverrideMax allows; the clamp below then covers the remaining
            // cases.
            this.DoOverrideMinMax();
            // Snap value to min or max
			if (_fltValue>_fltMax)
				_fltValue = _fltMax;
			else if (_fltValue<_fltMin)
				_fltValue = _fltMin;

			// Compares against the value captured on Enter, not the one before this method, so the
			// veto restores the pre-edit value.
			if(Validate!=null)
			{
				ValidationEventArgs CancelArgs = new ValidationEventArgs(_fltOldValue, _fltValue);
				Validate(this,CancelArgs);
				if (CancelArgs.Cancel)
					_fltValue = _fltOldValue;
			}

			// Changed fires only if the committed value differs from the pre-edit value.
			if (_fltValue!=_fltOldValue)
			{
				Invalidate();
				RaiseChanged();
			}

			// Set only after a full commit, so a later Leave or LostFocus for the same edit does
			// nothing.
			IsTextValueProcessed = true;
		}
		/// <summary>
		/// Hides the edit box without processing its text; committing happens through the box's own
		/// Leave handler.
		/// </summary>
		protected override void OnLostFocus(EventArgs e)
		{
			base.OnLostFocus (e);
            if (_txtEditBox != null)
                _txtEditBox.Visible = false;
		}
		/// <summary>
		/// Return commits through the leave handler. Escape marks the edit as processed before
		/// hiding, so the focus events that follow do not commit it.
		/// </summary>
		private void txtEditBox_KeyDown(object sender, KeyEventArgs e)
		{
			// Return commits the text; Escape discards it and hides the box.
			if (e.KeyCode == Keys.Return)
				txtEditBox_Leave(sender, null);
			else if (e.KeyCode == Keys.Escape) 
			{
				IsTextValueProcessed = true;
				_txtEditBox.Visible = false;
			}
		}
		/// <summary>
		/// Snapshot used by ProcessTextValue for validation and change detection.
		/// </summary>
		private void txtEditBox_Enter(object sender, EventArgs e)
		{
			_fltOldValue = _fltValue;
		}
		#endregion
        #endregion

        #region Timer up-down buttons
        /// <summary>
        /// First repeat fires after 500 ms.
        /// </summary>
        private void StartRepeatTimer(MouseEventArgs e)
        {
            _argsMouseDown = e;
            _timerClick.Interval = 500;
            _timerClick.Enabled = true;
        }
        /// <summary>
        /// Replays the stored press through OnMouseDown, which steps again and re-arms the timer.
        /// </summary>
        private void _timerClick_Tick(Object Sender, EventArgs E)
        {
            if (_argsMouseDown != null)
            {
                OnMouseDown(_argsMouseDown);
                // Set after the replay because StartRepeatTimer inside it resets the interval to
                // 500; later repeats come every 200 ms.
                _timerClick.Interval = 200;
            }
        }
        #endregion

        /// <summary>
        /// Only its width is used, to size the handle span in the screen and value mapping.
        /// </summary>
        private readonly Bitmap _imgHandle = Resources.MetalSliderHandle4;
        private int HANDLE_WIDTH = 4;
        #region ValidationEventArgs class        
        /// <summary>
        /// Handlers receive the old and proposed value and can set Cancel to reject the change.
        /// </summary>
        public delegate void ChangeVaidationHandler(object sender, ValidationEventArgs cancelEventArgs);
		public event ChangeVaidationHandler Validate;
		/// <summary>
		/// Carries one proposed change to Validate handlers. Cancel is the only mutable member, and
		/// the caller reads it back after the handlers run.
		/// </summary>
		public class ValidationEventArgs
		{
			private bool _cancel;
			private float _newValue;
			private float _oldValue;

			public ValidationEventArgs(float OldValue, float NewValue)
			{
				_oldValue = OldValue;
				_newValue = NewValue;
				Cancel = false;
			}

			public bool Cancel
			{
				get
				{
					return _cancel;
				}
				set
				{
					_cancel = value;
				}
			}
			public float NewValue
			{
				get
				{
					return _newValue;
				}
			}
			public float OldValue
			{
				get
				{
					return _oldValue;
				}
			}
		}
		#endregion

        /// <summary>
        /// Raised by DoOverrideMinMax whenever it widens Min or Max.
        /// </summary>
        public event EventHandler MaxChanged = null;
        /// <summary>
        /// Raised from RaiseChanged with this control as the argument, alongside Changed.
        /// </summary>
        public event SimpleEventHandler BoundPropertyChanged = null;
    }
}
