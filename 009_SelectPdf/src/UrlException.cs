/*
 * A ParseException that also records a URL and, when one is present, appends it to the message
 * text.
 */
using System;

[global::System.Serializable]
internal sealed class UrlException : ParseException
{
    private readonly string url;

    public UrlException(string message, string url, global::System.Exception inner = null) : base(message, inner)
    {
        this.url = url;
    }

    /// <summary>
    /// Takes the URL from the inner exception only when it is itself a UrlException; otherwise Url
    /// stays null.
    /// </summary>
    public UrlException(string message, global::System.Exception inner) : base(message, inner)
    {
        this.url = (inner as UrlException)?.Url;
    }

    public override string Message
    {
        get
        {
            if (string.IsNullOrEmpty(this.Url))
                return base.Message;
            return base.Message + ". URL: \"" + this.Url + "\"";
        }
    }

    public string Url
    {
        get
        {
            return this.url;
        }
    }
}
