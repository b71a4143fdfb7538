/*
 * Writes an HttpMethod as a JSON string of its name, and reads one back by constructing it from
 * that string.
 */
using System.Net.Http;
using System.Text.Json;
using System.Text.Json.Serialization;

internal sealed class HttpMethodConverter : JsonConverter<HttpMethod>
{
    public override bool CanConvert(System.Type objectType) => typeof(HttpMethod).IsAssignableFrom(objectType);

    public override HttpMethod Read(ref Utf8JsonReader reader, System.Type typeToConvert, JsonSerializerOptions options)
        => new HttpMethod(reader.GetString() ?? string.Empty);

    public override void Write(Utf8JsonWriter writer, HttpMethod value, JsonSerializerOptions options)
    {
        // A null method writes nothing.
        if (value != null)
        {
            writer?.WriteStringValue(value.ToString());
        }
    }
}
