/*
 * Parse exception that carries a selector string alongside its message, exposed read-only through
 * Selector.
 */
using System;

[Serializable]
internal sealed class SelectorMessage : ParseException
{
    private readonly string selector;

    public SelectorMessage(string message, string selector) : base(message)
    {
        this.selector = selector;
    }

    public string Selector
    {
        get
        {
            return selector;
        }
    }
}
