/*
 * Holds certificate details as plain values: subject name, issuer, ValidFrom and ValidTo bounds as
 * longs, protocol and subject alternative names. The constructor sets every value through the
 * properties, and all setters stay open, so instances can be changed later.
 */
#nullable enable
internal sealed class CertificateInfo
{
    private string subjectName;
    private string issuer;
    private long validFrom;
    private long validTo;
    private string protocol;
    private string[] subjectAlternativeNames;

    /// <summary>
    /// No argument is checked; null strings or a null array are stored as they are.
    /// </summary>
    public CertificateInfo(string subjectName, string issuer, long validFrom, long validTo, string protocol, string[] subjectAlternativeNames)
    {
        SubjectName = subjectName;
        Issuer = issuer;
        ValidFrom = validFrom;
        ValidTo = validTo;
        Protocol = protocol;
        // The array is stored as given, not copied, so later changes to the caller's array show
        // through SubjectAlternativeNames.
        SubjectAlternativeNames = subjectAlternativeNames;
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
