/*
 * Asynchronously yields a System.Net.WebSockets WebSocket for a Uri, browser options and a
 * cancellation token.
 */
namespace Select.Pdf
{
    using System;
    using System.Net.WebSockets;
    using System.Threading;
    using System.Threading.Tasks;

    internal delegate Task<WebSocket> ConnectWebSocketHandler(Uri url, IBrowserOptions timeout, CancellationToken ctxCancellationToken);
}
