using System.Data;
using Microsoft.Data.SqlClient;
using Mimerex.API.Setting;

namespace Mimerex.API.Common
{
    /// <summary>
    /// Settings kept in the database (table tProperty).
    /// </summary>
    public static partial class DbProperty
    {
        /// <summary>
        /// The column separator of imported CSV files (AM.ImportCSV.ColumnSeparator), "," when not set.
        /// </summary>
        public static string ImportCSVColumnSeparator
        {
            get
            {
                var provider = ProviderSetting.ConnectionProvider;
                var con = (SqlConnection)provider.GetDbConnection();
                if (con.State != ConnectionState.Open) con.Open();
                try
                {
                    using (var cmd = new SqlCommand("select sPropertyValue from tProperty where sProperty = @name", con, (SqlTransaction)provider.GetDbTransaction()))
                    {
                        cmd.Parameters.Add("name", SqlDbType.NVarChar, 255).Value = "AM.ImportCSV.ColumnSeparator";
                        return cmd.ExecuteScalar() as string ?? ",";
                    }
                }
                finally
                {
                    provider.ReleaseConnection(con);
                }
            }
        }
    }
}
