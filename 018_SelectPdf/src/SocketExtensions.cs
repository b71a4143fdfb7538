/*
 * Wraps Socket.BeginConnect and EndConnect in a Task through Task.Factory.FromAsync, so an
 * exception from EndConnect faults the returned task.
 */
using System;
using System.Net;
using System.Net.Sockets;
using System.Threading.Tasks;

internal static class SocketExtensions
{
	public static Task ConnectAsync(this Socket socket, IPAddress address, int port)
	{
		return Task.Factory.FromAsync<IPAddress, int>((IPAddress remoteAddress, int remotePort, AsyncCallback callback, object state) => socket.BeginConnect(remoteAddress, remotePort, callback, state), delegate (IAsyncResult asyncResult)
		{
			socket.EndConnect(asyncResult);
		}, address, port, socket);
	}
}
