using System;
using System.Data;
using Microsoft.Data.SqlClient;

namespace Mimerex.Global
{
    /// <summary>Database helpers of the Mimerex programs.</summary>
    public static class Db
    {
        /// <summary>Throws when the database is not of the version this program is made for (GarteMex).</summary>
        public static void CheckDbVersion(SqlConnection conn)
        {
            if (!GarteMex.CheckDbVersion(conn, out string errMsg))
                throw new Exception(errMsg);
        }

        public static object DBNullToNull(object value) => value == DBNull.Value ? null : value;

        /// <summary>The setting's number in tProperty as a bool (not 0 is true); null when the setting or its number is missing.</summary>
        public static bool? GetBoolPropertyValue(string propertyName, SqlConnection conn, SqlTransaction tr)
        {
            using (var cmd = new SqlCommand("select iPropertyValue from tProperty where sProperty = @name", conn, tr))
            {
                cmd.Parameters.Add("@name", SqlDbType.NVarChar, 255).Value = propertyName;
                var value = DBNullToNull(cmd.ExecuteScalar());
                return value == null ? (bool?)null : Convert.ToInt32(value) != 0;
            }
        }
    }
}
