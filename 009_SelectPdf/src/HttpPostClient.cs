/*
 * Sends a byte array to one endpoint as a single HTTP/1.1 POST and returns the response body as
 * bytes. The constructors and setters only store settings, and PostData reads them on each call,
 * so a change applies to the next request. An optional user name and password become a Base64
 * credential header, and a positive timeout limits both the request and stream reads. Every
 * failure leaves as a plain Exception that wraps the original one.
 */
using System;
using System.IO;
using System.Net;
using System.Text;

internal sealed class HttpPostClient
{
    // -------------------------------------------
    // CLASS VARIABLES
    // -------------------------------------------

    private Uri endpoint;
    private string userName;
    private string password;
    /// <summary>
    /// Seconds. Zero or negative keeps the framework's default timeouts.
    /// </summary>
    private int timeoutSeconds;

    // -------------------------------------------
    // CLASS CONSTRUCTORS
    // -------------------------------------------

    public HttpPostClient(Uri endpoint)
    {
        // Every constructor chains here and the setter repeats the check, so the endpoint is never
        // null.
        if (endpoint == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75927523));
        }
        this.endpoint = endpoint;
    }

    public HttpPostClient(Uri endpoint, string userName, string password) : this(endpoint)
    {
        this.userName = userName;
        this.password = password;
    }

    public HttpPostClient(Uri endpoint, string userName, string password, int timeoutSeconds) : this(endpoint, userName, password)
    {
        this.timeoutSeconds = timeoutSeconds;
    }

    // -------------------------------------------
    // GETTERS/SETTERS
    // -------------------------------------------

    public Uri Endpoint()
    {
        return endpoint;
    }
    public void Endpoint(Uri value)
    {
        if (value == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75927511));
        }
        endpoint = value;
    }

    public string UserName()
    {
        return userName;
    }
    public void UserName(string value)
    {
        userName = value;
    }

    public string Password()
    {
        return password;
    }
    public void Password(string value)
    {
        password = value;
    }

    public int TimeoutSeconds()
    {
        return timeoutSeconds;
    }
    public void TimeoutSeconds(int value)
    {
        timeoutSeconds = value;
    }

    /// <summary>
    /// data must not be null, since its Length is read at once. Returns the full body of a 200
    /// response, and undoes Base64 when the response names a matching content encoding.
    /// </summary>
    internal byte[] PostData(byte[] data)
    {
        HttpWebRequest request = (HttpWebRequest)WebRequest.Create(endpoint.ToString());
        request.ProtocolVersion = HttpVersion.Version11;
        request.ContentLength = data.Length;
        if (timeoutSeconds > 0)
        {
            // Converts seconds to milliseconds, e.g. 30 becomes 30000. The value is applied to the
            // whole request and to each stream read or write.
            request.Timeout = timeoutSeconds * 0x3e8;
            request.ReadWriteTimeout = timeoutSeconds * 0x3e8;
        }
        request.ContentType = StringResolver.Decode(-75927494);
        request.Method = StringResolver.Decode(-75934283);
        // A null or empty user name sends no credentials at all, even when a password is set. A
        // null password is joined as an empty string.
        if (!string.IsNullOrEmpty(userName))
        {
            string credentials = userName + StringResolver.Decode(-75686886) + password;
            credentials = Convert.ToBase64String(Encoding.UTF8.GetBytes(credentials));
            request.Headers[StringResolver.Decode(-75927080)] = StringResolver.Decode(-75927060) + credentials;
        }
        try
        {
            Stream requestStream = request.GetRequestStream();
            try
            {
                requestStream.Write(data, 0, data.Length);
            }
            finally
            {
                requestStream.Close();
            }
        }
        catch (Exception ex)
        {
            // Failures while connecting or sending the body are wrapped with the endpoint and the
            // original message.
            throw new Exception(StringResolver.Decode(-75927047) + endpoint.ToString() + StringResolver.Decode(-75687369) + ex.Message, ex);
        }
        HttpWebResponse response;
        try
        {
            response = (HttpWebResponse)request.GetResponse();
        }
        catch (WebException ex)
        {
            HttpStatusCode? statusCode = null;
            // Only an HTTP response carries a status code. Errors that arrive without one leave
            // the status text empty.
            if (ex.Response is HttpWebResponse)
            {
                statusCode = ((HttpWebResponse)ex.Response).StatusCode;
            }
            string statusText = string.Empty;
            if (statusCode.HasValue)
            {
                statusText = StringResolver.Decode(-75927205) + ((int)statusCode.Value).ToString() + StringResolver.Decode(-75665965) + statusCode.Value.ToString() + StringResolver.Decode(-75670783);
            }
            throw new Exception(StringResolver.Decode(-75927122) + statusText + StringResolver.Decode(-75687369) + ex.Message, ex);
        }
        // Any other success code, such as 201 or 204, is also rejected.
        if (response.StatusCode != HttpStatusCode.OK)
        {
            response.Close();
            throw new Exception(StringResolver.Decode(-75927211) + (response.StatusCode).ToString());
        }
        MemoryStream content = new MemoryStream();
        byte[] chunk = new byte[1024];
        int read;
        string contentEncoding;
        try
        {
            Stream responseStream = response.GetResponseStream();
            try
            {
                while ((read = responseStream.Read(chunk, 0, chunk.Length)) > 0)
                {
                    content.Write(chunk, 0, read);
                }
                // The encoding header is read before the response is closed.
                contentEncoding = response.ContentEncoding;
            }
            finally
            {
                responseStream.Close();
            }
        }
        finally
        {
            response.Close();
        }
        byte[] result = content.ToArray();
        if ((!string.IsNullOrEmpty(contentEncoding)) && (contentEncoding.Equals(StringResolver.Decode(-75927269), StringComparison.InvariantCultureIgnoreCase)))
        {
            // The body is treated as ASCII Base64 text. Malformed text makes FromBase64String
            // throw FormatException.
            result = Convert.FromBase64String(Encoding.ASCII.GetString(result));
        }
        return result;
    }
}
