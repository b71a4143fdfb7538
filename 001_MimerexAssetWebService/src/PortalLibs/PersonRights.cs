using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Data;
using Microsoft.Data.SqlClient;
using Mimerex.API.Context;

namespace Mimerex.PortalLibs
{
    /// <summary>
    /// The roles of the persons (tPersonRole: person, module, role), cached per person until the
    /// cache is cleared. Asset management's module is AM.
    /// </summary>
    public static class PersonRights
    {
        private static readonly ConcurrentDictionary<int, List<string>> ModulesByPerson = new ConcurrentDictionary<int, List<string>>();

        public static void ClearUserRightsCache(int personId) => ModulesByPerson.TryRemove(personId, out _);

        public static bool HaveAnyAssetManagementRole(int personId, bool isPublic) =>
            ModulesByPerson.GetOrAdd(personId, LoadModules).Contains("AM");

        private static List<string> LoadModules(int personId) => ProvidedConnection.Use((conn, tr) =>
        {
            var modules = new List<string>();
            using (var cmd = new SqlCommand("select distinct sModule from tPersonRole where iPersonId = @id", conn, tr))
            {
                cmd.Parameters.Add("@id", SqlDbType.Int).Value = personId;
                using (var dr = cmd.ExecuteReader())
                    while (dr.Read()) modules.Add((string)dr["sModule"]);
            }
            return modules;
        });
    }
}
