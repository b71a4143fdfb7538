/// <summary>
/// Lazily created shared factory whose methods each return a new PdfDocument3, opened from a path,
/// from a path with a key, or from a stream, passing the arguments through unchanged.
/// </summary>
internal sealed class DocumentFactory
{
    private static DocumentFactory instance;
    private static readonly object syncRoot = new object();

    public static DocumentFactory GetInstance()
    {
        if (instance == null)
        {
            lock (syncRoot)
            {
                if (instance == null)
                {
                    instance = new DocumentFactory();
                }
            }
        }
        return instance;
    }

    public PdfDocument3 Create(string path)
    {
        return new PdfDocument3(path);
    }

    public PdfDocument3 CreateWithKey(string path, string key)
    {
        return new PdfDocument3(path, key);
    }

    public PdfDocument3 CreateFromStream(global::System.IO.Stream stream)
    {
        return new PdfDocument3(stream);
    }
}
