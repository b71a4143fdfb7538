/*
 * Carries a message identifier and its JSON payload to event handlers; both are set only inside
 * the assembly, and until then the payload is a default JsonElement.
 */
using System.Text.Json;

internal sealed class MessageEventArgs4 : global::System.EventArgs
{
    private string messageId;
    private global::System.Text.Json.JsonElement messageData;

    public string MessageID
    {
        get { return this.messageId; }
        internal set { this.messageId = value; }
    }

    public global::System.Text.Json.JsonElement MessageData
    {
        get { return this.messageData; }
        internal set { this.messageData = value; }
    }
}
