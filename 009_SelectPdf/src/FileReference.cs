/// <summary>
/// Represents a reference to a file
/// </summary>
internal sealed class FileReference : NodeBase
{
    // Private 

    private FilePath filePath;
    /// <summary>
    /// Because this defaults to Absolute, the one-argument constructor builds its FilePath as
    /// absolute.
    /// </summary>
    private PathKind2 pathKind = PathKind2.Absolute;

    // Constructors

    /// <summary>
    /// Initializes a new instance of the FileReference class
    /// </summary>
    /// <param name="text">The path</param>
    public FileReference(string text)
    {
        if (text == null)
            throw new System.ArgumentNullException(StringResolver.Decode(-75577594));

        this.filePath = new FilePath(text, this.pathKind);
    }

    /// <summary>
    /// Initializes a new instance of the FileReference class
    /// </summary>
    /// <param name="text">The path</param>
    /// <param name="fontDisplayMethod">The kind of path</param>
    public FileReference(string text, PathKind2 fontDisplayMethod)
    {
        if (text == null)
            throw new System.ArgumentNullException(StringResolver.Decode(-75577571));

        this.pathKind = fontDisplayMethod;
        this.filePath = new FilePath(text, this.pathKind);
    }

    internal FileReference(string text, bool x)
    {
        // With x false nothing is checked or built, so filePath stays null until set elsewhere.
        // With x true the FilePath is created without a path kind.
        if (x)
        {
            if (text == null)
                throw new System.ArgumentNullException(StringResolver.Decode(-75577560));

            this.filePath = new FilePath(text);
        }
    }

    // Properties

    /// <summary>
    /// Gets the path
    /// </summary>
    public string Path()
    {
        string result = this.filePath.Path();

        return result;
    }

    /// <summary>
    /// Sets the path
    /// </summary>
    public void Path(string value)
    {
        // The setter rejects empty strings as well as null, while the constructors accept an empty
        // path.
        if (value == null)
            throw new System.ArgumentNullException(StringResolver.Decode(-75573786));
        if (value.Length == 0)
            throw new System.ArgumentException(StringResolver.Decode(-75577561));

        // SetPath is called only when the value actually differs, so assigning the current path
        // causes no call.
        if (this.filePath.Path() != value)
            this.filePath.SetPath(value);
    }

    // Methods

    /// <summary>
    /// Initializes the element's entries
    /// </summary>
    protected override void Initialize()
    {
        // After the base setup, OnChanging is registered and a fixed type-name entry is written to
        // the observer entries.
        base.Initialize();

        this.GetObservers().AddChangingHandler(new FrameHandler(this.OnChanging));
        this.GetObservers().SetEntry(StringResolver.Decode(-75685778), new PdfName(StringResolver.Decode(-75578172)));

        return;
    }

    /// <summary>
    /// Handles changes on the entries
    /// </summary>
    /// <param name="sender">The sender</param>
    /// <param name="e">Arguments</param>
    private void OnChanging(object sender, ContextEventArgs2 e)
    {
        // Every change notification rewrites this entry with a new ValueReference to the current
        // filePath, so the entry follows the stored path.
        this.GetObservers().SetEntry(StringResolver.Decode(-75684969), new ValueReference(this.filePath));
    }
}
