/*
 * Extension helpers that read unit values from data rows. Each checks that the column exists, then
 * converts the cell through Distance.FromObject or Pressure.FromObject with the given default.
 */
using System;
using System.Data;
using System.Drawing.Drawing2D;
using System.Linq;
using System.Reactive.Linq;
using System.Windows.Forms;
using SYTAREX.Services;

namespace SYTAREX.UI.UnitBasedEntry
{
    public static class Extenders
    {
        public static Distance GetDistance(this DataRow dr, string columnName, decimal defaultValue = 0)
        {
            if (dr.Table.Columns.Contains(columnName))
                return Distance.FromObject(dr[columnName], defaultValue);
            else return new Distance(defaultValue);
        }
		public static Pressure ToPressure(object Value,decimal Default=0m)
        {
			return Pressure.FromObject(Value, Default);
		}
        public static Pressure GetPressure(this DataRow dr,string ColumnName,PressureUnit Unit,decimal Default=0m)
        {
			if (dr.Table.Columns.Contains(ColumnName))
				return ToPressure(dr[ColumnName],Default);
			// A missing column yields Default cast to Pressure instead of throwing.
			return (Pressure)Default;
		}
		public static Pressure GetPressure(this DataRowView dr, string ColumnName, PressureUnit Unit, decimal Default = 0m)
		{
			// The DataRowView overload checks the columns of the underlying row's table.
			if (dr.Row.Table.Columns.Contains(ColumnName))
				return ToPressure(dr[ColumnName], Default);
			return (Pressure)Default;
		}
	}
}
