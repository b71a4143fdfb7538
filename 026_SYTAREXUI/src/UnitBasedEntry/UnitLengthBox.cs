using System.Globalization;
using SYTAREX.Services;

namespace SYTAREX.UI
{
    public delegate void UnitChangedHandler(object sender, int unit);

    /// <summary>
    /// A length entry: the number is typed in Unit, shown beside it; clicking the unit picks
    /// another one. Value is kept in millimetres (Distance).
    /// </summary>
    public class UnitLengthBox : UserControl
    {
        private readonly TextBox _text = new TextBox { BorderStyle = BorderStyle.None, Dock = DockStyle.Fill };
        private readonly Label _unit = new Label { Dock = DockStyle.Right, Width = 30, TextAlign = ContentAlignment.MiddleLeft, Cursor = Cursors.Hand };
        private Distance _value = Distance.AsNaN();
        private DistanceUnit _unitValue = DistanceUnit.mm;
        private bool _updating;

        public event UnitChangedHandler UnitChanged;

        public event EventHandler ValueChanged;

        public UnitLengthBox()
        {
            BackColor = SystemColors.Window;
            Controls.Add(_text);
            Controls.Add(_unit);
            _unit.Text = _unitValue.ToString().ToLower();
            _unit.Click += (s, e) => ShowUnitMenu();
            _text.TextChanged += (s, e) =>
            {
                if (!_updating)
                    UpdateValue();
            };
        }

        public Distance Value
        {
            get => _value;
            set
            {
                _value = value;
                ShowValue();
            }
        }

        public DistanceUnit Unit
        {
            get => _unitValue;
            set
            {
                _unitValue = value;
                _unit.Text = value.ToString().ToLower();
                ShowValue();
            }
        }

        /// <summary>
        /// The value as it reads in Unit, e.g. "12.7 mm".
        /// </summary>
        public string GetDisplayText() => _value.ToString(_unitValue, 4);

        /// <summary>
        /// Reads the typed text into Value.
        /// </summary>
        public void UpdateValue()
        {
            Distance.TryParse(_text.Text, _unitValue, out Distance parsed);
            if (parsed.IsNaN == _value.IsNaN && parsed.Millimetres == _value.Millimetres)
                return;
            _value = parsed;
            OnValueChanged();
        }

        public void EnterEditMode()
        {
            _text.Focus();
            _text.SelectAll();
        }

        protected virtual void OnValueChanged() => ValueChanged?.Invoke(this, EventArgs.Empty);

        void ShowValue()
        {
            _updating = true;
            _text.Text = _value.IsNaN ? string.Empty : Math.Round(_value.In(_unitValue), 4).ToString("0.####", CultureInfo.InvariantCulture);
            _updating = false;
        }

        void ShowUnitMenu()
        {
            var menu = new ContextMenuStrip();
            foreach (DistanceUnit unit in Enum.GetValues(typeof(DistanceUnit)))
            {
                var item = menu.Items.Add(unit.ToString().ToLower());
                item.Click += (s, e) =>
                {
                    Unit = unit;
                    UnitChanged?.Invoke(this, (int)unit);
                };
            }
            menu.Show(_unit, new Point(0, _unit.Height));
        }
    }
}
