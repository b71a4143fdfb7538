/*
 * Extension helpers that read the DataRow and UUID behind a grid's selected row, and find columns
 * by their DataPropertyName.
 */
using SYTAREX.Extensions;
using System;
using System.Linq;
using System.Windows.Forms;

namespace SYTAREX.UI.DataGridView
{
    /// <summary>
    /// This extension enables accessing current selected row basic information more easily.
    /// </summary>
    public static class DataGridViewExtensions
    {
        /// <summary>
        /// This function retireves the <seealso cref="System.Data.DataRow"/> at the DataGridView selected row.
        /// </summary>
        /// <param name="grid"></param>
        /// <returns></returns>
        public static System.Data.DataRow SelectedDataRow(this System.Windows.Forms.DataGridView grid)
        {
            // Uses the first entry in SelectedRows. This works whether the grid is bound to a
            // DataTable (DataRowView items) or directly to rows. It returns null when nothing is
            // selected or the bound item is neither type.
            if (grid.SelectedRows.Count > 0)
            {
                System.Windows.Forms.DataGridViewRow row = grid.SelectedRows[0];
                if(row.DataBoundItem is System.Data.DataRow)
                    return (System.Data.DataRow)row.DataBoundItem;
                else if(row.DataBoundItem is System.Data.DataRowView)
                    return (row.DataBoundItem as System.Data.DataRowView).Row;
            }
            return null;
        }

        /// <summary>
        /// This function retrieves the UUID fiedl value for the currently selected row.
        /// </summary>
        /// <param name="grid"></param>
        /// <returns></returns>
        public static string SelectedUUID(this System.Windows.Forms.DataGridView grid)
        {
            // Returns an empty string when nothing is selected, when the bound item is not a
            // DataRow or DataRowView, or when the table has no UUID column.
            if (grid.SelectedRows.Count > 0)
            {
                System.Windows.Forms.DataGridViewRow row = grid.SelectedRows[0];
                if (row.DataBoundItem is System.Data.DataRow)
                {

                    System.Data.DataRow dr = (System.Data.DataRow)row.DataBoundItem;
                    if (dr.Table.Columns.Contains("UUID"))
                        return dr.GetUUID();
                }
                else if (row.DataBoundItem is System.Data.DataRowView)
                {
                    System.Data.DataRow dr = (row.DataBoundItem as System.Data.DataRowView).Row;
                    if (dr.Table.Columns.Contains("UUID"))
                        return dr.GetUUID();
                }

            }
            return string.Empty;
        }

        public static bool ContainsBound(this System.Windows.Forms.DataGridView grid, string dataPropertyName)
        {
            foreach (DataGridViewColumn col in grid.Columns)
            {
                // string.Compare is case-sensitive and culture-aware here, and the first matching
                // column ends the search.
                if (string.Compare(dataPropertyName, col.DataPropertyName) == 0)
                    return true;
            }
            return false;
        }
        /// <summary>
        /// Returns the first column whose DataPropertyName matches exactly, or null when no column
        /// is bound to that name.
        /// </summary>
        public static System.Windows.Forms.DataGridViewColumn GetBoundColumn(this DataGridViewColumnCollection cols, string dataPropertyName)
        {
            foreach (DataGridViewColumn col in cols)
            {
                if (string.Compare(dataPropertyName, col.DataPropertyName) == 0)
                    return col;
            }
            return null;
        }
    }
}
