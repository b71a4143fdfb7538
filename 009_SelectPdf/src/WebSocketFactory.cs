/*
 * Picks a web socket type and connects it. When constructing a ClientWebSocket throws
 * PlatformNotSupportedException, ServerWebSocket is used instead, and ConnectAsync sends each type
 * to its own connect method.
 */
using System;
using System.Net.WebSockets;
using System.Threading;
using System.Threading.Tasks;

internal static class WebSocketFactory
{
	public static bool IsSupported()
	{
		return GetSupport().Value;
	}

	/// <summary>
	/// A new Lazy is made on every call, so the probe builds and disposes a ClientWebSocket each
	/// time IsSupported runs.
	/// </summary>
	private static Lazy<bool> GetSupport()
	{
		return new Lazy<bool>(IsClientUnsupported);
	}

	private static bool IsClientUnsupported()
	{
		try
		{
			using (new ClientWebSocket())
			{
				return false;
			}
		}
		catch (PlatformNotSupportedException)
		{
			return true;
		}
	}

	public static WebSocket Create()
	{
		if (IsSupported())
		{
			return new ServerWebSocket();
		}
		return new ClientWebSocket();
	}

	public static async Task<WebSocket> ConnectAsync(Uri uri, CancellationToken cancellationToken)
	{
		WebSocket webSocket = Create();
		try
		{
			await ConnectAsync(webSocket, uri, cancellationToken);
		}
		catch
		{
			webSocket.Dispose();
			throw;
		}
		return webSocket;
	}

	public static Task ConnectAsync(this WebSocket webSocket, Uri requestUri, CancellationToken cancellationToken)
	{
		if (webSocket is ClientWebSocket)
		{
			return (webSocket as ClientWebSocket).ConnectAsync(requestUri, cancellationToken);
		}
		if (webSocket is ServerWebSocket)
		{
			return (webSocket as ServerWebSocket).qkt(requestUri, cancellationToken);
		}
		// Any other WebSocket type is rejected.
		throw new ArgumentException(StringResolver.Decode(-75999037), StringResolver.Decode(-75999155));
	}
}
