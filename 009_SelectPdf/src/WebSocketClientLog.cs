/*
 * Carries an EventSource name but logs nothing: IsEnabled is a plain static field, and each write
 * method has an empty body.
 */
using System;
using System.Diagnostics.Tracing;

[EventSource(Name = "Microsoft-System-Net-WebSockets-Client")]
internal sealed class WebSocketClientLog
{
	public static bool IsEnabled;

	public static void WriteInfo(object thisOrContextObject)
	{
	}

	public static void WriteWarning(object thisOrContextObject)
	{
	}

	public static void WriteException(object thisOrContextObject, Exception exception)
	{
	}
}
