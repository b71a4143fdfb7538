/// <summary>
/// Defines data certificate info.
/// </summary>
internal sealed class CertificateInfo2
{
    private string subjectName;

    private string issuer;

    /// <summary>
    /// The validity bounds are kept as raw long values, and nothing requires ValidFrom to come
    /// before ValidTo.
    /// </summary>
    private long validFrom;

    private long validTo;

    private string protocol;

    /// <summary>
    /// The array is stored and returned by reference, so a change made through the caller's array
    /// or through the property is seen by both.
    /// </summary>
    private string[] subjectAlternativeNames;

    /// <summary>
    /// Assigns through the properties, which only store the values. No argument is checked, so
    /// nulls are kept as given.
    /// </summary>
    public CertificateInfo2(string subjectName, string issuer, long validFrom, long validTo, string protocol, string[] alternativeNames)
    {
        this.SubjectName = subjectName;
        this.Issuer = issuer;
        this.ValidFrom = validFrom;
        this.ValidTo = validTo;
        this.Protocol = protocol;
        this.SubjectAlternativeNames = alternativeNames;
    }

    public string SubjectName
    {
        get
        {
            return this.subjectName;
        }
        set
        {
            this.subjectName = value;
        }
    }

    public string Issuer
    {
        get
        {
            return this.issuer;
        }
        set
        {
            this.issuer = value;
        }
    }

    public long ValidFrom
    {
        get
        {
            return this.validFrom;
        }
        set
        {
            this.validFrom = value;
        }
    }

    public long ValidTo
    {
        get
        {
            return this.validTo;
        }
        set
        {
            this.validTo = value;
        }
    }

    public string Protocol
    {
        get
        {
            return this.protocol;
        }
        set
        {
            this.protocol = value;
        }
    }

    public string[] SubjectAlternativeNames
    {
        get
        {
            return this.subjectAlternativeNames;
        }
        set
        {
            this.subjectAlternativeNames = value;
        }
    }
}
