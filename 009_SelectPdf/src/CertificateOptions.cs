/// <summary>
/// Holds certificate subject name settings plus a retry count and a timeout in seconds, both 20 by
/// default. The subject fields start null until set. Every setter stores its value exactly as
/// given, with no checks, so null, empty, negative or zero values pass through unchanged. Nothing
/// in the class reads the values itself; they reach other code only through the getters, so any
/// validation or defaulting must happen where they are used.
/// </summary>
sealed class CertificateOptions
{
    private string commonName;
    private string organization;
    private string organizationalUnit;
    private string locality;
    private string country;
    private string emailAddress;
    private int retryCount = 20;
    private int timeoutSeconds = 20;

    public CertificateOptions()
    {
    }

    public string GetCommonName()
    {
        return commonName;
    }

    public void SetCommonName(string value)
    {
        commonName = value;
    }

    public string GetOrganization()
    {
        return organization;
    }

    public void SetOrganization(string value)
    {
        organization = value;
    }

    public string GetOrganizationalUnit()
    {
        return organizationalUnit;
    }

    public void SetOrganizationalUnit(string value)
    {
        organizationalUnit = value;
    }

    public string GetLocality()
    {
        return locality;
    }

    public void SetLocality(string value)
    {
        locality = value;
    }

    public string GetCountry()
    {
        return country;
    }

    public void SetCountry(string value)
    {
        country = value;
    }

    public string GetEmailAddress()
    {
        return emailAddress;
    }

    public void SetEmailAddress(string value)
    {
        emailAddress = value;
    }

    public int GetRetryCount()
    {
        return retryCount;
    }

    public void SetRetryCount(int value)
    {
        retryCount = value;
    }

    public int GetTimeoutSeconds()
    {
        return timeoutSeconds;
    }

    public void SetTimeoutSeconds(int value)
    {
        timeoutSeconds = value;
    }
}
