/*
 * Holds named string values for a custom XML resource and keeps three stores in step: the XML
 * section for each key, the local _values dictionary, and the owning writer's custom properties.
 * The indexer setter writes all three, while the getter reads only the XML section. RemoveEntry
 * clears all three, but only when the XML node was actually removed. The constructor validates the
 * name and id and stores them before calling ApplyChanges.
 */
using System;
using System.Collections.Generic;
using System.Xml;

/// <summary>
/// Custom configuration resource with named values.
/// </summary>
internal sealed class ConfigurationItem : XmlResourceBase
{
    private string _name;
    private string _id;
    /// <summary>
    /// Set from the writer before the null checks; the indexer setter uses it to reach the options.
    /// </summary>
    internal PdfaMetadataWriter owner;
    private Dictionary<string, string> _values = new Dictionary<string, string>();

    public ConfigurationItem(PdfaMetadataWriter writer, string name, string id) : base(writer)
    {
        owner = writer;
        if (name == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75955824));
        }
        if (id == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75955793));
        }
        _name = name;
        _id = id;
        ApplyChanges();
    }

    public string this[string key]
    {
        get
        {
            // Reads the XML section, not _values, so the two can differ after SetValues replaces
            // the dictionary.
            return GetSection(key).Value();
        }
        set
        {
            GetSection(key).SetValue(value);
            _values[key] = value;
            if (owner.GetOptions() != null)
            {
                // Skipped when the writer has no options, so only the XML and the dictionary are
                // updated.
                owner.GetOptions().SetCustomProperty(key, value);
            }
        }
    }

    internal Dictionary<string, string> GetValues()
    {
        return _values;
    }

    internal void SetValues(Dictionary<string, string> values)
    {
        // Replaces the dictionary reference itself, so later writes through the indexer go into
        // the instance passed in.
        _values = values;
    }

    internal bool HasValue(string value)
    {
        if (value == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75525835));
        }
        // Searches the stored values, not the keys.
        return _values.ContainsValue(value);
    }

    public override SchemaKind CreateRoot()
    {
        return SchemaKind.Custom;
    }

    protected override string GetResourceName()
    {
        return _name;
    }

    protected override string GetResourceId()
    {
        return _id;
    }

    protected override XmlElement CreateElement()
    {
        XmlElement element = null;
        if (_name != null)
        {
            element = base.CreateElement();
        }
        return element;
    }

    internal void RemoveEntry(string key)
    {
        if (key == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75955782));
        }
        // The result of RemoveNode gates everything below, so a key with no node leaves the
        // dictionary and the custom properties untouched.
        if (GetSection(key).RemoveNode())
        {
            _values.Remove(key);
            RemoveCachedSection(key);
            if (Document().GetOptions() != null)
            {
                // Removes the custom property only when the collection exists and contains the
                // key.
                if (Document().GetOptions().GetCustomProperties() != null && Document().GetOptions().GetCustomProperties().Contains(key))
                {
                    Document().GetOptions().GetCustomProperties().Remove(key);
                }
            }
        }
    }

    internal void LoadValue(string prefix)
    {
        IndexPrefixes(prefix);
    }

    internal void ResetValues()
    {
        FlushImports();
    }
}
