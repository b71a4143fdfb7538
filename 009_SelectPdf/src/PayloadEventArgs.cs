/*
 * Event arguments that carry a single PdfPage4, set at construction and returned by GetPayload.
 */
using System;
using System.Diagnostics;

public sealed class PayloadEventArgs : EventArgs
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private PdfPage4 page;

    public PayloadEventArgs(PdfPage4 page)
    {
        this.page = page;
    }

    public PdfPage4 GetPayload()
    {
        return this.page;
    }
}
