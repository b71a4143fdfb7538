using System;
using System.Data;
using Microsoft.Data.SqlClient;
using Mimerex.API.Setting;

namespace Mimerex.API.Context
{
    /// <summary>Runs the library's database work on the connection and transaction of the application's provider.</summary>
    internal static class ProvidedConnection
    {
        public static T Use<T>(Func<SqlConnection, SqlTransaction, T> work)
        {
            var provider = ProviderSetting.ConnectionProvider;
            var conn = (SqlConnection)provider.GetDbConnection();
            try
            {
                if (conn.State != ConnectionState.Open) conn.Open();
                return work(conn, (SqlTransaction)provider.GetDbTransaction());
            }
            finally
            {
                provider.ReleaseConnection(conn);
            }
        }
    }
}
