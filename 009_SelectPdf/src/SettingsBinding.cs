/*
 * Binds a PDF dictionary, resolved through the writer, and reads or replaces the value object
 * stored under one decoded key. The value object, the parent dictionary found under another key,
 * and a default item taken from the parent's entries are each resolved on first use and then
 * cached, so they are not re-read from the dictionary afterwards. Replacing the value through
 * ApplyNameFlag(true) marks the binding as changed. Refresh then stores the value again before
 * writing the dictionary to the output.
 */
using System;

/// <summary>
/// Wraps a PDF dictionary and gives access to its named value entry
/// </summary>
internal sealed class SettingsBinding : PdfObject
{
    /// <summary>
    /// The resolved dictionary, which is null if the writer does not return a NamedObjectTable.
    /// </summary>
    private NamedObjectTable store;
    private PdfWriter writer;
    private ObjectUri valueObject;
    /// <summary>
    /// Only SetValueObject sets this flag, and it tells Refresh to write valueObject back into the
    /// store.
    /// </summary>
    private bool valueChanged;
    private NamedObjectTable parentTable;
    private ObjectUri defaultItem;

    /// <summary>
    /// constructor
    /// </summary>
    /// <param name="writer">the writer that resolves the objects</param>
    /// <param name="source">the object that holds the dictionary</param>
    public SettingsBinding(PdfWriter writer, PdfObject source)
    {
        if (writer == null) throw new Exception(StringResolver.Decode(-75901179));
        if (source == null) throw new Exception(StringResolver.Decode(-75901179));
        this.writer = writer;
        this.store = this.writer.WriteObject(source) as NamedObjectTable;
    }

    #region Properties

    PdfConformance2 owner;
    public PdfConformance2 Owner
    {
        get
        {
            return this.owner;
        }
        set
        {
            this.owner = value;
        }
    }

    ColorMode2 layout;
    public ColorMode2 Layout
    {
        get
        {
            return this.layout;
        }
        set
        {
            this.layout = value;
        }
    }

    bool isEnabled = true;
    public bool IsEnabled
    {
        get
        {
            return this.isEnabled;
        }
        set
        {
            this.isEnabled = value;
        }
    }

    #endregion

    /// <summary>
    /// true if the value entry has a name
    /// </summary>
    /// <returns>true if the value entry has a name</returns>
    public bool HasName()
    {
        // The value counts as unnamed when its path equals the same decoded string that
        // ApplyNameFlag(false) writes, so HasName returns false after that call.
        return this.GetValueObject().GetPath() != StringResolver.Decode(-75576586);
    }

    /// <summary>
    /// sets the value entry to the default item or clears its name
    /// </summary>
    /// <param name="value">true to use the default item</param>
    public void ApplyNameFlag(bool value)
    {
        if (!value)
        {
            // The clearing branch edits the cached value object in place and leaves valueChanged
            // unset; only the true branch goes through SetValueObject.
            this.GetValueObject().SetPath(StringResolver.Decode(-75576586));
            return;
        }

        this.SetValueObject(this.GetDefaultItem());
    }

    /// <summary>
    /// searches the entries of the parent table for a named item
    /// </summary>
    /// <returns>the item or null</returns>
    public ObjectUri GetDefaultItem()
    {
        // After a match is cached, later calls return it without scanning again. If no entry has a
        // name, defaultItem stays null, the scan repeats on the next call, and ApplyNameFlag(true)
        // throws from SetValueObject.
        if (this.defaultItem == null && this.GetParentTable() != null)
        {
            foreach (FormEntry entry in this.writer.WriteObject(this.GetParentTable().GetItem(StringResolver.Decode(-75685673))) as NamedObjectTable)
            {
                // The loop has no break, so when several entries are named, the last one in
                // enumeration order becomes the default.
                if (entry.abii().GetPath() != StringResolver.Decode(-75576586))
                {
                    this.defaultItem = entry.abii();
                }
            }
        }

        return this.defaultItem;
    }

    #region Helpers

    internal NamedObjectTable GetStore()
    {
        return this.store;
    }

    private ObjectUri GetValueObject()
    {
        if (this.valueObject == null)
        {
            // The value is looked up under the same key that SetValueObject and Refresh write.
            this.valueObject = this.writer.WriteObject(this.store.GetItem(StringResolver.Decode(-75564402))) as ObjectUri;
        }

        return this.valueObject;
    }

    private void SetValueObject(ObjectUri value)
    {
        if (value == null)
            throw new Exception(StringResolver.Decode(-75892578));
        if (value.GetPath() == string.Empty)
            throw new Exception(StringResolver.Decode(-75892557));

        this.valueObject = value;
        this.store.SetNamed(StringResolver.Decode(-75564402), this.valueObject);

        this.valueChanged = true;
    }

    private NamedObjectTable GetParentTable()
    {
        if (this.parentTable == null)
        {
            // When the store has no entry under this key, parentTable stays null and null is
            // returned.
            PdfObject parent = this.store.GetItem(StringResolver.Decode(-75574937));

            if (parent != null)
            {
                this.parentTable = this.writer.WriteObject(parent) as NamedObjectTable;
            }
        }

        return this.parentTable;
    }

    /// <summary>
    /// checks if the dictionary holds a key
    /// </summary>
    /// <param name="key">the key</param>
    /// <returns>true if the key is present</returns>
    internal bool ContainsKey(string key)
    {
        return this.store.ContainsName(key);
    }
    #endregion

    public void Refresh(CompressingWriter output)
    {
        // Only a value set through SetValueObject is re-stored before writing; otherwise the store
        // is written as it is.
        if (this.valueChanged)
        {
            this.store.SetNamed(StringResolver.Decode(-75564402), this.valueObject);
        }

        this.store.WriteTo(output);
    }
}
