/*
 * Splits a qualified name at its first colon into a prefix and a body, or takes both parts as
 * given.
 */
using System;

internal sealed class PrefixedValue
{
    private string prefix;
    private string body;
    public PrefixedValue(string qualifiedName)
    {
        int separator = qualifiedName.IndexOf(':');
        // "a:b:c" gives prefix "a" and body "b:c"; with no colon the prefix is empty and the body
        // is the whole name.
        if (separator >= 0) {
            prefix = Extensions.Slice(qualifiedName, 0, separator);
            body = qualifiedName.Substring(separator + 1);
        }
        else {
            prefix = string.Empty;
            body = qualifiedName;
        }
    }

    public PrefixedValue(string prefix, string body)
    {
        this.prefix = prefix;
        this.body = body;
    }

    public bool HasPrefix()
    {
        PrefixedValue self = this;
        // The two-argument constructor can leave the prefix null, which counts as no prefix, as
        // does an empty one.
        if (self.prefix != null) {
            return self.prefix.Length > 0;
        }
        return false;
    }

    public string GetBody()
    {
        PrefixedValue self = this;
        return self.body;
    }

    public string GetPrefix()
    {
        PrefixedValue self = this;
        return self.prefix;
    }
}
