/*
 * Immutable pair of a DocumentNode2 result and an Exception, set only through the internal
 * constructor. Neither argument is checked for null.
 */
using System;

public sealed class FailureInfo
{
    private DocumentNode2 result;

    private Exception error;

    internal FailureInfo(DocumentNode2 result, Exception error)
    {
        this.result = result;
        this.error = error;
    }

    public Exception Error()
    {
        return error;
    }

    public DocumentNode2 Result()
    {
        return result;
    }
}
