using System.Data;
using Microsoft.Data.SqlClient;
using Mimerex.API.Context;

namespace Mimerex.API.Common
{
    /// <summary>
    /// Settings kept in the database (table tProperty).
    /// </summary>
    public static class DbProperty
    {
        /// <summary>
        /// The column separator of imported CSV files (AM.ImportCSV.ColumnSeparator), "," when not set.
        /// </summary>
        public static string ImportCSVColumnSeparator => ProvidedConnection.Use((con, tr) =>
        {
            using (var cmd = new SqlCommand("select sPropertyValue from tProperty where sProperty = @name", con, tr))
            {
                cmd.Parameters.Add("name", SqlDbType.NVarChar, 255).Value = "AM.ImportCSV.ColumnSeparator";
                return cmd.ExecuteScalar() as string ?? ",";
            }
        });
    }
}
