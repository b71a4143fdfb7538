/*
 * Exposes one cached XML element as three typed entries: two strings and a URI location, each kept
 * under its own fixed item name and reached through GetItem. Every setter rejects null with
 * ArgumentNullException before writing. Getters return whatever the item holds. Each getter and
 * setter pair uses the same item key, so a value written by one is read back by the other. The two
 * overrides give the element's name and namespace.
 */
using System;

internal sealed class JobEntry : CachedXmlElement
{
    public string GetFirstValue()
    {
        return this.GetItem(StringResolver.Decode(-75667581)).Value();
    }

    public void SetFirstValue(string value)
    {
        bool flag = value == null;
        if (flag)
        {
            throw new global::System.ArgumentNullException(StringResolver.Decode(-75528125));
        }
        this.GetItem(StringResolver.Decode(-75667581)).SetValue(value);
    }

    public string GetSecondValue()
    {
        return this.GetItem(StringResolver.Decode(-75951662)).Value();
    }

    public void SetSecondValue(string value)
    {
        bool flag = value == null;
        if (flag)
        {
            throw new global::System.ArgumentNullException(StringResolver.Decode(-75526030));
        }
        this.GetItem(StringResolver.Decode(-75951662)).SetValue(value);
    }

    public Uri GetLocation()
    {
        return this.GetItem(StringResolver.Decode(-75634114)).GetUri();
    }

    public void SetLocation(Uri value)
    {
        bool flag = value == null;
        if (flag)
        {
            throw new global::System.ArgumentNullException(StringResolver.Decode(-75940603));
        }
        this.GetItem(StringResolver.Decode(-75634114)).SetUri(value);
    }

    [global::System.Runtime.CompilerServices.SpecialName]
    protected override string ElementName()
    {
        return StringResolver.Decode(-75940589);
    }

    [global::System.Runtime.CompilerServices.SpecialName]
    protected override string ElementNamespace()
    {
        return StringResolver.Decode(-75940561);
    }

    /// <summary>
    /// Left empty, so committing the element runs no extra step in this class.
    /// </summary>
    protected override void OnCommitted()
    {
    }
}
