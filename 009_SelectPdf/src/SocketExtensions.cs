/*
 * Turns the socket's BeginConnect/EndConnect pair into a Task. Connection errors surface as a
 * faulted task when EndConnect throws.
 */
using System;
using System.Net;
using System.Net.Sockets;
using System.Threading.Tasks;

internal static class SocketExtensions
{
    public static Task ConnectAsync(this Socket socket, IPAddress address, int port)
    {
        return Task.Factory.FromAsync(new Func<IPAddress, int, AsyncCallback, object, IAsyncResult>(socket.BeginConnect), new Action<IAsyncResult>(socket.EndConnect), address, port, socket);
    }
}
