/*
 * Obtains an access token through MSAL for one client and tenant and returns it, by default
 * XOR-encoded by CipherHelper and then Base64-encoded. The public client application is created on
 * first use and reused afterwards. Authenticate first tries a silent token for the first cached
 * account, then falls back to interactive sign-in, where forceLogin decides whether credentials
 * must be entered again.
 */
using Microsoft.Identity.Client;
using System;
using System.Linq;
using System.Threading.Tasks;

namespace AzureLogin
{
    public class Azure
    {
        private readonly string clientId;
        private readonly string tenantId;
        private readonly bool forceLogin;
        private readonly string[] scopes;
        public IPublicClientApplication PublicClientApp
        {
            get
            {
                if (_clientApp == null)
                {
                    _clientApp = PublicClientApplicationBuilder.Create(clientId)
                        .WithTenantId(tenantId)
                        .WithDefaultRedirectUri()
                        .Build();
                }

                return _clientApp;
            }
        }
        private IPublicClientApplication _clientApp;

        public Azure(string clientId, string tenantId, bool forceLogin)
        {
            this.clientId = clientId;
            this.tenantId = tenantId;
            this.forceLogin = forceLogin;
            // The single scope asks for the app's own statically configured permissions; for
            // example, client id "abc" gives "abc/.default".
            scopes = new string[] { $"{clientId}/.default" };
        }

        public async Task<string> GetAccessToken(bool encryptToken = true)
        {
            var accessToken = string.Empty;

            var authResult = await Authenticate();
            if (authResult != null)
            {
                accessToken = authResult.AccessToken;
            }

            // If no result came back, the empty string is encoded, which gives an empty Base64
            // string.
            return encryptToken ? Convert.ToBase64String(CipherHelper.Encrypt(accessToken)) : accessToken;
        }
        private async Task<AuthenticationResult> Authenticate()
        {
            AuthenticationResult authResult = null;
            var prompt = forceLogin ? Prompt.ForceLogin : Prompt.NoPrompt;
            var accounts = await PublicClientApp.GetAccountsAsync();
            // With no cached account this is null, so the silent call throws
            // MsalUiRequiredException and control moves to the interactive path.
            var firstAccount = accounts.FirstOrDefault();

            try
            {
                authResult = await PublicClientApp.AcquireTokenSilent(scopes, firstAccount).ExecuteAsync();
            }
            catch (MsalUiRequiredException)
            {
                authResult = await PublicClientApp.AcquireTokenInteractive(scopes)
                    .WithAccount(firstAccount)
                    .WithPrompt(prompt)
                    .ExecuteAsync();
            }

            return authResult;
        }
    }
}
