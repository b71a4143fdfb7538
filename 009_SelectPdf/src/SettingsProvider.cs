/*
 * Holds document information entries as strings in a dictionary, mirrored into a PropertyBag3 that
 * it hands out as its ISource object. Built from an existing bag, it copies every entry except one
 * reserved name, keeping text values as text and numeric values as their float written as a
 * string. Set and Remove change both stores together, and snapshots are built from the string
 * dictionary.
 */
using System;
using System.Collections.Generic;

#nullable disable

public sealed class SettingsProvider : ISource
{
    private PropertyBag3 properties;
    Dictionary<string, string> values = new Dictionary<string, string>();

    public SettingsProvider() { CreateProperties(); }

    internal SettingsProvider(PropertyBag3 source)
    {
        if (properties == null)
        {
            properties = source;
            foreach (KeyValuePair<PdfName, PdfObject2> kp in source.GetEntries())
                if (kp.Key.GetName() != StringResolver.Decode(-75527449))
                {
                    if (kp.Value is TextValue) values.Add(kp.Key.GetName(), (kp.Value as TextValue).acky());
                    else if (kp.Value is NumericValue) values.Add(kp.Key.GetName(), (kp.Value as NumericValue).FloatValue().ToString());
                }
        }
    }

    public string[] GetKeys()
    {
        string[] s = new string[values.Count];
        values.Keys.CopyTo(s, 0);
        return s;
    }

    internal SettingsMap BuildSnapshot()
    {
        // Each call builds a new map object from the current pairs.
        SettingsMap snapshot = new SettingsMap();
        foreach (KeyValuePair<string, string> kp in values)
            snapshot.Add(kp.Key, kp.Value);
        return snapshot;
    }

    private void CreateProperties()
    {
        properties = new PropertyBag3();
        properties.SetEntry(StringResolver.Decode(-75527449), new PdfName(StringResolver.Decode(-75579454)));
    }

    public void Set(string key, string value)
    {
        // A new key is added to both stores and a key already in both is updated in both; a key
        // that only the dictionary holds, such as the reserved entry, is left unchanged.
        if (values.ContainsKey(key) || !properties.ContainsKey2(key))
        {
            values[key] = value;
            properties.SetEntry(key, new TextValue(value));
        }
    }

    public void Remove(string key)
    {
        // A key is removed only when both stores have it.
        if (values.ContainsKey(key) && properties.ContainsKey2(key))
        {
            values.Remove(key);
            properties.Remove(key);
        }
    }

    public SettingsMap GetSnapshot() { return BuildSnapshot(); }

    PdfObject2 ISource.Provide() { return properties; }
}
