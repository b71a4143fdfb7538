/*
 * Rejects requested secure-connection protocol sets that are empty (unless allowNone is set) or
 * that contain anything beyond TLS 1.0, 1.1 and 1.2.
 */
using System;
using System.Security.Authentication;

internal static class ProtocolChecks
{
	public static void ValidateProtocols(SslProtocols protocols, bool allowNone)
	{
		if (!allowNone && protocols == SslProtocols.None)
		{
			throw new NotSupportedException(ResourceKeys.abey);
		}
		if ((protocols & ~(SslProtocols.Tls | SslProtocols.Tls11 | SslProtocols.Tls12)) != SslProtocols.None)
		{
			throw new NotSupportedException(ResourceKeys.abey);
		}
	}
}
