/// <summary>
/// A disposable channel for raw byte messages. SendAsync sends one array, handlers for received
/// messages and for closing are attached through Add/Remove pairs, and IsClosed exposes the closed
/// state.
/// </summary>
internal interface IMessageChannel : System.IDisposable {
    void AddClosed(System.EventHandler<ChannelClosedEventArgs> handler);
    void RemoveClosed(System.EventHandler<ChannelClosedEventArgs> handler);
    void AddMessageReceived(System.EventHandler<MessageEventArgs> handler);
    void RemoveMessageReceived(System.EventHandler<MessageEventArgs> handler);
    bool IsClosed {
        get;
    }
    void Close();
    System.Threading.Tasks.Task SendAsync(byte[] message);
}
