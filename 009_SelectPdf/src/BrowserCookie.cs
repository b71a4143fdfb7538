using System.Text.Json.Serialization;

/// <summary>
/// Carries one browser cookie for JSON exchange: its name, value, domain and path as strings, plus
/// optional security flags, expiry, same-site mode, priority, source scheme and partition key.
/// </summary>
internal sealed class BrowserCookie
{
    private string name;
    private string value;
    private string domain;
    private string path;
    /// <summary>
    /// These fields are nullable so a property missing from the JSON stays null instead of reading
    /// as false, zero or the first enum value.
    /// </summary>
    private bool? secure;
    private bool? httpOnly;
    private SameSiteMode? sameSite;
    private double? expires;
    private CookiePriority? priority;
    private CookieSourceScheme? sourceScheme;
    private FrameOriginKey partitionKey;

    public string Name
    {
        get => this.name;
        set => this.name = value;
    }

    public string Value
    {
        get => this.value;
        set => this.value = value;
    }

    public string Domain
    {
        get => this.domain;
        set => this.domain = value;
    }

    public string Path
    {
        get => this.path;
        set => this.path = value;
    }

    public bool? Secure
    {
        get => this.secure;
        set => this.secure = value;
    }

    public bool? HttpOnly
    {
        get => this.httpOnly;
        set => this.httpOnly = value;
    }

    public SameSiteMode? SameSite
    {
        get => this.sameSite;
        set => this.sameSite = value;
    }

    public double? Expires
    {
        get => this.expires;
        set => this.expires = value;
    }

    public CookiePriority? Priority
    {
        get => this.priority;
        set => this.priority = value;
    }

    public CookieSourceScheme? SourceScheme
    {
        get => this.sourceScheme;
        set => this.sourceScheme = value;
    }

    /// <summary>
    /// PartitionKeyConverter, rather than the default serializer behavior, reads and writes the
    /// JSON form of this property.
    /// </summary>
    [JsonConverter(typeof(PartitionKeyConverter))]
    public FrameOriginKey PartitionKey
    {
        get => this.partitionKey;
        set => this.partitionKey = value;
    }
}
