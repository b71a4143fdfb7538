/*
 * Passes one RequestBase2 to event handlers; the request is fixed at construction and read-only
 * afterwards.
 */
using System;

internal sealed class RequestEventArgs : global::System.EventArgs
{
    private readonly RequestBase2 request;

    public RequestEventArgs(RequestBase2 request)
    {
        this.request = request;
    }

    public RequestBase2 Request
    {
        get { return this.request; }
    }
}
