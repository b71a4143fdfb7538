using Mimerex.API.Context;
using Mimerex.Global;

namespace Mimerex.API.Common
{
    public static class DbProperty
    {
        /// <summary>Whether the console may work through the asset web service: AssetManagement.WebService.AllowConsoleConnection, no when missing.</summary>
        public static bool AssetWebserviceAllowConsoleConnection =>
            ProvidedConnection.Use((conn, tr) => Db.GetBoolPropertyValue("AssetManagement.WebService.AllowConsoleConnection", conn, tr)) ?? false;
    }
}
