/*
 * Accepts only combinations of Tls, Tls11 and Tls12, plus None when allowNone is set. For example,
 * Tls12 combined with Ssl3 throws NotSupportedException.
 */
using System;
using System.Net.Security;
using System.Security.Authentication;
using System.Security.Cryptography.X509Certificates;

internal static class SslProtocolChecker
{
    public static void ValidateProtocols(SslProtocols protocols, bool allowNone)
    {
        if ((!allowNone && protocols == SslProtocols.None) || (protocols & ~(SslProtocols.Tls | SslProtocols.Tls11 | SslProtocols.Tls12)) != SslProtocols.None)
        {
            throw new NotSupportedException(ErrorMessages.gro);
        }
    }
}
