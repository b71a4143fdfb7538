using System;
using System.Configuration;
using System.Security.Claims;

namespace Mimerex.AssetWebService.Tokens
{
    /// <summary>
    /// Access tokens: JWTs with the person's id in the claim PersonId, signed with the appSetting
    /// AccessTokenSignatureKey and valid for an hour. They are not stored: they expire.
    /// </summary>
    public class AccessTokenProvider : ITokenProvider
    {
        private static readonly TimeSpan Lifespan = TimeSpan.FromHours(1);

        private static string SignatureKey => ConfigurationManager.AppSettings["AccessTokenSignatureKey"];

        public void Validate(string token)
        {
            if (!Jwt.Jwt.ValidateJWTSignature(token, SignatureKey))
                throw new AmWsException(AmWsException.Type.AuthenticationFailed, "Invalid or expired access token.");
        }

        public string Create(int personId) =>
            Jwt.Jwt.CreateJWTString(new[] { new Claim("PersonId", personId.ToString()) }, Lifespan, SignatureKey);

        public void Invalidate(string token) => throw new NotSupportedException();
    }
}
