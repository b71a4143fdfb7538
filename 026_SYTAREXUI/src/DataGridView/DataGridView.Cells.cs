/*
 * Supplies grid pieces for editing lengths and dates, and a grid that can move rows. A
 * DataGridViewLengthColumn holds the display unit. Its DataGridViewLengthCell stores values as
 * strings, reads them as millimetres, paints them in the column's unit and passes them to a
 * DataGridViewLengthEditingControl while editing. That control marks the cell dirty on each change
 * and raises UnitChanged, which the cell uses to set the column unit and repaint the grid.
 * CalendarEditingControl puts a nullable date picker in a cell, and DataGridViewDoubleBuffered
 * moves rows by swapping cell values.
 */
using SYTAREX.Services;
using SYTAREX.UI.Extensions;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace SYTAREX.UI.DataGridView
{
    public class DataGridViewLengthColumn : DataGridViewColumn
    {
        /// <summary>
        /// The default unit follows GlobalUnits.System: inches for imperial, millimetres for any
        /// other system.
        /// </summary>
        public DataGridViewLengthColumn() : base(new DataGridViewLengthCell())
        {
            if (GlobalUnits.System == UnitsSystems.Imperial)
                this.Unit = DistanceUnit.IN;
            else
                this.Unit = DistanceUnit.mm;
        }

        /// <summary>
        /// The base clone does not carry custom properties, so Unit is copied by hand; without
        /// this, copies of the column would fall back to the constructor's default unit.
        /// </summary>
        public override object Clone()
        {
            DataGridViewLengthColumn col = base.Clone() as DataGridViewLengthColumn;
            if (col != null)
            {
                col.Unit = this.Unit;
            }
            return col;
        }

        [Category("Data"), Description("Specifies the unit.")]
        public DistanceUnit Unit { get; set; }

        public override DataGridViewCell CellTemplate
        {
            get
            {
                return base.CellTemplate;
            }
            set
            {
                // A null template is accepted; any other value throws InvalidCastException unless
                // DataGridViewLengthCell is assignable to the value's runtime type.
                if (value != null &&
                    !value.GetType().IsAssignableFrom(typeof(DataGridViewLengthCell)))
                {
                    throw new InvalidCastException("Must be a DataGridViewLengthCell");
                }
                base.CellTemplate = value;
            }
        }
    }

    /// <summary>
    /// Hosts a nullable date picker as a cell editor by keeping the state that
    /// IDataGridViewEditingControl asks for.
    /// </summary>
    class CalendarEditingControl : Misc.NullableDateTimePicker, IDataGridViewEditingControl
    {
        System.Windows.Forms.DataGridView dataGridView;
        private int rowIndex;
        /// <summary>
        /// Set on every value change and reported through EditingControlValueChanged; the grid
        /// clears it through that property's setter.
        /// </summary>
        private bool valueChanged = false;

        public CalendarEditingControl()
        {

        }

        /// <summary>
        /// This relies on the grid having set EditingControlDataGridView before the value changes.
        /// Marking the cell dirty is what makes the grid commit the new value when editing ends.
        /// </summary>
        protected override void OnValueChanged(EventArgs eventargs)
        {
           // Notify the DataGridView that the contents of the cell
            // have changed.
            valueChanged = true;
            this.EditingControlDataGridView.NotifyCurrentCellDirty(true);
            base.OnValueChanged(eventargs);
        }

        #region IDataGridViewEditingControl
        public void ApplyCellStyleToEditingControl(DataGridViewCellStyle dataGridViewCellStyle)
        {
            this.Font = dataGridViewCellStyle.Font;
        }

        /// <summary>
        /// Masking with KeyCode drops the modifiers, so Shift+Left is kept as well. Any other key,
        /// such as Tab or Enter, returns false and is left to the grid.
        /// </summary>
        public bool EditingControlWantsInputKey(Keys key, bool dataGridViewWantsInputKey)
        {
            // Let the DateTimePicker handle the keys listed.
            switch (key & Keys.KeyCode)
            {
                case Keys.Left:
                case Keys.Up:
                case Keys.Down:
                case Keys.Right:
                case Keys.Home:
                case Keys.End:
                case Keys.PageDown:
                case Keys.PageUp:
                    return true;
                default:
                    return false;
            }
        }

        public object GetEditingControlFormattedValue(DataGridViewDataErrorContexts context)
        {
            return EditingControlFormattedValue;
        }

        public void PrepareEditingControlForEdit(bool selectAll)
        {
            // No preparation needed.
        }

        public System.Windows.Forms.DataGridView EditingControlDataGridView
        {
            get { return dataGridView; }
            set { dataGridView = value; }
        }

        /// <summary>
        /// The getter gives a short date through the Date conversion, or an empty string when Value
        /// is not a DateTime (for example null). The setter handles only strings, and
        /// DateTime.Parse throws on text it cannot read.
        /// </summary>
        public object EditingControlFormattedValue
        {
            get
            {
                if (this.Value is DateTime)
                    return ((Date)(DateTime)this.Value).ToShortDateString();
                return string.Empty;
            }
            set
            {
                if (value is string)
                {
                    this.Value = DateTime.Parse((string)value);
                }
            }
        }

        public int EditingControlRowIndex
        {
            get { return rowIndex; }
            set { rowIndex = value; }
        }

        public bool EditingControlValueChanged
        {
            get { return valueChanged; }
            set { valueChanged = value; }
        }

        public Cursor EditingPanelCursor
        {
            get { return base.Cursor; }
        }

        public bool RepositionEditingControlOnValueChange
        {
            get { return false; }
        }
        #endregion
    }

    public class DataGridViewDoubleBuffered : System.Windows.Forms.DataGridView
    {
        public DataGridViewDoubleBuffered()
        {
            this.DoubleBuffered = true;
        }

        /// <summary>
        /// After the values are swapped, the current cell moves up one row in the same column, so
        /// the selection stays with the moved data.
        /// </summary>
        public void MoveSelectedRowUp()
        {
            if (this.CurrentCell.RowIndex == 0) return;

            var cell = this.CurrentCell;
            this.MoveRow(this.CurrentRow.Index, MoveRowDirection.Up);
            this.CurrentCell = this.Rows[cell.RowIndex - 1].Cells[cell.ColumnIndex];
        }

        public void MoveSelectedRowDown()
        {
            // Rows in the last three places cannot move down. With 10 rows, Count - 3 = 7, so rows
            // 7, 8 and 9 return at once.
            if (this.CurrentCell.RowIndex >= this.Rows.Count - 3)
                return;

            var cell = this.CurrentCell;
            this.MoveRow(this.CurrentRow.Index, MoveRowDirection.Down);
            this.CurrentCell = this.Rows[cell.RowIndex + 1].Cells[cell.ColumnIndex];
        }

        /// <summary>
        /// Moves a row by exchanging each column's value with its neighbour, wrapped in
        /// BeginEdit/EndEdit. The row objects keep their places. The downward check looks at the
        /// current cell's row, not at rowid.
        /// </summary>
        public void MoveRow(int rowid, MoveRowDirection direction)
        {
            this.BeginEdit(true);
            if (direction == MoveRowDirection.Up)
            {
                if (rowid == 0) return;
                for (int i = 0; i < this.Columns.Count; i++)
                {
                    // Uses a temporary value, so each cell pair is swapped without losing either
                    // value.
                    var val = this.Rows[rowid - 1].Cells[i].Value;
                    this.Rows[rowid - 1].Cells[i].Value = this.Rows[rowid].Cells[i].Value;
                    this.Rows[rowid].Cells[i].Value = val;
                }
            }
            else
            {
                if (this.CurrentCell.RowIndex >= this.Rows.Count - 3)
                    return;
                for (int i = 0; i < this.Columns.Count; i++)
                {
                    var val = this.Rows[rowid].Cells[i].Value;
                    this.Rows[rowid].Cells[i].Value = this.Rows[rowid + 1].Cells[i].Value;
                    this.Rows[rowid + 1].Cells[i].Value = val;
                }
            }
            this.EndEdit();
        }
    }

    public class DataGridViewLengthCell : DataGridViewTextBoxCell
    {
        /// <summary>
        /// Only set while the cell is being edited: InitializeEditingControl assigns it and
        /// DetachEditingControl clears it.
        /// </summary>
        DataGridViewLengthEditingControl gridViewEditingControl;
        public DataGridViewLengthCell()
        {

        }

        /// <summary>
        /// Commits the edit first, then asks the control, if still attached, to update its value.
        /// </summary>
        protected override void OnLeave(int rowIndex, bool throughMouseClick)
        {
            base.OnLeave(rowIndex, throughMouseClick);
            this.DataGridView.EndEdit();
            gridViewEditingControl?.UpdateValue();
        }

        /// <summary>
        /// Draws the stored text as a Distance read in millimetres and converted to the column's
        /// unit. A null value stays NaN. The background and border are painted first; the text is
        /// drawn only when the owning column is a DataGridViewLengthColumn.
        /// </summary>
        protected override void Paint(Graphics g, Rectangle clipBounds, Rectangle cellBounds, int rowIndex,
            DataGridViewElementStates cellState, object value, object formattedValue, string errorText,
            DataGridViewCellStyle cellStyle, DataGridViewAdvancedBorderStyle advancedBorderStyle,
            DataGridViewPaintParts paintParts)
        {
            Distance cellValue = Distance.AsNaN();
            if (value != null)
            {
                Distance.TryParse(value.ToString(), DistanceUnit.mm, out cellValue);
            }
            
            RectangleF rect = new RectangleF(cellBounds.Location, cellBounds.Size);

            using (SolidBrush backBrush = new SolidBrush(cellStyle.BackColor))
                g.FillRectangle(backBrush, cellBounds);
            base.PaintBorder(g, clipBounds, cellBounds, cellStyle, advancedBorderStyle);
            using (StringFormat fmt = new StringFormat())
            {
                fmt.SetAlignment(cellStyle.Alignment);
                // This overrides the alignment from cellStyle that was set just above.
                fmt.Alignment = StringAlignment.Far;
                if (Column != null)
                {
                    using (SolidBrush foreBrush = new SolidBrush(cellStyle.ForeColor))
                        g.DrawString(cellValue.ToString(Column.Unit, 15) + " ", cellStyle.Font, foreBrush, rect, fmt);
                }
                //Paint string with right alignment to accomodate unit string.
            }
        }

        /// <summary>
        /// Null when the cell's column is not a DataGridViewLengthColumn, which paint checks and
        /// the editing paths assume is not so.
        /// </summary>
        private DataGridViewLengthColumn Column
        {
            get
            {
                return this.DataGridView.Columns[ColumnIndex] as DataGridViewLengthColumn;
            }
        }
        /// <summary>
        /// While an editing control is attached, the incoming value is ignored and the control's
        /// Distance is stored as text. Otherwise the value is stored through ToString, and null
        /// stays null.
        /// </summary>
        protected override bool SetValue(int rowIndex, object value)
        {
            if(gridViewEditingControl != null)
            {
                value = gridViewEditingControl.Value.ToString();
            }
            return base.SetValue(rowIndex, value?.ToString());
        }

        /// <summary>
        /// Unsubscribing stops a detached control from changing this cell's column unit.
        /// </summary>
        public override void DetachEditingControl()
        {
            if (gridViewEditingControl != null)
            {
                gridViewEditingControl.UnitChanged -= GridViewEditingControlUnitChanged;
                gridViewEditingControl = null;
            }
            base.DetachEditingControl();
        }

        /// <summary>
        /// The order matters: the base sets up the control first, then the handler is removed and
        /// added again so a reused control never holds it twice. The unit is set before the value.
        /// Shared rows (negative index) get only the unit, and a null value falls back to
        /// DefaultNewRowValue read as millimetres.
        /// </summary>
        public override void InitializeEditingControl(int rowIndex, object initialFormattedValue, DataGridViewCellStyle dataGridViewCellStyle)
        {
            base.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle);
            gridViewEditingControl = this.DataGridView.EditingControl as DataGridViewLengthEditingControl;
            gridViewEditingControl.UnitChanged -= GridViewEditingControlUnitChanged;
            gridViewEditingControl.UnitChanged += GridViewEditingControlUnitChanged;
            gridViewEditingControl.Unit = this.Column.Unit;
            if (this.RowIndex < 0)
                return;

            Distance val;
            if(this.Value == null)
            {
                Distance.TryParse(this.DefaultNewRowValue.ToString(), DistanceUnit.mm, out val);
                gridViewEditingControl.Value = val;
                return;
            }
            else
            {
                Distance.TryParse(this.Value.ToString(), DistanceUnit.mm, out val);
                gridViewEditingControl.Value = val;
            }
        }

        /// <summary>
        /// Acts only when this cell's column is the current cell's column, compared by Name. It
        /// then sets that column's unit and refreshes the grid, so every cell in the column
        /// repaints in the new unit.
        /// </summary>
        private void GridViewEditingControlUnitChanged(object sender, int unit)
        {
            if (this.DataGridView == null)
                return;

            if(this.Column.Name == this.DataGridView.Columns[this.DataGridView.CurrentCell.ColumnIndex].Name)
            {
                this.Column.Unit = (DistanceUnit)unit;
                this.DataGridView.Refresh();
            }
        }

        /// <summary>
        /// New rows start with this text, which InitializeEditingControl also parses when a cell
        /// has no value.
        /// </summary>
        public override object DefaultNewRowValue => "NA";

        public override Type EditType => typeof(DataGridViewLengthEditingControl);

        /// <summary>
        /// Values are kept as text and read as millimetres whenever they are painted or edited.
        /// </summary>
        public override Type ValueType => typeof(string);

    }
    /// <summary>
    /// Puts a UnitLengthBox in a cell as its editor, keeping the grid state that
    /// IDataGridViewEditingControl needs.
    /// </summary>
    class DataGridViewLengthEditingControl : UnitLengthBox, IDataGridViewEditingControl
    {
        System.Windows.Forms.DataGridView dataGridView;
        private int rowIndex;
        private bool valueChanged = false;


        public DataGridViewLengthEditingControl()
        {
            this.Padding = new Padding(0,0, 30, 0);
        }

        /// <summary>
        /// Like the calendar control, this needs EditingControlDataGridView to be set and marks the
        /// cell dirty so the change is committed.
        /// </summary>
        protected override void OnValueChanged()
        {
            // Notify the DataGridView that the contents of the cell
            // have changed.
            valueChanged = true;
            this.EditingControlDataGridView.NotifyCurrentCellDirty(true);
            base.OnValueChanged();
        }

        #region IDataGridViewEditingControl
        public void ApplyCellStyleToEditingControl(DataGridViewCellStyle dataGridViewCellStyle)
        {
            this.Font = dataGridViewCellStyle.Font;
        }

        /// <summary>
        /// Returns false for every key, so the grid handles all keys, arrows included.
        /// </summary>
        public bool EditingControlWantsInputKey(Keys key, bool dataGridViewWantsInputKey)
        {
            return false;
        }

        public object GetEditingControlFormattedValue(DataGridViewDataErrorContexts context)
        {
            return EditingControlFormattedValue;
        }

        /// <summary>
        /// selectAll is ignored; the control always enters its own edit mode.
        /// </summary>
        public void PrepareEditingControlForEdit(bool selectAll)
        {
            this.EnterEditMode();
        }

        public System.Windows.Forms.DataGridView EditingControlDataGridView
        {
            get { return dataGridView; }
            set { dataGridView = value; }
        }

        /// <summary>
        /// The getter returns the control's display text. The setter converts only strings through
        /// SafeDataCaster.ToDecimal and ignores any other type.
        /// </summary>
        public object EditingControlFormattedValue
        {
            get
            {
                return GetDisplayText();
            }
            set
            {
                if (value is string)
                {
                    this.Value = new Distance(SafeDataCaster.ToDecimal(value, 0));
                }
            }
        }

        public int EditingControlRowIndex
        {
            get { return rowIndex; }
            set { rowIndex = value; }
        }

        public bool EditingControlValueChanged
        {
            get { return valueChanged; }
            set { valueChanged = value; }
        }

        public Cursor EditingPanelCursor
        {
            get { return base.Cursor; }
        }

        public bool RepositionEditingControlOnValueChange
        {
            get { return false; }
        }
        #endregion
    }
}
