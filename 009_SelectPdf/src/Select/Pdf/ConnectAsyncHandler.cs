/*
 * Asynchronously yields an IChannel for a Uri, browser options and a cancellation token.
 */
namespace Select.Pdf
{
    using System;
    using System.Threading;
    using System.Threading.Tasks;

    internal delegate Task<IChannel> ConnectAsyncHandler(Uri url, IBrowserOptions timeout, CancellationToken ctxCancellationToken);
}
