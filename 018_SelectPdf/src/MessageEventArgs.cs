/*
 * Event data carrying a raw byte message; the array passed in is stored and returned as the same
 * reference.
 */
using System;

internal sealed class MessageEventArgs : EventArgs {
    private readonly byte[] message;

    public MessageEventArgs(byte[] data) {
        message = data;
    }

    public byte[] Message {
        get {
            var self = this;
            var value = self.message;
            return value;
        }
    }
}
