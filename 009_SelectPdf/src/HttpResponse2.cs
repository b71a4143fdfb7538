/*
 * Holds a web response's raw body bytes, header map, content type and optional status code. Body
 * is a UTF-8 text view over those same bytes.
 */
using System.Text;

internal sealed class HttpResponse2
{
    byte[] bodyData; System.Collections.Generic.Dictionary<string, object> headers; string contentType; System.Net.HttpStatusCode? status;

    public string Body
    {
        // Body has no storage of its own: every read decodes BodyData and every write replaces it,
        // so the two never disagree.
        get => Encoding.UTF8.GetString(BodyData);
        set => BodyData = Encoding.UTF8.GetBytes(value);
    }

    public byte[] BodyData
    {
        get => this.bodyData;
        set => this.bodyData = value;
    }

    public System.Collections.Generic.Dictionary<string, object> Headers
    {
        get => this.headers;
        set => this.headers = value;
    }

    public string ContentType
    {
        get => this.contentType;
        set => this.contentType = value;
    }

    public System.Net.HttpStatusCode? Status
    {
        get => this.status;
        set => this.status = value;
    }
}
