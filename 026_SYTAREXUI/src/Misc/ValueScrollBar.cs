namespace SYTAREX.UI.Misc
{
    /// <summary>
    /// A scroll bar that shows its value on the thumb. _elems holds the two arrow buttons and the
    /// thumb; subclasses lay them out and map positions for their orientation.
    /// </summary>
    [DefaultEvent("ValueChanged")]
    public abstract class ValueScrollBar : Control
    {
        /// <summary>
        /// The states of an element, numbered as the theme API numbers them.
        /// </summary>
        public enum ElementStates { Normal = 1, Hot, Pressed, Disabled }

        public class Element
        {
            public Rectangle Bounds;
            public ElementStates State = ElementStates.Normal;

            public ButtonState ToButtonState() => State == ElementStates.Pressed ? ButtonState.Pushed : State == ElementStates.Disabled ? ButtonState.Inactive : ButtonState.Normal;
        }

        /// <summary>
        /// Decrease arrow, increase arrow, thumb.
        /// </summary>
        protected Element[] _elems = { new Element(), new Element(), new Element() };

        private int _minimum;
        private int _maximum = 100;
        private int _value;
        private int _dragOffset = -1;

        public event EventHandler ValueChanged;

        protected ValueScrollBar()
        {
            SetStyle(ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw, true);
        }

        public int SmallChange { get; set; } = 1;

        public int Minimum
        {
            get => _minimum;
            set { _minimum = value; UpdateElementsLayout(); Invalidate(); }
        }

        public int Maximum
        {
            get => _maximum;
            set { _maximum = value; UpdateElementsLayout(); Invalidate(); }
        }

        public int Value
        {
            get => _value;
            set
            {
                value = Math.Max(_minimum, Math.Min(_maximum, value));
                if (_value == value)
                    return;
                _value = value;
                UpdateTrackerPosition();
                Invalidate();
                RaiseValueChanged();
            }
        }

        protected void RaiseValueChanged() => ValueChanged?.Invoke(this, EventArgs.Empty);

        /// <summary>
        /// Sets the value from a position within a travel of range pixels; true when it changed.
        /// </summary>
        protected bool SetPercentage(int position, int range)
        {
            int old = _value;
            int value = range <= 0 ? _minimum : _minimum + (int)Math.Round((double)position * (_maximum - _minimum) / range);
            _value = Math.Max(_minimum, Math.Min(_maximum, value));
            UpdateTrackerPosition();
            Invalidate();
            return _value != old;
        }

        /// <summary>
        /// The value's position within a travel of range pixels.
        /// </summary>
        protected int GetPercentage(int range) => _maximum == _minimum ? 0 : (int)((long)(_value - _minimum) * range / (_maximum - _minimum));

        protected abstract void SetPosition(int x, int y);

        protected abstract void UpdateElementsLayout();

        protected abstract void UpdateTrackerPosition();

        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            UpdateElementsLayout();
        }

        protected override void OnFontChanged(EventArgs e)
        {
            base.OnFontChanged(e);
            UpdateElementsLayout();
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            if (_elems[0].Bounds.Contains(e.Location))
            {
                _elems[0].State = ElementStates.Pressed;
                Value -= SmallChange;
            }
            else if (_elems[1].Bounds.Contains(e.Location))
            {
                _elems[1].State = ElementStates.Pressed;
                Value += SmallChange;
            }
            else if (_elems[2].Bounds.Contains(e.Location))
            {
                _elems[2].State = ElementStates.Pressed;
                _dragOffset = e.X - _elems[2].Bounds.X;
            }
            Invalidate();
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            if (_dragOffset >= 0)
                SetPosition(e.X - _dragOffset, e.Y);
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            _dragOffset = -1;
            foreach (var elem in _elems)
                elem.State = ElementStates.Normal;
            Invalidate();
        }
    }
}
