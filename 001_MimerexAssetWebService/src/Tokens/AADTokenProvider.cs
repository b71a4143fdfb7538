/*
 * Validates Azure AD access tokens against the tenant and client ids from AADConfig, using signing
 * keys read from the tenant's OpenID Connect metadata through CacheUtil under "AADSigningKeys".
 * Create and Invalidate are not supported. Validate returns nothing and signals any failure by the
 * exception the token handler throws.
 */
using System;
using System.Collections.Generic;
using System.Configuration;
using System.IO;
using System.IdentityModel.Tokens.Jwt;
using Mimerex.API.Utils;
using Microsoft.IdentityModel.Protocols;
using Microsoft.IdentityModel.Protocols.OpenIdConnect;
using Microsoft.IdentityModel.Tokens;

namespace Mimerex.AssetWebService.Tokens
{
    public class AADTokenProvider : ITokenProvider
    {
        public void Validate(string aadToken)
        {
            // Without an application config or tenant id, neither the issuers nor the default
            // metadata address can be built, so validation stops here.
            if (AADConfig.App == null || string.IsNullOrEmpty(AADConfig.App.AppConfig.TenantId))
            {
                throw new AmWsException(AmWsException.Type.InvalidAADConfiguration, "Invalid application (client) or directory (tenant) ID.");
            }

            var keys = CacheUtil.GetOrCreateCachedItem("AADSigningKeys", GetAzureSigningKeys, 1440);

            // Accepts the tenant's issuer in the forms of several sign-in hosts: the forms ending
            // in a slash and the v2.0 form.
            var validIssuers = new List<string>()
            {
                $"https://login.microsoftonline.com/{AADConfig.App.AppConfig.TenantId}/",
                $"https://login.microsoftonline.com/{AADConfig.App.AppConfig.TenantId}/v2.0",
                $"https://login.windows.net/{AADConfig.App.AppConfig.TenantId}/",
                $"https://login.microsoft.com/{AADConfig.App.AppConfig.TenantId}/",
                $"https://sts.windows.net/{AADConfig.App.AppConfig.TenantId}/",
            };

            // The audience must equal the client id; lifetime checks keep the handler's defaults.
            var validationParameters = new TokenValidationParameters()
            {
                ValidAudiences = new[] { AADConfig.App.AppConfig.ClientId },
                ValidIssuers = validIssuers,
                IssuerSigningKeys = keys
            };
            ISecurityTokenValidator tokenValidator = new JwtSecurityTokenHandler();
            tokenValidator.ValidateToken(aadToken, validationParameters, out _);
        }

        private static ICollection<SecurityKey> GetAzureSigningKeys()
        {
            var issuer = ConfigurationManager.AppSettings["AAD.MetadataAddress"];
            if (string.IsNullOrEmpty(issuer))
                issuer = $"https://login.microsoftonline.com/{AADConfig.App.AppConfig.TenantId}/v2.0/.well-known/openid-configuration";

            // A metadata document that is no https URL is a file, found from the site's folder.
            IDocumentRetriever retriever = new HttpDocumentRetriever();
            // A value such as "metadata.json" becomes a path under the application's base
            // directory.
            if (!issuer.StartsWith("https://"))
            {
                issuer = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, issuer);
                retriever = new FileDocumentRetriever();
            }

            var configurationManager = new ConfigurationManager<OpenIdConnectConfiguration>(issuer, new OpenIdConnectConfigurationRetriever(), retriever);

            // Blocks on the asynchronous fetch; a failure surfaces as an AggregateException from
            // Result.
            var config = configurationManager.GetConfigurationAsync().Result;

            return config.SigningKeys;
        }


        public string Create(int personId)
        {
            throw new NotSupportedException();
        }

        public void Invalidate(string token)
        {
            throw new NotSupportedException();
        }
    }
}
