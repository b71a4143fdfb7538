/*
 * Event arguments that carry a byte-array message, stored and returned as the same array
 * reference.
 */
using System;

internal sealed class MessageEventArgs2 : EventArgs
{
    private readonly byte[] _message;

    public MessageEventArgs2(byte[] message)
    {
        _message = message;
    }

    public byte[] Message
    {
        get
        {
            return _message;
        }
    }
}
