/// <summary>
/// StreamEventArgs hands the writer of a just-saved document to handlers, which reposition it and
/// read or overwrite bytes in place; a null writer is refused at construction.
/// </summary>
internal sealed class StreamEventArgs : System.EventArgs
{
    #region Fields (1) 

    [System.Diagnostics.DebuggerBrowsable (System.Diagnostics.DebuggerBrowsableState.Never)]
    private CompressingWriter writer;
    #endregion Fields 

    #region Constructors (1) 

    internal StreamEventArgs (CompressingWriter a)
    {
        if (a == null)
        {
            throw new System.Exception (StringResolver.Decode (-75901133));
        }
        
        writer = a;
    }
    #endregion Constructors 

    #region Methods (1) 

    // Internal Methods (1) 

    internal CompressingWriter Stream ()
    {
        return writer;
    }
    #endregion Methods 
}
