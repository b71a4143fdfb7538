/*
 * Parse error that keeps the close reason on its own and also inserts it into the message between
 * two fixed strings.
 */
using System;

[Serializable]
internal sealed class ParseCloseException : ParseException
{
    private readonly string _CloseReason;

    public ParseCloseException(string msg, string closeReason)
        : base(msg + StringResolver.Decode(-75668036) + closeReason + StringResolver.Decode(-75670783))
    {
        _CloseReason = closeReason;
    }

    public string CloseReason
    {
        get { return _CloseReason; }
    }
}
