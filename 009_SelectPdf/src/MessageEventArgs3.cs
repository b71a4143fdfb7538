/*
 * Event arguments with a settable message and a read-only error object fixed at construction. When
 * no error is given, the message string itself becomes the error.
 */
using System;

internal sealed class MessageEventArgs3 : EventArgs
{
    private string message;

    private readonly object error;

    public string Message
    {
        get
        {
            return message;
        }
        set
        {
            message = value;
        }
    }

    public object Error => error;

    public MessageEventArgs3(string message)
    {
        Message = message;
        error = message;
    }

    public MessageEventArgs3(string message, object error)
    {
        Message = message;
        this.error = error;
    }
}
