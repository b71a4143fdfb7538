using System.Windows.Forms;
namespace SYTAREX.UI.Misc.NullableCalendar
{
    partial class MonthViewDropDown
    {
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        private SYTAREX.UI.Lists.RowList listMonths1;
        private SYTAREX.UI.Lists.RowList listYears;
        private SYTAREX.UI.Lists.RowList listMonths2;

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing && (components != null))
                {
                    components.Dispose();
                }
                base.Dispose(disposing);
            }
            catch { }
        }

        #region Component Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.cmdToday = new SYTAREX.UI.Buttons.ToolButton();
            this.cmdClear = new SYTAREX.UI.Buttons.ToolButton();
            this.stackLayout = new SYTAREX.UI.Containers.StackLayoutPanel();
            this.listYears = new SYTAREX.UI.Lists.RowList();
            this.listMonths1 = new SYTAREX.UI.Lists.RowList();
            this.listMonths2 = new SYTAREX.UI.Lists.RowList();
            this.month = new SYTAREX.UI.Misc.NullableCalendar.MonthView();
            this.stackLayout.SuspendLayout();
            this.SuspendLayout();
            // 
            // cmdToday
            // 
            this.cmdToday.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.cmdToday.BackgroundStyle = SYTAREX.UI.Buttons.ToolButton.ToolButtonBackground.Invisible;
            this.cmdToday.ButtonStyle = SYTAREX.UI.Buttons.ToolButton.ToolButtonStyle.RowFull;
            this.cmdToday.ButtonType = SYTAREX.UI.Buttons.ToolButton.ToolButtonType.Normal;
            this.cmdToday.Checked = false;
            this.cmdToday.CustomDraw = null;
            this.cmdToday.DialogResult = System.Windows.Forms.DialogResult.None;
            this.cmdToday.DropArrowBehaviour = SYTAREX.UI.Buttons.ToolButton.ToolButtonDropStyle.Always;
            this.cmdToday.DropDownControl = null;
            this.cmdToday.DropDownMenu = null;
            this.cmdToday.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.cmdToday.Image = global::SYTAREX.UI.Properties.Resources.CalendarMove;
            this.cmdToday.Location = new System.Drawing.Point(23, 234);
            this.cmdToday.Margin = new System.Windows.Forms.Padding(2);
            this.cmdToday.MaximumSize = new System.Drawing.Size(200, 22);
            this.cmdToday.MinimumSize = new System.Drawing.Size(24, 22);
            this.cmdToday.Name = "cmdToday";
            this.cmdToday.ShowArrow = false;
            this.cmdToday.ShowDisabledBackground = true;
            this.cmdToday.Size = new System.Drawing.Size(88, 22);
            this.cmdToday.TabIndex = 7;
            this.cmdToday.Text = "Go to Today";
            this.cmdToday.TextAlignment = SYTAREX.UI.Buttons.ToolButton.TextAlignments.Left;
            this.cmdToday.Click += new System.EventHandler(this.cmdToday_Click);
            // 
            // cmdClear
            // 
            this.cmdClear.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.cmdClear.BackgroundStyle = SYTAREX.UI.Buttons.ToolButton.ToolButtonBackground.Invisible;
            this.cmdClear.ButtonStyle = SYTAREX.UI.Buttons.ToolButton.ToolButtonStyle.RowFull;
            this.cmdClear.ButtonType = SYTAREX.UI.Buttons.ToolButton.ToolButtonType.Normal;
            this.cmdClear.Checked = false;
            this.cmdClear.CustomDraw = null;
            this.cmdClear.DialogResult = System.Windows.Forms.DialogResult.None;
            this.cmdClear.DropArrowBehaviour = SYTAREX.UI.Buttons.ToolButton.ToolButtonDropStyle.Always;
            this.cmdClear.DropDownControl = null;
            this.cmdClear.DropDownMenu = null;
            this.cmdClear.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.cmdClear.Image = global::SYTAREX.UI.Properties.Resources.EditDelete;
            this.cmdClear.Location = new System.Drawing.Point(194, 234);
            this.cmdClear.Margin = new System.Windows.Forms.Padding(2);
            this.cmdClear.MaximumSize = new System.Drawing.Size(200, 22);
            this.cmdClear.MinimumSize = new System.Drawing.Size(24, 22);
            this.cmdClear.Name = "cmdClear";
            this.cmdClear.ShowArrow = false;
            this.cmdClear.ShowDisabledBackground = true;
            this.cmdClear.Size = new System.Drawing.Size(24, 22);
            this.cmdClear.TabIndex = 7;
            this.cmdClear.TextAlignment = SYTAREX.UI.Buttons.ToolButton.TextAlignments.Left;
            this.cmdClear.Click += new System.EventHandler(this.cmdClear_Click);
            // 
            // stackLayout
            // 
            this.stackLayout.Controls.Add(this.listYears);
            this.stackLayout.Controls.Add(this.listMonths1);
            this.stackLayout.Controls.Add(this.listMonths2);
            this.stackLayout.Controls.Add(this.month);
            this.stackLayout.Dock = DockStyle.Top;
            this.stackLayout.FlowDirection = System.Windows.Forms.FlowDirection.TopDown;
            this.stackLayout.Location = new System.Drawing.Point(0, 0);
            this.stackLayout.Name = "stackLayout";
            this.stackLayout.Padding = new System.Windows.Forms.Padding(3);
            this.stackLayout.Size = new System.Drawing.Size(221, 235);
            this.stackLayout.TabIndex = 6;
            // 
            // listYears
            // 
            this.listYears.Alignment = CaptionAlignments.Center;
            this.listYears.AllowEmptySelection = false;
            this.listYears.ButtonPadding = 1;
            this.listYears.ColorHilight = System.Drawing.Color.FromArgb(255, 220, 80);
            this.listYears.ColorNormal = System.Drawing.Color.AliceBlue;
            this.listYears.ColorSelected = System.Drawing.Color.FromArgb(255, 185, 40);
            this.listYears.FixedWidth = 45;
            this.listYears.HideInactiveOptions = false;
            this.listYears.Location = new System.Drawing.Point(3, 3);
            this.listYears.Margin = new System.Windows.Forms.Padding(0, 0, 0, 5);
            this.listYears.Name = "listYears";
            this.listYears.SelectedKey = "";
            this.listYears.ShowSelectedFirst = false;
            this.listYears.Size = new System.Drawing.Size(215, 23);
            this.listYears.TabIndex = 2;
            this.listYears.Text = "rowList1";
            this.listYears.Changed += new SimpleEventHandler(this.listYears_Changed);
            // 
            // listMonths1
            // 
            this.listMonths1.Alignment = CaptionAlignments.Center;
            this.listMonths1.AllowEmptySelection = false;
            this.listMonths1.ButtonPadding = 1;
            this.listMonths1.ColorHilight = System.Drawing.Color.FromArgb(255, 220, 80);
            this.listMonths1.ColorNormal = System.Drawing.Color.AliceBlue;
            this.listMonths1.ColorSelected = System.Drawing.Color.FromArgb(255, 185, 40);
            this.listMonths1.FixedWidth = 37;
            this.listMonths1.HideInactiveOptions = false;
            this.listMonths1.Location = new System.Drawing.Point(3, 31);
            this.listMonths1.Margin = new System.Windows.Forms.Padding(0, 0, 0, 1);
            this.listMonths1.Name = "listMonths1";
            this.listMonths1.SelectedKey = "";
            this.listMonths1.ShowSelectedFirst = false;
            this.listMonths1.Size = new System.Drawing.Size(215, 23);
            this.listMonths1.TabIndex = 3;
            this.listMonths1.Text = "rowList1";
            this.listMonths1.Changed += new SimpleEventHandler(this.MonthChanged);
            // 
            // listMonths2
            // 
            this.listMonths2.Alignment = CaptionAlignments.Center;
            this.listMonths2.AllowEmptySelection = false;
            this.listMonths2.ButtonPadding = 1;
            this.listMonths2.ColorHilight = System.Drawing.Color.FromArgb(255, 220, 80);
            this.listMonths2.ColorNormal = System.Drawing.Color.AliceBlue;
            this.listMonths2.ColorSelected = System.Drawing.Color.FromArgb(255, 185, 40);
            this.listMonths2.FixedWidth = 37;
            this.listMonths2.HideInactiveOptions = false;
            this.listMonths2.Location = new System.Drawing.Point(3, 55);
            this.listMonths2.Margin = new System.Windows.Forms.Padding(0);
            this.listMonths2.Name = "listMonths2";
            this.listMonths2.Padding = new System.Windows.Forms.Padding(0, 3, 0, 0);
            this.listMonths2.SelectedKey = "";
            this.listMonths2.ShowSelectedFirst = false;
            this.listMonths2.Size = new System.Drawing.Size(215, 23);
            this.listMonths2.TabIndex = 4;
            this.listMonths2.Text = "rowList1";
            this.listMonths2.Changed += new SimpleEventHandler(this.MonthChanged);
            // 
            // month
            // 
            this.month.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.month.Location = new System.Drawing.Point(3, 84);
            this.month.Margin = new System.Windows.Forms.Padding(0, 6, 0, 0);
            this.month.Name = "month";
            this.month.Padding = new System.Windows.Forms.Padding(0, 3, 0, 0);
            this.month.Size = new System.Drawing.Size(215, 148);
            this.month.TabIndex = 5;
            this.month.Text = "monthView1";
            this.month.Value = new System.DateTime(2018, 2, 27, 0, 0, 0, 0);
            this.month.Changed += new global::SimpleEventHandler(this.month_Changed);
            this.month.DateChanged += new global::SimpleEventHandler(this.month_DateChanged);
            // 
            // MonthViewDropDown
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.BackColor = System.Drawing.Color.White;
            this.Controls.Add(this.cmdToday);
            this.Controls.Add(this.cmdClear);
            this.Controls.Add(this.stackLayout);
            this.Name = "MonthViewDropDown";
            this.Size = new System.Drawing.Size(221, 258);
            this.stackLayout.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        internal SYTAREX.UI.Buttons.ToolButton cmdToday;
        internal SYTAREX.UI.Buttons.ToolButton cmdClear;
        private MonthView month;
        private SYTAREX.UI.Containers.StackLayoutPanel stackLayout;
        #endregion
    }
}
