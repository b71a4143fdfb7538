/// <summary>
/// Create builds a rectangle at (c, e) sized i by p. A non-positive size is replaced by the page's
/// visible extent minus the origin, and the height is also clamped so it does not pass the visible
/// bottom. When a footer template exists and 5 units or less of height remain, it calls Apply and
/// restarts at the top with the full visible height and NewPage set.
/// </summary>
internal struct LayoutBounds
{
    #region Fields (5) 

    [System.Diagnostics.DebuggerBrowsable (System.Diagnostics.DebuggerBrowsableState.Never)]
    public float X;
    [System.Diagnostics.DebuggerBrowsable (System.Diagnostics.DebuggerBrowsableState.Never)]
    public float Y;
    [System.Diagnostics.DebuggerBrowsable (System.Diagnostics.DebuggerBrowsableState.Never)]
    public int Width;
    [System.Diagnostics.DebuggerBrowsable (System.Diagnostics.DebuggerBrowsableState.Never)]
    public int Height;
    [System.Diagnostics.DebuggerBrowsable (System.Diagnostics.DebuggerBrowsableState.Never)]
    public bool NewPage;
    #endregion Fields 

    #region Methods (1) 

    // Public Methods (1) 

    public static LayoutBounds Create (ObjectBase a, float c, float e, float i, float p)
    {
        LayoutBounds rval = new LayoutBounds ();
		
		IGraphicsContext d = a._Page;
        
        rval.X = c;
        rval.Y = e;
        // The cast truncates toward zero, so i = 120.7 gives 120; only height is clamped, so a
        // width wider than the visible area is kept.
        rval.Width = (int)i;
        
        if (i <= 0)
        {
            rval.Width = (int)(d.GetVisibleBounds ().Width - c);
        }
        
        rval.Height = (int)p;
        
        if (p <= 0)
        {
            rval.Height = (int)(d.GetVisibleBounds ().Height - e);
        }
        else if (rval.Height > (d.GetVisibleBounds ().Height - e))
        {
            // Example: visible height 800 with e = 750 and p = 100 gives a height of 50.
            rval.Height = (int)(d.GetVisibleBounds ().Height - e);
        }
        
        if (a._FooterDocTemplate != null && rval.Height <= 5)
        {
            a.Apply ();
            
            rval.Y = 0.0f;
            // The height is read again from a._Page after Apply has run.
            rval.Height = (int)a._Page.GetVisibleBounds ().Height;
            
            rval.NewPage = true;
        }
        
        return rval;
    }
    #endregion Methods 
}
