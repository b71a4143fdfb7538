/*
 * Issues and checks HMAC-SHA256 signed JWTs with a shared key string, whose UTF-8 bytes serve as
 * the symmetric key, so creator and validator must use the identical string. GetClaim reads a
 * payload without any check.
 */
using System;
using System.Collections.Generic;
using System.IdentityModel.Tokens.Jwt;
using System.Linq;
using System.Security.Claims;
using System.Text;
using Microsoft.IdentityModel.Tokens;

namespace Mimerex.AssetWebService.Jwt
{

    public class Jwt
    {
        public static string CreateJWTString(IEnumerable<Claim> claims, TimeSpan? lifespan, string signatureKey)
        {
            // A null lifespan yields no expiry claim; a 30-minute lifespan sets the expiry to the
            // current UTC time plus 30 minutes.
            var lifetime = lifespan.HasValue ? (DateTime?)DateTime.UtcNow.Add(lifespan.Value) : null;

            var credentials = new SigningCredentials(
                new SymmetricSecurityKey(Encoding.UTF8.GetBytes(signatureKey)),
                 SecurityAlgorithms.HmacSha256);

            // Issuer, audience and not-before are passed as null, so the token carries only the
            // given claims and the optional expiry.
            var token = new JwtSecurityToken(
                null,
                null,
                claims,
                null,
                lifetime,
                credentials);

            return new JwtSecurityTokenHandler().WriteToken(token);
        }

        public static bool ValidateJWTSignature(string jwt, string signatureKey)
        {
            var symmetricKey = new SymmetricSecurityKey(Encoding.UTF8.GetBytes(signatureKey));
            var tokenParamaters = new TokenValidationParameters
            {
                IssuerSigningKey = symmetricKey,
                ValidIssuer = "",
                ValidAudience = "",
                ValidateIssuerSigningKey = false,
                ValidateIssuer = false, //When ValidateIssuer = false, the issuer is never checked
                ValidateAudience = false, //When ValidateAudience = false, the audience in never checked
                ValidateLifetime = true, //the expiry of the token is checked whenever the token carries one
                RequireExpirationTime = false, //tokens created without a lifespan have no expiry
            };
            var tokenHandler = new JwtSecurityTokenHandler();

            try
            {
                SecurityToken secToken;
                tokenHandler.ValidateToken(jwt, tokenParamaters, out secToken);
            }
            catch (Exception)
            {
                // Every validation failure, whether a bad signature, an expired token or a
                // malformed string, collapses to false.
                return false;
            }

            return true;
        }

        public static string GetClaim(string jwt, string claimType)
        {
            // Parses without checking signature or expiry and returns the first claim of that
            // type, or null if there is none; a string that is no JWT makes the constructor throw.
            JwtSecurityToken token = new JwtSecurityToken(jwt);

            return token.Claims?.Where(c => c.Type == claimType).FirstOrDefault()?.Value;            
        }
    }
}
