/// <summary>
/// Static pass-throughs that build an image source from a System.Drawing image, and colour brushes
/// by default, from a colour source or from two strings.
/// </summary>
internal sealed class ImageLoader
{
    public static ImageSource CreateFromImage(System.Drawing.Image image)
    { return ImageSourceFactory.FromImage(image); }

    public static ColorBrush CreateDefault()
    { return ContentSource.CreateDefaultHandle(); }

    public static ColorBrush CreateFromSource(ColorSource source)
    { return ContentSource.CreateFromSource(source); }

    public static ColorBrush CreateFromPaths(string first, string second)
    { return ContentSource.CreateFromNames(first, second); }
}
