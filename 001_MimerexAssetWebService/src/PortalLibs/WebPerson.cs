using System;
using System.Data;
using System.DirectoryServices.AccountManagement;
using System.Linq;
using System.Security.Cryptography;
using Microsoft.Data.SqlClient;
using Mimerex.Global;

namespace Mimerex.PortalLibs
{
    /// <summary>
    /// The persons who sign in to the web applications (tPerson), by login name: a domain account
    /// (bPersonADAccount) with the domain's password, any other with the password kept in
    /// sPersonPassword: Base64 of a 16-byte salt followed by the 32-byte PBKDF2 (HMAC-SHA1, 10000
    /// rounds) hash of the password.
    /// </summary>
    public static class WebPerson
    {
        /// <summary>The id of the active person with this login, 0 when there is none; isADAccount tells whether the domain checks the password.</summary>
        public static int AuthorizeUser(SqlConnection conn, SqlTransaction tr, string userName, out bool isADAccount)
        {
            isADAccount = false;
            using (var cmd = new SqlCommand("select iPersonId, bPersonADAccount from tPerson where lower(sPersonLogin) = lower(@login) and dPersonRemoved is null and bPersonAccountDisabled = 0", conn, tr))
            {
                cmd.Parameters.Add("@login", SqlDbType.NVarChar, 255).Value = userName;
                using (var dr = cmd.ExecuteReader())
                {
                    if (!dr.Read()) return 0;
                    isADAccount = (bool)dr["bPersonADAccount"];
                    return (int)dr["iPersonId"];
                }
            }
        }

        public static bool AuthenticateWithAD(int personId, string password, SqlConnection conn, SqlTransaction tr)
        {
            using (var domain = new PrincipalContext(ContextType.Domain))
                return domain.ValidateCredentials((string)GetPersonValue(personId, "sPersonLogin", conn, tr), password);
        }

        public static bool CheckPassword(int personId, string password, SqlConnection conn, SqlTransaction tr)
        {
            if (!(GetPersonValue(personId, "sPersonPassword", conn, tr) is string stored)) return false;
            var saltAndHash = Convert.FromBase64String(stored);
            var hash = new Rfc2898DeriveBytes(password ?? "", saltAndHash.Take(16).ToArray(), 10000).GetBytes(32);
            return hash.SequenceEqual(saltAndHash.Skip(16));
        }

        private static object GetPersonValue(int personId, string column, SqlConnection conn, SqlTransaction tr)
        {
            using (var cmd = new SqlCommand($"select {column} from tPerson where iPersonId = @id", conn, tr))
            {
                cmd.Parameters.Add("@id", SqlDbType.Int).Value = personId;
                return Db.DBNullToNull(cmd.ExecuteScalar());
            }
        }
    }
}
