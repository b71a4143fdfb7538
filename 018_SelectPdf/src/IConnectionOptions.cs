/*
 * Collects the settings for opening a browser connection: a delay, socket and transport factories,
 * two message-queueing flags, a target filter and a protocol timeout.
 */
using System;

internal interface IConnectionOptions
{
    int SlowMo { get; set; }

    WebSocketFactory WebSocketFactory { get; set; }

    ConnectFactory TransportFactory { get; set; }

    bool EnqueueTransportMessages { get; set; }

    bool EnqueueAsyncMessages { get; set; }

    /// <summary>
    /// The filter receives a BrowserTarget and returns a bool for it.
    /// </summary>
    Func<BrowserTarget, bool> TargetFilter { get; set; }

    int ProtocolTimeout { get; set; }

}
