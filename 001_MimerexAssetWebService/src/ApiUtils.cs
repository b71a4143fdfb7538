using System;
using System.Data;
using System.Web;
using Microsoft.Data.SqlClient;
using Mimerex.API.Context;
using Mimerex.API.Setting;
using Mimerex.Global.Connection;

namespace Mimerex.AssetWebService
{
    /// <summary>
    /// Joins the Mimerex API library to the web service. InitAPI gives the library providers that read
    /// the context of the current request, which SetApiContext sets: the open connection the library
    /// works on (without one it opens its own from the connection string) and the person it acts for.
    /// </summary>
    public static class ApiUtils
    {
        private class RequestContextProvider : IApplicationContextProvider, IDbConnectionProvider
        {
            private static SqlConnection RequestConnection => HttpContext.Current?.Items["ApiConnection"] as SqlConnection;

            public string GetApplicationName() => "AssetWebService";

            public int GetCurrentPersonId() => HttpContext.Current?.Items["ApiPersonId"] as int? ?? 0;

            public string GetDatabaseName() => RequestConnection?.Database ?? "";

            public string GetOrganization() => Multitenant.CurrentOrganizationName ?? "";

            public string GetUserComputerName() => HttpContext.Current?.Request.UserHostName;

            public string GetUserIPAddress() => HttpContext.Current?.Request.UserHostAddress;

            public string GetConnectionString() => ConnectionStringHelper.ConnectionString;

            public IDbConnection GetDbConnection() => RequestConnection ?? new SqlConnection(ConnectionStringHelper.ConnectionString);

            /// <summary>The library's commands run without a transaction, so an action after commit runs at once.</summary>
            public IDbTransaction GetDbTransaction() => null;

            public void RegisterAfterCommitAction(Action commitAction) => commitAction();

            public void ReleaseConnection(IDbConnection connection)
            {
                if (connection != RequestConnection) connection.Close();
            }

            public void TransactionCreated(IDbTransaction transaction) { }

            public void TransactionEnded() { }
        }

        public static void InitAPI()
        {
            LibraryLifecycle.Init();
            var provider = new RequestContextProvider();
            ProviderSetting.ApplicationContextProvider = provider;
            ProviderSetting.ConnectionProvider = provider;
        }

        public static void DisposeAPI() => LibraryLifecycle.DisposeLibrary();

        /// <summary>Without arguments the library opens its own connections and acts for nobody.</summary>
        public static void SetApiContext(SqlConnection conn = null, int personId = 0)
        {
            HttpContext.Current.Items["ApiConnection"] = conn;
            HttpContext.Current.Items["ApiPersonId"] = personId;
        }
    }
}
