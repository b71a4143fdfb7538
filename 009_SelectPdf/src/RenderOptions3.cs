/// <summary>
/// the render options
/// </summary>
public sealed class RenderOptions3
{
    /// <summary>
    /// the smoothing enabled flag.
    /// </summary>
    private bool smoothingEnabled = true;

    /// <summary>
    /// the grid visible flag.
    /// </summary>
    private bool gridVisible = true;

    /// <summary>
    /// the max count.
    /// </summary>
    private int maxCount = 50;

    /// <summary>
    /// the compact flag
    /// </summary>
    private bool isCompact = true;

    /// <summary>
    /// the headers visible flag
    /// </summary>
    private bool headersVisible = true;

    /// <summary>
    /// Initializes a new instance of the<see cref="RenderOptions3"/> class.
    /// </summary>
    public RenderOptions3()
    {
    }

    /// <summary>
    /// Gets the smoothing enabled flag.
    /// </summary>
    public bool GetSmoothingEnabled()
    {
        // Returns true until SetSmoothingEnabled changes it, because the field starts as true.
        return this.smoothingEnabled;
    }

    /// <summary>
    /// Sets the smoothing enabled flag.
    /// </summary>
    public void SetSmoothingEnabled(bool a)
    {
        // The value is stored as given, with no check or notification; readers see it on their
        // next call.
        this.smoothingEnabled = a;
    }

    /// <summary>
    /// Gets the grid visible flag.
    /// </summary>
    public bool GetGridVisible()
    {
        return this.gridVisible;
    }

    /// <summary>
    /// Sets the grid visible flag.
    /// </summary>
    public void SetGridVisible(bool a)
    {
        this.gridVisible = a;
    }

    /// <summary>
    /// Gets the max count.
    /// </summary>
    public int GetMaxCount()
    {
        // Returns 50 until SetMaxCount is called.
        return this.maxCount;
    }

    /// <summary>
    /// Sets the max count.
    /// </summary>
    public void SetMaxCount(int a)
    {
        // No range check is made, so zero, negative or very large counts are stored unchanged.
        this.maxCount = a;
    }

    /// <summary>
    /// Gets the compact flag.
    /// </summary>
    public bool GetIsCompact()
    {
        // Compact mode starts enabled.
        return this.isCompact;
    }

    /// <summary>
    /// Sets the compact flag.
    /// </summary>
    public void SetIsCompact(bool a)
    {
        this.isCompact = a;
    }

    /// <summary>
    /// Gets the headers visible flag.
    /// </summary>
    public bool GetHeadersVisible()
    {
        // Headers start visible, as does the grid.
        return this.headersVisible;
    }

    /// <summary>
    /// Sets the headers visible flag.
    /// </summary>
    public void SetHeadersVisible(bool a)
    {
        this.headersVisible = a;
    }
}
