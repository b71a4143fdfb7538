/*
 * A fixed-size drop-down date picker built from a row of five years, two rows of six months and a
 * MonthView calendar that holds the actual value. Picking a year or month rebuilds a date and
 * writes it to the calendar through Value. When the calendar raises Changed or DateChanged,
 * UpdateLists resyncs the rows and the event is passed on. The Today button raises Changed and the
 * clear button raises ClearClicked.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

using SYTAREX.UI.Lists;
using SYTAREX.UI.Buttons;
using SYTAREX.UI.Misc.NullableCalendar;
using SYTAREX.Services;
using SYTAREX.UI.Containers;

namespace SYTAREX.UI.Misc.NullableCalendar
{
    public partial class MonthViewDropDown : System.Windows.Forms.UserControl
    {
        public MonthViewDropDown()
        {
            InitializeComponent();
            // Equal minimum, maximum and current size lock the control at 239 by 257.
            this.MaximumSize = this.MinimumSize = this.Size = new Size(239, 257);

            // Month items must exist before UpdateLists selects a month key in them.
            InitMonthList();
            UpdateLists();
        }
        public event SimpleEventHandler Changed;

        public event SimpleEventHandler ClearClicked;

        public event SimpleEventHandler DateChanged;

        public bool ShowClear { set { this._showClear = value; cmdClear.Visible = value; } get { return this._showClear; } }

        /// <summary>
        /// Kept apart from cmdClear.Visible so that UpdateLists can reapply it on every refresh.
        /// </summary>
        private bool _showClear = true;

        public DateTime Value
        {
            set
            {
                month.Value = value;
            }
            get
            {
                return month.Value;
            }
        }
        private void cmdClear_Click(object sender, EventArgs e)
        {
            if (ClearClicked != null)
                ClearClicked(this);
        }
        private void cmdToday_Click(object sender, EventArgs e)
        {
            Value = DateTime.Today;

            if (Changed != null)
                Changed(this);
        }
        private void InitYearList()
        {
            listYears.Clear();

            // Rebuilt on each refresh so the row stays centred on the current year, e.g. 2018
            // gives 2016 to 2020.
            for (int i = this.month.Value.Year - 2; i <= this.month.Value.Year + 2; i++)
                listYears.AddItem(i.ToString(), null);

            listYears.LayoutItems();

            listYears.SelectedKey = month.Value.Year.ToString();
        }
        private void listYears_Changed(object Sender)
        { 
            int year = SafeDataCaster.ToInt((Sender as RowList).SelectedKey, 0);
            // The day is clamped to the target month's length, so 29 Feb 2016 moved to 2017
            // becomes 28 Feb 2017.
            DateTime dt = new DateTime(year, this.Value.Month, 1);
            int day = this.Value.Day;
            if (day > DateTime.DaysInMonth(dt.Year, dt.Month)) 
                day = DateTime.DaysInMonth(dt.Year, dt.Month);

            this.Value = new DateTime(dt.Year, dt.Month, day);
        }
        private void month_Changed(object Sender)
        {
            UpdateLists();

            if (Changed != null)
                Changed(this);
        }
        private void month_DateChanged(object Sender)
        {
            UpdateLists();

            if (DateChanged != null)
                DateChanged(this);
        }
        /// <summary>
        /// Shared by both month rows, whose keys "1" to "12" are month numbers.
        /// </summary>
        private void MonthChanged(object Sender)
        {
            int month = SafeDataCaster.ToInt((Sender as RowList).SelectedKey, 0);
            DateTime dt = new DateTime(this.Value.Year, month, 1);
            int day = this.Value.Day;
            // Same clamp as for years: 31 Mar moved to Apr becomes 30 Apr.
            if (day > DateTime.DaysInMonth(dt.Year, dt.Month))
                day = DateTime.DaysInMonth(dt.Year, dt.Month);

            this.Value = new DateTime(dt.Year, dt.Month, day);
        }
        private void UpdateLists()
        {
            cmdClear.Visible = _showClear;

            InitYearList();

            // Both rows get the key because a month appears in only one of them.
            listMonths1.SelectedKey = month.Value.Month.ToString();
            listMonths2.SelectedKey = month.Value.Month.ToString();
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            this.Width = 237;

        }

        public void InitMonthList()
        {
            listMonths1.AddItem("1", "Jan", null);
            listMonths1.AddItem("2", "Feb", null);
            listMonths1.AddItem("3", "Mar", null);
            listMonths1.AddItem("4", "Apr", null);
            listMonths1.AddItem("5", "May", null);
            listMonths1.AddItem("6", "Jun", null);
            listMonths1.LayoutItems();

            listMonths2.AddItem("7", "Jul", null);
            listMonths2.AddItem("8", "Aug", null);
            listMonths2.AddItem("9", "Sep", null);
            listMonths2.AddItem("10", "Oct", null);
            listMonths2.AddItem("11", "Nov", null);
            listMonths2.AddItem("12", "Dec", null);
            listMonths2.LayoutItems();
        }
    }
}
