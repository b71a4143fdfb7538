/*
 * Keeps a name-keyed table of FieldDescriptor objects in step with the PDF dictionary that holds
 * them. A new cache writes one fixed name entry into a fresh dictionary. A cache built from an
 * existing dictionary walks its entries, resolves inline or referenced sub-dictionaries and
 * indexes each one by its label. AddPage and RemovePage change the table and the dictionary
 * together, and ISource.Provide hands out the dictionary itself.
 */
using System.Collections.Generic;

public sealed class PageCache : ISource
{
    private FieldDescriptor current;
    private PropertyBag3 dictionary = new PropertyBag3();
    private Dictionary<string, FieldDescriptor> entries = new Dictionary<string, FieldDescriptor>();

    public PageCache()
    {
        InitializeType();
    }

    internal PageCache(PropertyBag3 source)
    {
        dictionary = new PropertyBag3();
        entries = new Dictionary<string, FieldDescriptor>();
        dictionary = source;
        if (dictionary == null)
            return;
        foreach (KeyValuePair<PdfName, PdfObject2> entry in dictionary.GetEntries())
        {
            // Skips the one entry stored under the same resolved name that InitializeType writes,
            // so that value is never read as a field.
            if (!(entry.Key.GetName() == StringResolver.Decode(-75527449)))
            {
                PropertyBag3 fieldDictionary = null;
                // A field may be stored inline or behind an indirect reference; any other value
                // resolves to null and is ignored.
                if (dictionary[entry.Key] is PropertyBag3)
                    fieldDictionary = dictionary[entry.Key] as PropertyBag3;
                else if (dictionary[entry.Key] is ValueReference)
                    fieldDictionary = (dictionary[entry.Key] as ValueReference).GetValue() as PropertyBag3;

                if (fieldDictionary != null)
                {
                    // Dictionary.Add throws on a repeated key, so two field dictionaries with the
                    // same label make this constructor fail.
                    current = new FieldDescriptor(fieldDictionary);
                    if (current != null)
                        entries.Add(current.Label(), current);
                }
            }
        }
    }

    public string[] GetPageNames()
    {
        string[] array = new string[entries.Count];
        entries.Keys.CopyTo(array, 0);
        return array;
    }

    public void AddPage(FieldDescriptor field)
    {
        if (entries.ContainsKey(field.Label()))
            return;
        // A label already present in the PDF dictionary but not in the table is left alone, so
        // neither side is overwritten.
        if (!dictionary.ContainsKey2(field.Label()))
        {
            entries.Add(field.Label(), field);
            dictionary.SetWrapped(field.Label(), field);
        }
    }

    /// <summary>
    /// Removes only when the name is in both the table and the dictionary; otherwise nothing
    /// changes.
    /// </summary>
    public void RemovePage(string name)
    {
        if (!entries.ContainsKey(name))
            return;
        if (dictionary.ContainsKey2(name))
        {
            entries.Remove(name);
            dictionary.Remove(name);
        }
    }

    public Dictionary<string, FieldDescriptor> GetEntries()
    {
        // Returns the live table, not a copy; changes made through it do not reach the PDF
        // dictionary.
        return entries;
    }

    private void InitializeType()
    {
        dictionary.SetEntry(StringResolver.Decode(-75527449), new PdfName(StringResolver.Decode(-75579424)));
    }

    PdfObject2 ISource.Provide()
    {
        return dictionary;
    }
}
