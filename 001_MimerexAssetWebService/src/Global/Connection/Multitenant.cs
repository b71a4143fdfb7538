using System.Configuration;

namespace Mimerex.Global.Connection
{
    /// <summary>
    /// An installation shared by several organizations (tenants). This installation serves the
    /// organization named by the appSetting Multitenant.Organization; without it, it serves one only.
    /// </summary>
    public static class Multitenant
    {
        public class Tenant
        {
            public string Organization { get; set; }
        }

        public static bool IsEnabled => CurrentTenant != null;

        public static Tenant CurrentTenant => string.IsNullOrEmpty(CurrentOrganizationName) ? null : new Tenant { Organization = CurrentOrganizationName };

        public static string CurrentOrganizationName => ConfigurationManager.AppSettings["Multitenant.Organization"];
    }
}
