using System;
using System.Diagnostics;
using System.IdentityModel.Tokens.Jwt;
using System.IO;
using System.Linq;
using AzureLogin;
using Microsoft.IdentityModel.Tokens;
using Xunit;

namespace Security.Tests.AzureLogin
{
    public class AzureLoginTests
    {
        const string ClientId = "6a1c2b3d-0000-4000-8000-000000000007", TenantId = "0f7e6d5c-0000-4000-8000-000000000001";

        // Runs AzureLogin.exe with the sign-in's console input, decodes its output back through CipherHelper
        // and validates the token as 001's AADTokenProvider does (issuer, audience, the stand-in's key set).
        static JwtSecurityToken SignIn(string arguments, string input)
        {
            var psi = new ProcessStartInfo("mono", $"\"{Path.Combine(TestEnv.Bin, "AzureLogin.exe")}\" {arguments}")
            { UseShellExecute = false, RedirectStandardInput = true, RedirectStandardOutput = true };
            using (var p = Process.Start(psi))
            {
                p.StandardInput.Write(input);
                p.StandardInput.Close();
                var output = p.StandardOutput.ReadToEnd().Trim();
                p.WaitForExit();
                Assert.Equal(0, p.ExitCode);
                var token = new string(CipherHelper.Encrypt(new string(Convert.FromBase64String(output).Select(b => (char)b).ToArray())).Select(b => (char)b).ToArray());
                var keys = new JsonWebKeySet(File.ReadAllText(Path.Combine(TestEnv.Bin, "msal-signing-key.jwks.json"))).GetSigningKeys();
                new JwtSecurityTokenHandler().ValidateToken(token, new TokenValidationParameters
                {
                    ValidAudiences = new[] { ClientId },
                    ValidIssuers = new[] { $"https://login.microsoftonline.com/{TenantId}/v2.0" },
                    IssuerSigningKeys = keys,
                }, out var validated);
                return (JwtSecurityToken)validated;
            }
        }

        [Fact]
        public void PrintsTheSessionUsersTokenEncrypted()
        {
            var token = SignIn($"{ClientId} {TenantId}", "");
            Assert.Equal(Environment.UserName, token.Claims.First(c => c.Type == "name").Value);
            Assert.NotEmpty(token.Claims.First(c => c.Type == "oid").Value);
        }

        [Fact]
        public void ForceLoginAsksWhoSignsIn()
        {
            var token = SignIn($"{ClientId} {TenantId} -forceLogin", "alice\n");
            Assert.Equal("alice", token.Claims.First(c => c.Type == "name").Value);
        }
    }
}
