using System.Collections.Generic;
using System.Data;
using System.Linq;
using Microsoft.Data.SqlClient;
using Mimerex.API.Context;
using Mimerex.API.Setting;

namespace Mimerex.API.Common
{
    /// <summary>
    /// The audit log (table AuditLog): when (UTC), the kind of record, the person the application acts
    /// for and the record's properties, one "name: value" line each.
    /// </summary>
    public static class AuditLog
    {
        public enum MessageType
        {
            LoginSuccessful = 1,
            LoginFailed = 2
        }

        /// <summary>addConnectionInfo adds the address of the user's computer to the properties.</summary>
        public static void LogAuditRecord(MessageType type, IEnumerable<KeyValuePair<string, string>> props, bool addConnectionInfo)
        {
            var context = ProviderSetting.ApplicationContextProvider;
            if (addConnectionInfo)
                props = props.Concat(new[] { new KeyValuePair<string, string>("Client address", context.GetUserIPAddress()) });

            ProvidedConnection.Use((conn, tr) =>
            {
                using (var cmd = new SqlCommand("insert into AuditLog (Created, MessageType, PersonId, Properties) values (getutcdate(), @type, @person, @props)", conn, tr))
                {
                    cmd.Parameters.Add("@type", SqlDbType.Int).Value = (int)type;
                    cmd.Parameters.Add("@person", SqlDbType.Int).Value = context.GetCurrentPersonId();
                    cmd.Parameters.Add("@props", SqlDbType.NVarChar).Value = string.Join("\n", props.Select(p => $"{p.Key}: {p.Value}"));
                    return cmd.ExecuteNonQuery();
                }
            });
        }
    }
}
