/*
 * A JSON record carrying one browser context id, which is read and written through
 * ContextIdConverter during serialization.
 */
using System.Text.Json.Serialization;

internal sealed class BrowserContextInfo
{
    [JsonConverter(typeof(ContextIdConverter))]
    public string BrowserContextId
    {
        get
        {
            return this.browserContextId;
        }
        set
        {
            this.browserContextId = value;
        }
    }

    private string browserContextId;
}
