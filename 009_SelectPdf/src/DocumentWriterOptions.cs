/*
 * Holds the settings a PDF writer reads: version, cross-reference layout, security mode, object
 * streams and full compression, plus a modified flag and a change event. The constructor sets the
 * defaults: version 1.5, a cross-reference stream, plain security, object streams on and full
 * compression off. Handlers are added and removed with lock-free compare-and-swap loops, so
 * callers on several threads can subscribe at once. Only SetModified raises the event. The other
 * setters store their value and notify no one, so a listener sees those changes only on the next
 * SetModified call.
 */
using System;

/// <summary>
/// The DocumentWriterOptions type exposes options for writing a PDF.
/// </summary>
public sealed class DocumentWriterOptions
{
    private PdfVersion2 version;
    private CrossRefKind crossRefKind;
    private SecurityMode securityMode;
    private bool objectStreamsEnabled;
    private bool modified;
    /// <summary>
    /// Multicast delegate behind the change event, updated only through AddChangedHandler and
    /// RemoveChangedHandler.
    /// </summary>
    private EventHandler changedHandler;
    /// <summary>
    /// Left at false by the constructor; read and written through IsFullCompression and
    /// SetFullCompression.
    /// </summary>
    internal bool fullCompression;

    /// <summary>
    /// Initializes a new instance of the DocumentWriterOptions class. 
    /// </summary>
    public DocumentWriterOptions()
    {
        this.version = PdfVersion2.Version1_5;
        this.crossRefKind = CrossRefKind.CrossReferenceStream;
        this.securityMode = SecurityMode.Plain;
        this.objectStreamsEnabled = true;
        this.modified = false;
    }

    internal void AddChangedHandler(EventHandler a)
    {
        EventHandler oldHandler;
        EventHandler newHandler;
        // Builds the combined delegate from a snapshot, then publishes it only if the field still
        // holds that snapshot; if another thread swapped it in between, the loop rereads and tries
        // again, so no subscription is lost.
        do
        {
            oldHandler = this.changedHandler;
            newHandler = (EventHandler)System.Delegate.Combine(oldHandler, a);
        } while (System.Threading.Interlocked.CompareExchange(ref this.changedHandler, newHandler, oldHandler) != oldHandler);
    }

    internal void RemoveChangedHandler(EventHandler a)
    {
        EventHandler oldHandler;
        EventHandler newHandler;
        do
        {
            oldHandler = this.changedHandler;
            // Delegate.Remove returns null when the last handler goes, which leaves the field null
            // and makes OnChanged skip the call.
            newHandler = (EventHandler)System.Delegate.Remove(oldHandler, a);
        } while (System.Threading.Interlocked.CompareExchange(ref this.changedHandler, newHandler, oldHandler) != oldHandler);
    }

    /// <summary>
    /// Gets the PDF version used for writing.
    /// </summary>
    public PdfVersion2 GetPdfVersion()
    {
        return this.version;
    }

    /// <summary>
    /// Sets the PDF version used for writing. Older versions switch to a cross-reference table.
    /// </summary>
    /// <param name="a">the version of the document.</param>
    public void SetPdfVersion(PdfVersion2 a)
    {
        this.version = a;
        // Versions 1.3 and below force a cross-reference table. Raising the version again later
        // does not switch back to a stream; that takes an explicit SetCrossRefKind call.
        if (this.version <= PdfVersion2.Version1_3)
        {
            this.crossRefKind = CrossRefKind.CrossReferenceTable;
        }
    }

    /// <summary>
    /// Returns a value indicating if object streams are enabled.
    /// </summary>
    public bool IsObjectStreamsEnabled()
    {
        return this.objectStreamsEnabled;
    }

    /// <summary>
    /// Enables or disables object streams.
    /// </summary>
    /// <param name="a">true to enable object streams, false otherwise.</param>
    public void SetObjectStreamsEnabled(bool a)
    {
        this.objectStreamsEnabled = a;
    }

    /// <summary>
    /// Returns a value indicating if full compression is enabled.
    /// </summary>
    public bool IsFullCompression()
    {
        return this.fullCompression;
    }

    /// <summary>
    /// Enables or disables full compression.
    /// </summary>
    /// <param name="a">true to enable full compression, false otherwise.</param>
    public void SetFullCompression(bool a)
    {
        this.fullCompression = a;
    }

    /// <summary>
    /// Gets the cross-reference kind.
    /// </summary>
    public CrossRefKind GetCrossRefKind()
    {
        return this.crossRefKind;
    }

    /// <summary>
    /// Sets the cross-reference kind.
    /// </summary>
    /// <param name="a">the new <see cref="CrossRefKind"/></param>
    public void SetCrossRefKind(CrossRefKind a)
    {
        this.crossRefKind = a;
    }

    /// <summary>
    /// Gets the security mode.
    /// </summary>
    internal SecurityMode GetSecurityMode()
    {
        return this.securityMode;
    }

    /// <summary>
    /// Sets the security mode.
    /// </summary>
    /// <param name="a">the new <see cref="SecurityMode"/></param>
    internal void SetSecurityMode(SecurityMode a)
    {
        this.securityMode = a;
    }

    /// <summary>
    /// Gets the modified flag.
    /// </summary>
    public bool IsModified()
    {
        return this.modified;
    }

    internal void SetModified(bool a)
    {
        // The event below is raised on every call, even when the flag already had this value.
        if (this.modified != a)
        {
            this.modified = a;
        }
        this.OnChanged(new EventArgs());
    }

    /// <summary>
    /// Raises the changed event.
    /// </summary>
    protected void OnChanged(EventArgs a)
    {
        // Copying the delegate to a local first means a handler removed on another thread between
        // the null check and the call cannot leave a null to be invoked.
        EventHandler handler = this.changedHandler;
        if (handler != null)
        {
            handler(this, a);
        }
    }
}
