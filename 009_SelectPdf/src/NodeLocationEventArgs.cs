///-------------------------------------------------------------------------------------------------
/// <summary>   Event Argument that carries a page and a location. </summary>
///-------------------------------------------------------------------------------------------------
internal sealed class NodeLocationEventArgs : System.EventArgs
{

    ///-------------------------------------------------------------------------------------------------
    /// <summary>   The page. </summary>
    ///-------------------------------------------------------------------------------------------------
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private PdfPage2 node;
    /// <summary>
    /// The location is stored as given; PointF is a value type, so later changes to the caller's
    /// point do not reach it.
    /// </summary>
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private System.Drawing.PointF location;

    ///-------------------------------------------------------------------------------------------------
    /// <summary>   Constructor. </summary>
    ///
    /// <param name="e">            The page. </param>
    /// <param name="startMarker">  The location. </param>
    ///-------------------------------------------------------------------------------------------------
    public NodeLocationEventArgs(PdfPage2 e, System.Drawing.PointF startMarker)
    {
        // Only the page is checked. A null page throws a plain Exception, while any location,
        // including the empty point, is accepted.
        if (e == null)
        {
            throw new System.Exception(StringResolver.Decode(-75901179));
        }

        // Both values are set once here and afterwards only read through Node and Location, so the
        // event data does not change after construction.
        this.node = e;
        this.location = startMarker;
    }

    ///-------------------------------------------------------------------------------------------------
    /// <summary>   Returns the page. </summary>
    ///
    /// <returns>   The page. </returns>
    ///-------------------------------------------------------------------------------------------------
    public PdfPage2 Node()
    {
        // Returns the page given to the constructor, which is never null because the constructor
        // rejects null.
        return this.node;
    }

    ///-------------------------------------------------------------------------------------------------
    /// <summary>   Returns the location. </summary>
    ///
    /// <returns>   The location. </returns>
    ///-------------------------------------------------------------------------------------------------
    public System.Drawing.PointF Location()
    {
        // Returns a copy of the stored point.
        return this.location;
    }
}
