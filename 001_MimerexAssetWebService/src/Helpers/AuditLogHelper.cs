using System.Collections.Generic;
using Mimerex.API.Common;

namespace Mimerex.AssetWebService.Helpers
{
    /// <summary>Audit records of the console's sign-ins: who tried and how (Forms, Azure Active Directory).</summary>
    public static class AuditLogHelper
    {
        public static void LogSuccessfulLogin(string userName, string kind) => Log(AuditLog.MessageType.LoginSuccessful, userName, kind);

        public static void LogUnsuccessfulLogin(string userName, string kind) => Log(AuditLog.MessageType.LoginFailed, userName, kind);

        private static void Log(AuditLog.MessageType type, string userName, string kind) =>
            AuditLog.LogAuditRecord(type: type, props: new Dictionary<string, string>
            {
                { "User name", userName },
                { "Authentication", kind }
            }, addConnectionInfo: true);
    }
}
