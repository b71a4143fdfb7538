/// <summary>
/// Holds export settings as plain read-write properties: an output path, an overwrite flag, a
/// format string, a crop region and a set of numeric options. The flag and the numeric options are
/// nullable, so null marks a setting left unset, distinct from zero or false. No property
/// validates, converts or supplies a default, so every reader must handle null and out-of-range
/// values itself.
/// </summary>
internal sealed class ExportOptions
{
    private string path;
    private bool? overwrite;
    private string format;
    private CropRegion crop;
    private decimal? scale;
    private decimal? speed;
    private int? fps;
    private double? loop;
    private int? delay;
    private int? quality;
    private int? colors;
    private string ffmpegPath;

    public string Path
    {
        get { return path; }
        set { path = value; }
    }

    public bool? Overwrite
    {
        get { return overwrite; }
        set { overwrite = value; }
    }

    public string Format
    {
        get { return format; }
        set { format = value; }
    }

    public CropRegion Crop
    {
        get { return crop; }
        set { crop = value; }
    }

    public decimal? Scale
    {
        get { return scale; }
        set { scale = value; }
    }

    public decimal? Speed
    {
        get { return speed; }
        set { speed = value; }
    }

    public int? Fps
    {
        get { return fps; }
        set { fps = value; }
    }

    public double? Loop
    {
        get { return loop; }
        set { loop = value; }
    }

    public int? Delay
    {
        get { return delay; }
        set { delay = value; }
    }

    public int? Quality
    {
        get { return quality; }
        set { quality = value; }
    }

    public int? Colors
    {
        get { return colors; }
        set { colors = value; }
    }

    public string FfmpegPath
    {
        get { return ffmpegPath; }
        set { ffmpegPath = value; }
    }
}
