/*
 * Supplies a PdfStream whose content mirrors a file on disk. The constructor checks the path,
 * stores its full form, and subscribes to the stream's changing event. Each time that event fires,
 * LoadFile reads the whole file into the stream again. Provide and GetContainer hand out the same
 * stream.
 */
using System;
using System.IO;

internal sealed class FileSource : ISource
{
    private string _filePath = string.Empty;

    private PdfStream _stream = new PdfStream();

    /// <summary>
    /// Public constructor.
    /// </summary>
    public FileSource(string filePath)
    {
        if (filePath == null)
        {
            throw new ArgumentNullException("filePath");
        }

        FileReader.CheckPath(filePath);
        SetPath(filePath);

        _stream.AddChangingHandler(new FrameHandler(OnStreamChanging));
    }

    public PdfStream GetContainer()
    {
        return _stream;
    }

    public void SetContainer(PdfStream stream)
    {
        // The changing handler stays on the stream built at construction, so that handler does not
        // reload a stream set here.
        _stream = stream;
    }

    /// <summary>
    /// Gets the full path of the file.
    /// </summary>
    public string GetPath()
    {
        return _filePath;
    }

    /// <summary>
    /// Sets the path of the file.
    /// </summary>
    public void SetPath(string value)
    {
        if (value == null)
        {
            throw new ArgumentNullException("value");
        }
        if (value.Length == 0)
        {
            throw new ArgumentException("Value cannot be empty.", "value");
        }

        // A relative path resolves against the current working directory at the time of this call.
        _filePath = Path.GetFullPath(value);
    }

    private void OnStreamChanging(object sender, ContextEventArgs2 e)
    {
        LoadFile();
    }

    /// <summary>
    /// Writes all bytes of the file after resetting the content stream.
    /// </summary>
    protected void LoadFile()
    {
        using (FileStream fileStream = new FileStream(GetPath(), FileMode.Open, FileAccess.Read))
        {
            byte[] pdfbytes = PdfStream.ReadAllBytes(fileStream);
            // Resetting first makes the content equal the file bytes instead of adding them after
            // earlier content.
            _stream.ResetContent();
            _stream.GetContentStream().Write(pdfbytes, 0, pdfbytes.Length);
        }
    }

    public PdfObject2 Provide()
    {
        return _stream;
    }
}
