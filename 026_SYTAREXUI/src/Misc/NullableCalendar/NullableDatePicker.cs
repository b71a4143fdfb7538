using SYTAREX.UI.Lists;

namespace SYTAREX.UI.Misc.NullableCalendar
{
    /// <summary>
    /// A date and time picker that may be empty; it opens a DateTimeDropDown.
    /// </summary>
    public class NullableDatePicker : CustomPickerBase
    {
        private DateTime? _value;

        public NullableDatePicker()
        {
            DropdownContentType = typeof(DateTimeDropDown);
        }

        /// <summary>
        /// The value, or null when the picker is empty.
        /// </summary>
        public DateTime? Value
        {
            get => _value;
            set
            {
                _value = value;
                Text = value.HasValue ? value.Value.ToString("g") : string.Empty;
                Invalidate();
            }
        }

        /// <summary>
        /// The value, or today when empty; setting it fills the picker.
        /// </summary>
        public DateTime DateTime
        {
            get => _value ?? DateTime.Today;
            set => Value = value;
        }

        protected override void InitDropDownContent(Control content)
        {
            var dropDown = (DateTimeDropDown)content;
            dropDown.Changed += sender =>
            {
                DateTime = dropDown.Value;
                RaiseChanged();
                ClosePopup();
            };
            dropDown.ClearClicked += sender =>
            {
                Value = null;
                RaiseChanged();
                ClosePopup();
            };
        }

        protected override void OnBeforeDropDown(Control content) => ((DateTimeDropDown)content).Value = DateTime;
    }
}
