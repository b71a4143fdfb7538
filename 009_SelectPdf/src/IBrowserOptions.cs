/*
 * Connection options: slow-motion delay, transport factories, message queueing flags, a target
 * predicate, and a protocol timeout.
 */
using System;

internal interface IBrowserOptions
{
    int SlowMo { get; set; }
    ConnectWebSocketHandler WebSocketFactory { get; set; }
    ConnectAsyncHandler TransportFactory { get; set; }
    bool EnqueueTransportMessages { get; set; }
    bool EnqueueAsyncMessages { get; set; }
    Func<Target, bool> TargetFilter { get; set; }
    int ProtocolTimeout { get; set; }
}
