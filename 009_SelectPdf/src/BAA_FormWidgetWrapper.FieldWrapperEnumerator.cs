/*
 * Carries a single reason string for a close request, set by the constructor and readable or
 * replaceable through CloseReason.
 */
using System;

/// <summary>
/// Event data carrying the reason of a close request.
/// </summary>
internal sealed class CloseRequestedEventArgs : System.EventArgs {
    private string closeReason;
    public CloseRequestedEventArgs(string reason) {
        CloseReason = reason;
    }

    public string CloseReason {
        get {
            return closeReason;
        }
        set {
            closeReason = value;
        }
    }
}
