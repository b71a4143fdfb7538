/*
 * Represents a file to embed as a PdfStream2. The constructors register entries and a changing
 * handler on the stream, keep the full path and its last segment, and take file bytes either
 * directly or from a stream. When the registered handler fires, LoadData flate-compresses the
 * bytes once, reading the file at fileName if no bytes were given. It then replaces the stream
 * content with the compressed bytes and records their length in the TimestampedRecord.
 */
using System;

internal sealed class SourceFile : ISource
{
    private byte[] fileData;
    private string sourcePath;
    private string fileName;
    private string displayName;
    private TimestampedRecord record;
    private PdfStream2 stream;
    private bool dataEncoded;

    /// <summary>
    /// Rejects a null path and gives every string field an empty value before the setters compare
    /// against it. Registers the stream entries, then stores the last path segment as source path
    /// and the full path as file name. No bytes are loaded here.
    /// </summary>
    public SourceFile(string path)
    {
        if (path == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75526860));
        }

        this.record = new TimestampedRecord();
        this.stream = new PdfStream2();
        this.sourcePath = string.Empty;
        this.fileName = string.Empty;
        this.displayName = string.Empty;
        this.RegisterHandlers();
        this.SetSourcePath(path);
        this.SetFileName(path);
    }

    /// <summary>
    /// The bytes are kept as given and marked uncompressed. A null array throws only after the path
    /// constructor has already run.
    /// </summary>
    public SourceFile(string path, byte[] data)
        : this(path)
    {
        if (data == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75527485));
        }

        this.SetFileData(data);
    }

    /// <summary>
    /// Reads Length bytes from the stream's current position. Length needs a seekable stream and is
    /// cast to int, and if the stream ends early the rest of the array stays zero. The raw bytes
    /// are also written into the PDF stream at once while dataEncoded stays false, so LoadData
    /// later compresses them and replaces that content.
    /// </summary>
    public SourceFile(string path, System.IO.Stream source)
        : this(path)
    {
        if (source == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75527458));
        }

        int remaining = (int)source.Length;
        int offset = 0;
        int read = 0;
        this.fileData = new byte[source.Length];
        while (remaining > 0)
        {
            read = source.Read(this.fileData, offset, remaining);
            if (read <= 0)
            {
                break;
            }

            offset += read;
            remaining -= read;
        }

        stream.GetStream().Write(this.fileData, 0, this.fileData.Length);
    }

    public string GetSourcePath()
    {
        return sourcePath;
    }

    /// <summary>
    /// Compares against the full path but stores only its last segment, so "a/b.txt" becomes
    /// "b.txt".
    /// </summary>
    public void SetSourcePath(string path)
    {
        if (this.sourcePath != path)
        {
            this.sourcePath = GetLastSegment(path);
        }
    }

    internal string GetFileName()
    {
        return fileName;
    }

    internal void SetFileName(string name)
    {
        if (this.fileName != name)
        {
            this.fileName = name;
        }
    }

    public byte[] GetFileData()
    {
        return fileData;
    }

    /// <summary>
    /// Clears dataEncoded so the next LoadData compresses these bytes. If the bytes are null,
    /// LoadData reads the file at fileName instead.
    /// </summary>
    public void SetFileData(byte[] data)
    {
        fileData = data;
        dataEncoded = false;
    }

    public string GetDisplayName()
    {
        return displayName;
    }

    /// <summary>
    /// Only a changed name is written, through SetSanitizedKey under a decoded key.
    /// </summary>
    public void SetDisplayName(string name)
    {
        if (this.displayName != name)
        {
            this.displayName = name;
            this.stream.SetSanitizedKey(StringResolver.Decode(-75527467), this.displayName, true);
        }
    }

    public PdfObject2 Provide()
    {
        return stream;
    }

    internal TimestampedRecord GetSizeStats()
    {
        return record;
    }

    /// <summary>
    /// Called from the constructor before any path or data is set. The handler added here is what
    /// runs LoadData.
    /// </summary>
    protected void RegisterHandlers()
    {
        stream.SetEntry(StringResolver.Decode(-75527449), new PdfName(StringResolver.Decode(-75527438)));
        stream.SetWrapped(StringResolver.Decode(-75527551), record);
        stream.AddChangingHandler(new FrameHandler(OnChanging));
    }

    protected void LoadData()
    {
        if (this.fileData == null)
        {
            // The whole file at fileName, the full path given to the constructor, is read and
            // compressed. Its length is cast to int.
            using (
                System.IO.FileStream file = new System.IO.FileStream(
                    this.fileName,
                    System.IO.FileMode.Open,
                    System.IO.FileAccess.Read
                )
            )
            {
                System.IO.BinaryReader reader = new System.IO.BinaryReader(file);
                FlateCodec codec = new FlateCodec(CompressionLevel2.Best);
                this.fileData = codec.Encode(reader.ReadBytes((int)file.Length));
                reader.Close();
                this.dataEncoded = true;
            }
        }
        else if (!this.dataEncoded)
        {
            FlateCodec codec = new FlateCodec(CompressionLevel2.Best);
            this.fileData = codec.Encode(this.fileData);
            this.dataEncoded = true;
        }

        // Clearing first makes each call replace the content rather than append to it, including
        // the raw bytes written by the stream constructor.
        this.stream.ClearContent();
        this.stream.SetNew(false);
        if (this.fileData != null)
        {
            this.stream.GetStream().Write(this.fileData, 0, this.fileData.Length);
            // Both branches above leave the data encoded, so the decode filter is always named.
            this.stream.SetFilterName(StringResolver.Decode(-75501101));

            // The record receives the compressed length.
            this.record.SetVersion(this.fileData.Length);
        }
    }

    private void OnChanging(object sender, ContextEventArgs2 e)
    {
        this.LoadData();
    }

    /// <summary>
    /// Splits on both backslash and slash and returns the last part. A path that ends in a
    /// separator gives an empty string.
    /// </summary>
    private string GetLastSegment(string path)
    {
        char[] separators = new char[] { '\\', '/' };
        return path.Split(separators)[path.Split(separators).Length - 1];
    }
}
