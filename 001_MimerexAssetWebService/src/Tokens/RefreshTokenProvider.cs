using System;
using System.Collections.Concurrent;
using System.Configuration;
using System.IdentityModel.Tokens.Jwt;
using System.Security.Claims;

namespace Mimerex.AssetWebService.Tokens
{
    /// <summary>
    /// Refresh tokens: JWTs with the person's id in the claim PersonId and an id of their own, signed
    /// with the appSetting RefreshTokenSignatureKey, valid for 30 days while they are in the store of
    /// issued tokens, from which Invalidate takes them. The store is the application's memory, so a
    /// restart of the service signs everybody out.
    /// </summary>
    public class RefreshTokenProvider : ITokenProvider
    {
        private static readonly TimeSpan Lifespan = TimeSpan.FromDays(30);

        private static readonly ConcurrentDictionary<string, bool> IssuedTokens = new ConcurrentDictionary<string, bool>();

        private static string SignatureKey => ConfigurationManager.AppSettings["RefreshTokenSignatureKey"];

        public void Validate(string token)
        {
            if (token == null || !IssuedTokens.ContainsKey(token) || !Jwt.Jwt.ValidateJWTSignature(token, SignatureKey))
                throw new AmWsException(AmWsException.Type.InvalidExpiredRefreshToken);
        }

        public string Create(int personId)
        {
            var token = Jwt.Jwt.CreateJWTString(new[]
            {
                new Claim("PersonId", personId.ToString()),
                new Claim(JwtRegisteredClaimNames.Jti, Guid.NewGuid().ToString())
            }, Lifespan, SignatureKey);
            IssuedTokens[token] = true;
            return token;
        }

        public void Invalidate(string token)
        {
            if (token != null) IssuedTokens.TryRemove(token, out _);
        }
    }
}
