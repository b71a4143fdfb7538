// Stands in for Microsoft.Identity.Client (MSAL.NET), the Azure AD sign-in library of 007_AzureLogin:
// only the members it calls. Azure AD can't be reached here, so the sign-in is local. Like MSAL's
// default in-memory cache, accounts live as long as the application object. The interactive sign-in
// takes the session's user; with Prompt.ForceLogin it asks for the user name on the console instead.
// Access tokens are Azure AD v2.0 JWTs for the scope's resource, signed (RS256) with a local RSA key:
// the file named by the appSetting MsalSigningKey (default msal-signing-key.xml beside the program),
// made on first use together with its public key set (JWKS) <key file>.jwks.json.
using System;
using System.Collections.Generic;
using System.Configuration;
using System.IO;
using System.Linq;
using System.Security.Cryptography;
using System.Text;
using System.Threading.Tasks;
using Microsoft.IdentityModel.JsonWebTokens;
using Microsoft.IdentityModel.Tokens;

namespace Microsoft.Identity.Client
{
    public interface IAccount
    {
        string Username { get; }
    }

    public interface IPublicClientApplication
    {
        Task<IEnumerable<IAccount>> GetAccountsAsync();
        AcquireTokenSilentParameterBuilder AcquireTokenSilent(IEnumerable<string> scopes, IAccount account);
        AcquireTokenInteractiveParameterBuilder AcquireTokenInteractive(IEnumerable<string> scopes);
    }

    public sealed class PublicClientApplicationBuilder
    {
        private readonly string clientId;
        private string tenantId = "common";

        private PublicClientApplicationBuilder(string clientId) => this.clientId = clientId;

        public static PublicClientApplicationBuilder Create(string clientId) => new PublicClientApplicationBuilder(clientId);

        public PublicClientApplicationBuilder WithTenantId(string tenantId)
        {
            this.tenantId = tenantId;
            return this;
        }

        public PublicClientApplicationBuilder WithDefaultRedirectUri() => this;

        public IPublicClientApplication Build() => new PublicClientApplication(clientId, tenantId);
    }

    internal sealed class PublicClientApplication : IPublicClientApplication
    {
        private sealed class Account : IAccount
        {
            public string Username { get; set; }
        }

        private readonly string clientId;
        private readonly string tenantId;
        private readonly List<IAccount> accounts = new List<IAccount>();

        internal PublicClientApplication(string clientId, string tenantId)
        {
            this.clientId = clientId;
            this.tenantId = tenantId;
        }

        public Task<IEnumerable<IAccount>> GetAccountsAsync() => Task.FromResult<IEnumerable<IAccount>>(accounts.ToArray());

        public AcquireTokenSilentParameterBuilder AcquireTokenSilent(IEnumerable<string> scopes, IAccount account) =>
            new AcquireTokenSilentParameterBuilder(this, scopes, account);

        public AcquireTokenInteractiveParameterBuilder AcquireTokenInteractive(IEnumerable<string> scopes) =>
            new AcquireTokenInteractiveParameterBuilder(this, scopes);

        internal AuthenticationResult SignInSilently(IEnumerable<string> scopes, IAccount account)
        {
            if (account == null || !accounts.Contains(account))
                throw new MsalUiRequiredException("user_null", "No signed-in account was passed: an interactive sign-in is needed.");
            return Issue(scopes, account);
        }

        internal AuthenticationResult SignInInteractively(IEnumerable<string> scopes, IAccount account, Prompt prompt)
        {
            var userName = account?.Username ?? Environment.UserName;
            if (prompt.Equals(Prompt.ForceLogin))
            {
                Console.Error.Write("Sign in to " + tenantId + ", user name: ");
                userName = Console.ReadLine() ?? throw new OperationCanceledException("The sign-in was canceled.");
            }
            account = accounts.FirstOrDefault(a => a.Username == userName);
            if (account == null)
                accounts.Add(account = new Account { Username = userName });
            return Issue(scopes, account);
        }

        private AuthenticationResult Issue(IEnumerable<string> scopes, IAccount account)
        {
            var rsa = SigningKey(out var keyId);
            var objectId = new Guid(MD5.Create().ComputeHash(Encoding.UTF8.GetBytes(tenantId + "/" + account.Username)));
            var token = new JsonWebTokenHandler().CreateToken(new SecurityTokenDescriptor
            {
                Issuer = $"https://login.microsoftonline.com/{tenantId}/v2.0",
                Audience = scopes.First().Replace("/.default", ""),
                Expires = DateTime.UtcNow.AddHours(1),
                Claims = new Dictionary<string, object>
                {
                    ["tid"] = tenantId,
                    ["azp"] = clientId,
                    ["oid"] = objectId.ToString(),
                    ["name"] = account.Username,
                    ["preferred_username"] = account.Username,
                },
                SigningCredentials = new SigningCredentials(new RsaSecurityKey(rsa) { KeyId = keyId }, SecurityAlgorithms.RsaSha256),
            });
            return new AuthenticationResult(token);
        }

        private static RSA SigningKey(out string keyId)
        {
            var path = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, ConfigurationManager.AppSettings["MsalSigningKey"] ?? "msal-signing-key.xml");
            var rsa = new RSACryptoServiceProvider(2048);
            var isNew = !File.Exists(path);
            if (isNew)
                File.WriteAllText(path, rsa.ToXmlString(true));
            else
                rsa.FromXmlString(File.ReadAllText(path));
            var publicKey = rsa.ExportParameters(false);
            keyId = Base64UrlEncoder.Encode(new RsaSecurityKey(publicKey).ComputeJwkThumbprint());
            if (isNew)
                File.WriteAllText(Path.ChangeExtension(path, ".jwks.json"),
                    $"{{\"keys\":[{{\"kty\":\"RSA\",\"use\":\"sig\",\"kid\":\"{keyId}\",\"n\":\"{Base64UrlEncoder.Encode(publicKey.Modulus)}\",\"e\":\"{Base64UrlEncoder.Encode(publicKey.Exponent)}\"}}]}}");
            return rsa;
        }
    }

    public sealed class AcquireTokenSilentParameterBuilder
    {
        private readonly PublicClientApplication application;
        private readonly IEnumerable<string> scopes;
        private readonly IAccount account;

        internal AcquireTokenSilentParameterBuilder(PublicClientApplication application, IEnumerable<string> scopes, IAccount account)
        {
            this.application = application;
            this.scopes = scopes;
            this.account = account;
        }

        public Task<AuthenticationResult> ExecuteAsync() => Task.FromResult(application.SignInSilently(scopes, account));
    }

    public sealed class AcquireTokenInteractiveParameterBuilder
    {
        private readonly PublicClientApplication application;
        private readonly IEnumerable<string> scopes;
        private IAccount account;
        private Prompt prompt;

        internal AcquireTokenInteractiveParameterBuilder(PublicClientApplication application, IEnumerable<string> scopes)
        {
            this.application = application;
            this.scopes = scopes;
        }

        public AcquireTokenInteractiveParameterBuilder WithAccount(IAccount account)
        {
            this.account = account;
            return this;
        }

        public AcquireTokenInteractiveParameterBuilder WithPrompt(Prompt prompt)
        {
            this.prompt = prompt;
            return this;
        }

        public Task<AuthenticationResult> ExecuteAsync() => Task.FromResult(application.SignInInteractively(scopes, account, prompt));
    }

    public struct Prompt
    {
        private readonly string value;

        private Prompt(string value) => this.value = value;

        public static readonly Prompt ForceLogin = new Prompt("login");
        public static readonly Prompt NoPrompt = new Prompt("no_prompt");
    }

    public sealed class AuthenticationResult
    {
        internal AuthenticationResult(string accessToken) => AccessToken = accessToken;

        public string AccessToken { get; }
    }

    public class MsalUiRequiredException : Exception
    {
        public MsalUiRequiredException(string errorCode, string errorMessage) : base(errorCode + ": " + errorMessage)
        {
        }
    }
}
