/*
 * Wires the Mimerex API to the import tool. ConfigureMimerexAPI installs three providers into
 * ProviderSetting: one gives a fixed person id and application name, one gives the caller's open
 * connection and transaction, and one gives a Hangfire background job client. The connection
 * string is kept in a static field that all three nested providers read. ConfigureMimerexAPI must
 * therefore run before any provider is asked for a database name, a fresh connection or a job
 * client. InitLibrary and DisposeLibrary only forward to LibraryLifecycle.
 */
using Hangfire;
using System.Data.SqlClient;
using System;
using System.Data;

namespace ImportUtil
{
    using Mimerex.API.Context;
    using Mimerex.API.Setting;
    using Mimerex.API.Setting.Hangfire.MimerexBackgroundJob;

    public static class APIConfig
    {
        /// <summary>
        /// Shared by every nested provider. It holds the value from the last ConfigureMimerexAPI
        /// call and is null before the first call.
        /// </summary>
        static string connectionString;

        public static void ConfigureMimerexAPI(int personId, IDbConnection conn, IDbTransaction trans, string connString)
        {
            connectionString = connString;
            ProviderSetting.ApplicationContextProvider = new ApplicationContextProvider(personId);
            ProviderSetting.ConnectionProvider = new ImportUtilConnectionProvider(conn, trans);
            ProviderSetting.BackgroundJobClientProvider = new BackgroundJobClientProvider();
        }
        public static void InitLibrary() => LibraryLifecycle.Init();

        public static void DisposeLibrary() => LibraryLifecycle.DisposeLibrary();



        class ApplicationContextProvider : IApplicationContextProvider
        {
            int personId;
            public ApplicationContextProvider(int personId)
            {
                this.personId = personId;
            }

            public string GetApplicationName() => "ImportUtil";

            public int GetCurrentPersonId() => personId;

            /// <summary>
            /// Parses the stored connection string and returns its Initial Catalog. For example,
            /// "Data Source=srv;Initial Catalog=inv" gives "inv". A string the builder rejects
            /// yields an empty name instead of an exception.
            /// </summary>
            public string GetDatabaseName()
            {
                try
                {
                    var result = new SqlConnectionStringBuilder(connectionString);
                    return result.InitialCatalog;
                }
                catch
                {
                    return string.Empty;
                }
            }

            public string GetOrganization() => "";

            public string GetUserComputerName() => "";

            public string GetUserIPAddress() => "";
            public string GetConnectionString() => "";
        }

        class ImportUtilConnectionProvider : IDbConnectionProvider
        {
            IDbConnection Connection = null;
            IDbTransaction Transaction = null;


            public ImportUtilConnectionProvider(IDbConnection connection, IDbTransaction transaction)
            {
                Connection = connection;
                Transaction = transaction;
            }

            /// <summary>
            /// Returns the connection given at configuration time. Only when that was null does it
            /// build a new, unopened SqlConnection from the stored string.
            /// </summary>
            public IDbConnection GetDbConnection()
            {
                if (Connection != null)
                {
                    return Connection;
                }
                else
                {
                    return new SqlConnection(connectionString);
                }
            }

            /// <summary>
            /// Returns the configured transaction as is, so Main's null argument makes this null.
            /// </summary>
            public IDbTransaction GetDbTransaction()
            {
                if (Transaction != null)
                {
                    return Transaction;
                }
                return null;
            }

            /// <summary>
            /// Commit callbacks are accepted and ignored, so registered actions never run.
            /// </summary>
            public void RegisterAfterCommitAction(Action commitAction)
            {
                // nothing to do
            }

            /// <summary>
            /// Closes whatever connection it is given, including the shared one returned by
            /// GetDbConnection.
            /// </summary>
            public void ReleaseConnection(IDbConnection connection)
            {
                connection.Close();
            }

            public void TransactionCreated(IDbTransaction transaction)
            {
                // nothing to do
            }

            public void TransactionEnded()
            {
                // nothing to do
            }
        }

        class BackgroundJobClientProvider : IBackgroundJobClientProvider
        {
            /// <summary>
            /// Each call of the returned delegate asks the factory for a client builder bound to
            /// the stored string and invokes it. The string is therefore read when the delegate
            /// runs, not when GetProvider is called.
            /// </summary>
            public Func<Hangfire.IBackgroundJobClient> GetProvider()
                => () => MimerexBackgroundJobClientFactory.Invoke(connectionString).Invoke();
        }
    }
}
