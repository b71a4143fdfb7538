/*
 * Returns a URI's host converted to ASCII form by IdnMapping.GetAscii.
 */
using System;
using System.Globalization;

internal static class UriExtensions
{
	public static string GetAsciiHost(this Uri uri)
	{
		return new IdnMapping().GetAscii(uri.Host);
	}
}
