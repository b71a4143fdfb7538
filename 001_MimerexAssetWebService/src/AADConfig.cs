using System.Configuration;

namespace Mimerex.AssetWebService
{
    /// <summary>
    /// The Azure AD application the console signs in with: the appSettings AAD.ClientId and
    /// AAD.TenantId of web.config. App is null when they are not set.
    /// </summary>
    public class AADConfig
    {
        public class AADAppConfig
        {
            public string ClientId { get; set; }
            public string TenantId { get; set; }
        }

        public static AADConfig App { get; } = string.IsNullOrEmpty(ConfigurationManager.AppSettings["AAD.ClientId"])
            ? null
            : new AADConfig
            {
                AppConfig = new AADAppConfig
                {
                    ClientId = ConfigurationManager.AppSettings["AAD.ClientId"],
                    TenantId = ConfigurationManager.AppSettings["AAD.TenantId"]
                }
            };

        public AADAppConfig AppConfig { get; set; }
    }
}
