/*
 * Builds a drop-down editor for a date and time: a row of five years, two rows of months and a
 * month grid on the left, a time view on the right, and Today and Clear buttons. The month grid
 * holds the selected date and the time view holds the hour and minute. Value combines the two when
 * read, and writing it pushes into both. Every change of the grid's date runs UpdateLists, which
 * rebuilds the year row around the new year and reselects the month. Year and month picks go back
 * through Value with the day clamped, while time edits are written straight into the owning picker
 * set by InitDropDown.
 */
using SYTAREX.Extensions;
using SYTAREX.Services;
using SYTAREX.UI.Buttons;
using SYTAREX.UI.Containers;
using SYTAREX.UI.Lists;
using SYTAREX.UI.Popups;
using SYTAREX.UI.Properties;
using SYTAREX.UI.Toolstrip;
using System;
using System.Drawing;
using System.Windows.Forms;

namespace SYTAREX.UI.Misc.NullableCalendar
{
	public class DateTimeDropDown : UserControl, ICustomPickerDropDown
	{
		/// <summary>
		/// The order matters: InitMonthList and UpdateLists read the controls and the grid's date
		/// that InitializeComponent creates.
		/// </summary>
		public DateTimeDropDown()
		{
			this.InitializeComponent();
			this.InitMonthList();
			this.UpdateLists();
		}

		public event SimpleEventHandler Changed;

		public event SimpleEventHandler ClearClicked;

        /// <summary>
        /// Raised whenever the grid's date is set, including through Value and year or month picks;
        /// Changed is raised only by the Today button and by clicks on a day.
        /// </summary>
        public event SimpleEventHandler DateChanged;

        private bool _showClear = true;
        private CustomPickerBase _picker;
		private PlasticContextMenuStrip _yearMenu;
        internal ToolButton cmdClear;
        internal ToolButton cmdToday;
        private System.ComponentModel.IContainer components;
        private MonthView month;
        private RowList listMonths1;
        private RowList listMonths2;
        private RowList listYears;
        private StackLayoutPanel stackLayout;
        protected internal TimeView timeView;

        public bool ShowClear
		{
			get
			{
				return this._showClear;
			}
			set
			{
				this._showClear = value;
				this.cmdClear.Visible = value;
			}
		}

		public DateTime Value
		{
			get
			{
				// Seconds are always zero; the date comes from the grid and only the hour and
				// minute come from the time view.
				return new DateTime(this.month.Value.Year, this.month.Value.Month, this.month.Value.Day, this.timeView.Hour, this.timeView.Minute, 0);
			}
			set
			{
				// The grid keeps only the date part and raises DateChanged, which refreshes the
				// year and month rows.
				this.month.Value = value;
				this.timeView.Time = value;
			}
		}

		private void _yearMenu_Closed(object sender, ToolStripDropDownClosedEventArgs e)
		{
			// Releases the hold that ShowYearMenu put on the hosting popup so it can close again.
			this.Popup.KeepOpen = false;
			this.Focus();
		}

		private void cmdClear_Click(object sender, EventArgs e)
		{
            if (this.ClearClicked != null)
            {
                this.ClearClicked(this);
            }
        }

        private void cmdToday_Click(object sender, EventArgs e)
        {
            this.Value = DateTime.Now;
            if (this.Changed != null)
            {
                this.Changed(this);
            }
        }

		private void month_Changed(object Sender)
		{
			this.UpdateLists();
			if (this.Changed != null)
			{
				this.Changed(this);
			}
		}

		private void month_DateChanged(object Sender)
		{
			this.UpdateLists();
            if (this.DateChanged != null)
            {
                this.DateChanged(this);
            }
        }

		private void OnYearMenuItemClicked(object sender, EventArgs e)
		{
			// The menu item text is the year; text that does not parse gives 0, which SetYear
			// ignores.
			this.SetYear(((ToolStripItem)sender).Text.ToInt(0));
		}

        public void InitDropDown(CustomPickerBase picker)
        {
            _picker = picker;
        }

        public void InitMonthList()
		{
			this.listMonths1.AddItem("1", "Jan", null);
			this.listMonths1.AddItem("2", "Feb", null);
			this.listMonths1.AddItem("3", "Mar", null);
			this.listMonths1.AddItem("4", "Apr", null);
			this.listMonths1.AddItem("5", "May", null);
			this.listMonths1.AddItem("6", "Jun", null);
			this.listMonths2.AddItem("7", "Jul", null);
			this.listMonths2.AddItem("8", "Aug", null);
			this.listMonths2.AddItem("9", "Sep", null);
			this.listMonths2.AddItem("10", "Oct", null);
			this.listMonths2.AddItem("11", "Nov", null);
			this.listMonths2.AddItem("12", "Dec", null);
		}

		/// <summary>
		/// Example: for 2018 the row shows 2016 to 2020 at 42 pixels each, then a 12-pixel arrow
		/// item with an empty key that opens the wider year menu.
		/// </summary>
		private void InitYearList()
		{
			this.listYears.Clear();
			for (int i = this.month.Value.Year - 2; i <= this.month.Value.Year + 2; i++)
			{
				this.listYears.AddItem(i.ToString(), null).FixedWidth = 42;
			}
			this.listYears.AddItem(string.Empty, Resources.ArrowCombo).FixedWidth = 12;
			this.listYears.LayoutItems();
			this.listYears.SelectedKey = this.month.Value.Year.ToString();
		}

		private void listYears_Changed(object Sender)
		{
			string selectedKey = ((RowList)Sender).SelectedKey;
			// The empty key belongs to the arrow item, so picking it opens the menu instead of
			// changing the year.
			if (selectedKey == string.Empty)
			{
				this.ShowYearMenu();
				return;
			}
			this.SetYear(selectedKey.ToInt(0));
		}

		/// <summary>
		/// Both month rows share this handler. The day is clamped to the new month, so Jan 31 2018
		/// moved to February becomes Feb 28; hour and minute are kept and seconds reset.
		/// </summary>
		private void MonthChanged(object Sender)
		{
			int newMonth = ((RowList)Sender).SelectedKey.ToInt(0);
			DateTime dateTime = new DateTime(this.Value.Year, newMonth, 1);
			int day = this.Value.Day;
			if (day > DateTime.DaysInMonth(dateTime.Year, dateTime.Month))
			{
				day = DateTime.DaysInMonth(dateTime.Year, dateTime.Month);
			}
			this.Value = new DateTime(dateTime.Year, dateTime.Month, day, this.Value.Hour, this.Value.Minute, 0);
		}

		protected override void OnLoad(EventArgs e)
		{
			base.OnLoad(e);
			this.Width = 237;
		}

		private void SetYear(int newYear)
		{
			// Years below 1000 are ignored, which also covers the 0 that ToInt returns for
			// unparsable text.
			if (newYear < 1000)
			{
				return;
			}
			DateTime value = new DateTime(newYear, this.Value.Month, 1);
			int day = this.Value.Day;
			// Example: Feb 29 2020 moved to 2019 clamps to Feb 28.
			if (day > DateTime.DaysInMonth(value.Year, value.Month))
			{
				day = DateTime.DaysInMonth(value.Year, value.Month);
			}
			this.Value = new DateTime(value.Year, value.Month, day, this.Value.Hour, this.Value.Minute, 0);
		}

		private void ShowYearMenu()
		{
			// The menu is created once and its Closed handler attached once; its items are rebuilt
			// on every call for ten years either side of the shown year.
			if (this._yearMenu == null)
			{
				this._yearMenu = new PlasticContextMenuStrip();
                _yearMenu.ShowImageMargin = false;
                this._yearMenu.Closed += new ToolStripDropDownClosedEventHandler(this._yearMenu_Closed);
			}
			this._yearMenu.Items.Clear();
			for (int i = this.month.Value.Year - 10; i <= this.month.Value.Year + 10; i++)
			{
				this._yearMenu.Items.Add(i.ToString(), null, new EventHandler(this.OnYearMenuItemClicked));
			}
			Point position = Cursor.Position;
			// Shifts the menu up by half its height so it opens vertically centred on the cursor.
			position.Y -= this._yearMenu.Height / 2;
			// Keeps the hosting popup open while the menu has focus, and _yearMenu_Closed resets
			// it. Popup is null when the parent is not a Popup, so this path needs the control
			// hosted directly in one.
			this.Popup.KeepOpen = true;
			this._yearMenu.Show(position);
		}

		private void timeView_Changed(object Sender)
		{
			// Requires InitDropDown to have been given a NullableDatePicker. The new hour and
			// minute go straight into the picker's date, keeping its day and zeroing seconds,
			// rather than through Value.
			NullableDatePicker nullableDatePicker =  (NullableDatePicker)_picker;
			DateTime dateTime = nullableDatePicker.DateTime;
			nullableDatePicker.DateTime = new DateTime(dateTime.Year, dateTime.Month, dateTime.Day, this.timeView.Hour, this.timeView.Minute, 0);
			nullableDatePicker.RaiseChanged();
        }

		private void UpdateLists()
		{
			// Both month rows get the same key, though each holds only its own six months.
			this.cmdClear.Visible = this._showClear;
			this.InitYearList();
			this.listMonths1.SelectedKey = this.month.Value.Month.ToString();
			this.listMonths2.SelectedKey = this.month.Value.Month.ToString();
		}

		private Popup Popup
		{
			get
			{
				return this.Parent as Popup;
			}
		}

		/// <summary>
		/// The grid's starting Value is set before its handlers are attached, so it raises no
		/// events here.
		/// </summary>
		private void InitializeComponent()
		{
			this.timeView = new TimeView();
			this.cmdToday = new ToolButton();
			this.cmdClear = new ToolButton();
			this.stackLayout = new StackLayoutPanel();
			this.listYears = new RowList();
			this.listMonths1 = new RowList();
			this.listMonths2 = new RowList();
			this.month = new MonthView();
            stackLayout.SuspendLayout();
			this.SuspendLayout();
			this.timeView.Dock = DockStyle.Right;
			this.timeView.Font = new Font("Tahoma", 9f, FontStyle.Bold, GraphicsUnit.Point, 0);
			this.timeView.Hour = 9;
			this.timeView.HourInterval = 10;
			this.timeView.Location = new Point(245, 0);
			this.timeView.Minute = 33;
			this.timeView.Name = "timeView";
			this.timeView.PM = false;
			this.timeView.ShowAMPM = false;
			this.timeView.Size = new Size(200, 258);
			this.timeView.SnapToInterval = false;
			this.timeView.TabIndex = 8;
			this.timeView.Time = new DateTime(2019, 1, 30, 9, 33, 25, 788);
			this.timeView.Changed += new SimpleEventHandler(this.timeView_Changed);
			this.cmdToday.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
			this.cmdToday.BackgroundStyle = ToolButton.ToolButtonBackground.Invisible;
			this.cmdToday.ButtonStyle = ToolButton.ToolButtonStyle.RowFull;
			this.cmdToday.ButtonType = ToolButton.ToolButtonType.Normal;
			this.cmdToday.Checked = false;
			this.cmdToday.CustomDraw = null;
			this.cmdToday.DialogResult = DialogResult.None;
			this.cmdToday.DropArrowBehaviour = ToolButton.ToolButtonDropStyle.Always;
			this.cmdToday.DropDownControl = null;
			this.cmdToday.DropDownMenu = null;
			this.cmdToday.Font = new Font("Tahoma", 8.25f);
			this.cmdToday.Image = Resources.CalendarMove;
			this.cmdToday.Location = new Point(146, 231);
			this.cmdToday.Margin = new Padding(2);
			this.cmdToday.MaximumSize = new Size(200, 22);
			this.cmdToday.MinimumSize = new Size(24, 22);
			this.cmdToday.Name = "cmdToday";
			this.cmdToday.ShowArrow = false;
			this.cmdToday.ShowDisabledBackground = true;
			this.cmdToday.Size = new Size(88, 22);
			this.cmdToday.TabIndex = 7;
			this.cmdToday.Text = "Go to Today";
			this.cmdToday.TextAlignment = ToolButton.TextAlignments.Left;
			this.cmdToday.Click += new EventHandler(this.cmdToday_Click);
			this.cmdClear.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
			this.cmdClear.BackgroundStyle = ToolButton.ToolButtonBackground.Invisible;
			this.cmdClear.ButtonStyle = ToolButton.ToolButtonStyle.RowFull;
			this.cmdClear.ButtonType = ToolButton.ToolButtonType.Normal;
			this.cmdClear.Checked = false;
			this.cmdClear.CustomDraw = null;
			this.cmdClear.DialogResult = DialogResult.None;
			this.cmdClear.DropArrowBehaviour = ToolButton.ToolButtonDropStyle.Always;
			this.cmdClear.DropDownControl = null;
			this.cmdClear.DropDownMenu = null;
			this.cmdClear.Font = new Font("Tahoma", 8.25f);
			this.cmdClear.Image = Resources.EditDelete;
			this.cmdClear.Location = new Point(23, 231);
			this.cmdClear.Margin = new Padding(2);
			this.cmdClear.MaximumSize = new Size(200, 22);
			this.cmdClear.MinimumSize = new Size(24, 22);
			this.cmdClear.Name = "cmdClear";
			this.cmdClear.ShowArrow = false;
			this.cmdClear.ShowDisabledBackground = true;
			this.cmdClear.Size = new Size(24, 22);
			this.cmdClear.TabIndex = 7;
			this.cmdClear.TextAlignment = ToolButton.TextAlignments.Left;
			this.cmdClear.Click += new EventHandler(this.cmdClear_Click);
			this.stackLayout.Controls.Add(this.listYears);
			this.stackLayout.Controls.Add(this.listMonths1);
			this.stackLayout.Controls.Add(this.listMonths2);
			this.stackLayout.Controls.Add(this.month);
			this.stackLayout.FlowDirection = FlowDirection.TopDown;
			this.stackLayout.Location = new Point(0, 0);
			this.stackLayout.Name = "stackLayout";
			this.stackLayout.Padding = new Padding(3);
			this.stackLayout.Size = new Size(239, 235);
			this.stackLayout.TabIndex = 6;
			this.listYears.Alignment = CaptionAlignments.Center;
			this.listYears.AllowEmptySelection = false;
			this.listYears.ButtonPadding = 1;
			this.listYears.ColorHilight = Color.FromArgb(255, 220, 80);
			this.listYears.ColorNormal = Color.AliceBlue;
			this.listYears.ColorSelected = Color.FromArgb(255, 185, 40);
			this.listYears.FixedWidth = 45;
			this.listYears.Font = new Font("Tahoma", 9f, FontStyle.Regular, GraphicsUnit.Point, 0);
			this.listYears.HideInactiveOptions = false;
			this.listYears.Location = new Point(3, 3);
			this.listYears.Margin = new Padding(0, 0, 0, 5);
			this.listYears.Name = "listYears";
			this.listYears.ReadOnly = false;
			this.listYears.SelectedKey = "";
			this.listYears.ShowBorder = false;
			this.listYears.ShowSelectedFirst = false;
			this.listYears.Size = new Size(233, 23);
			this.listYears.Suffix = "";
			this.listYears.TabIndex = 2;
			this.listYears.Text = "rowList1";
			this.listYears.Changed += new SimpleEventHandler(this.listYears_Changed);
			this.listMonths1.Alignment = CaptionAlignments.Center;
			this.listMonths1.AllowEmptySelection = false;
			this.listMonths1.ButtonPadding = 1;
			this.listMonths1.ColorHilight = Color.FromArgb(255, 220, 80);
			this.listMonths1.ColorNormal = Color.AliceBlue;
			this.listMonths1.ColorSelected = Color.FromArgb(255, 185, 40);
			this.listMonths1.FixedWidth = 37;
			this.listMonths1.Font = new Font("Tahoma", 9f, FontStyle.Regular, GraphicsUnit.Point, 0);
			this.listMonths1.HideInactiveOptions = false;
			this.listMonths1.Location = new Point(3, 29);
			this.listMonths1.Margin = new Padding(0, 0, 0, 1);
			this.listMonths1.Name = "listMonths1";
			this.listMonths1.ReadOnly = false;
			this.listMonths1.SelectedKey = "";
			this.listMonths1.ShowBorder = false;
			this.listMonths1.ShowSelectedFirst = false;
			this.listMonths1.Size = new Size(233, 23);
			this.listMonths1.Suffix = "";
			this.listMonths1.TabIndex = 3;
			this.listMonths1.Text = "rowList1";
			this.listMonths1.Changed += new SimpleEventHandler(this.MonthChanged);
			this.listMonths2.Alignment = CaptionAlignments.Center;
			this.listMonths2.AllowEmptySelection = false;
			this.listMonths2.ButtonPadding = 1;
			this.listMonths2.ColorHilight = Color.FromArgb(255, 220, 80);
			this.listMonths2.ColorNormal = Color.AliceBlue;
			this.listMonths2.ColorSelected = Color.FromArgb(255, 185, 40);
			this.listMonths2.FixedWidth = 37;
			this.listMonths2.Font = new Font("Tahoma", 9f, FontStyle.Regular, GraphicsUnit.Point, 0);
			this.listMonths2.HideInactiveOptions = false;
			this.listMonths2.Location = new Point(3, 55);
			this.listMonths2.Margin = new Padding(0);
			this.listMonths2.Name = "listMonths2";
			this.listMonths2.Padding = new Padding(0, 3, 0, 0);
			this.listMonths2.ReadOnly = false;
			this.listMonths2.SelectedKey = "";
			this.listMonths2.ShowBorder = false;
			this.listMonths2.ShowSelectedFirst = false;
			this.listMonths2.Size = new Size(233, 23);
			this.listMonths2.Suffix = "";
			this.listMonths2.TabIndex = 4;
			this.listMonths2.Text = "rowList1";
			this.listMonths2.Changed += new SimpleEventHandler(this.MonthChanged);
			this.month.Font = new Font("Tahoma", 9f, FontStyle.Regular, GraphicsUnit.Point, 0);
			this.month.Location = new Point(3, 81);
			this.month.Margin = new Padding(0, 6, 0, 0);
			this.month.Name = "month";
			this.month.Padding = new Padding(0, 3, 0, 0);
			this.month.Size = new Size(233, 148);
			this.month.TabIndex = 5;
			this.month.Text = "monthView1";
			this.month.Value = new DateTime(2018, 2, 27, 0, 0, 0, 0);
			this.month.Changed += new SimpleEventHandler(this.month_Changed);
			this.month.DateChanged += new SimpleEventHandler(this.month_DateChanged);
			base.AutoScaleMode = AutoScaleMode.None;
			this.BackColor = Color.White;
			base.Controls.Add(this.cmdToday);
			base.Controls.Add(this.timeView);
			base.Controls.Add(this.cmdClear);
			base.Controls.Add(this.stackLayout);
			base.Name = "DateTimeDropDown";
			base.Size = new Size(445, 258);
            stackLayout.ResumeLayout(false);
            ResumeLayout(false);
		}

        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing && (components != null))
                {
                    components.Dispose();
                }
                // The year menu is created on demand and is not held by components, so it is
                // disposed here.
                if (disposing && (this._yearMenu != null))
                {
                    this._yearMenu.Dispose();
                    this._yearMenu = null;
                }
                base.Dispose(disposing);
            }
            catch
            {
            }
        }
    }
}
