using System.Configuration;

namespace Mimerex.Global.Connection
{
    /// <summary>The connection string of the Mimerex database: the application's connectionStrings entry "Mimerex".</summary>
    public static class ConnectionStringHelper
    {
        public static string ConnectionString => ConfigurationManager.ConnectionStrings["Mimerex"].ConnectionString;
    }
}
