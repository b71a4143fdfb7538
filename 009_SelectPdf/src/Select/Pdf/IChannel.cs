/*
 * Disposable message channel with Close, an IsClosed flag and asynchronous byte writes.
 */
namespace Select.Pdf
{
    using System;
    using System.Threading.Tasks;

    internal interface IChannel : IDisposable
    {
        /// <summary>
        /// Both Add and Remove come in two overloads, chosen by handler argument type, so message
        /// handlers also register through AddCloseHandler.
        /// </summary>
        void AddCloseHandler(EventHandler<CloseRequestedEventArgs> handler);
        void RemoveCloseHandler(EventHandler<CloseRequestedEventArgs> handler);
        void AddCloseHandler(EventHandler<MessageEventArgs2> handler);
        void RemoveCloseHandler(EventHandler<MessageEventArgs2> handler);

        bool IsClosed { get; }

        void Close();
        Task WriteAsync(byte[] data);
    }
}
