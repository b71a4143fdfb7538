// named value that holds either a list of values or a data buffer
internal sealed class NamedValue
{
    // core private fields
    private string fdfFilePath;

    /// <summary>
    /// GetValues and SetValues read and replace this same array reference. It stays null for an
    /// instance built from a name and a buffer.
    /// </summary>
    private string[] imagesFilePaths;

    /// <summary>
    /// Filled only by the name-and-buffer constructor or by SetData, so it stays null for an
    /// instance built from a path and values.
    /// </summary>
    private byte[] fdfBuffer;

    #region Constructors

    // constructor
    public NamedValue(string fdfFilePath, string[] imagesFilePaths)
    {
        this.fdfFilePath = fdfFilePath;
        this.imagesFilePaths = imagesFilePaths;
    }

    // constructor
    internal NamedValue(string name, byte[] buffer)
    {
        // The name goes into the same field the path-based constructor fills, so GetName returns
        // whichever of the two was given.
        this.fdfFilePath = name;
        this.fdfBuffer = buffer;
    }

    #endregion

    #region Methods

    // returns the name
    internal string GetName()
    {
        return this.fdfFilePath;
    }

    // sets the name
    internal void SetName(string value)
    {
        this.fdfFilePath = value;
    }

    // returns the values
    internal string[] GetValues()
    {
        return this.imagesFilePaths;
    }

    // sets the values
    internal void SetValues(string[] value)
    {
        this.imagesFilePaths = value;
    }

    // returns the buffer (if created from buffer)
    internal byte[] GetData()
    {
        return this.fdfBuffer;
    }

    // sets the buffer
    internal void SetData(byte[] value)
    {
        this.fdfBuffer = value;
    }

    #endregion
}
