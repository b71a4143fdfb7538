using System;
using System.Data;

namespace Mimerex.API.Context
{
    /// <summary>
    /// Who and what uses the library: the application, the signed-in person and the database.
    /// </summary>
    public interface IApplicationContextProvider
    {
        string GetApplicationName();
        int GetCurrentPersonId();
        string GetDatabaseName();
        string GetOrganization();
        string GetUserComputerName();
        string GetUserIPAddress();
        string GetConnectionString();
    }

    /// <summary>
    /// The connection (and transaction) the library's commands run on. The library opens a closed
    /// connection it is given and hands it back through ReleaseConnection when done.
    /// </summary>
    public interface IDbConnectionProvider
    {
        IDbConnection GetDbConnection();
        IDbTransaction GetDbTransaction();
        void RegisterAfterCommitAction(Action commitAction);
        void ReleaseConnection(IDbConnection connection);
        void TransactionCreated(IDbTransaction transaction);
        void TransactionEnded();
    }
}
