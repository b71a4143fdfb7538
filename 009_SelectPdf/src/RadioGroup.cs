/*
 * Models a PDF radio-button field as a PropertyNode whose item collection and selection are
 * mirrored into its property dictionary. The collection is created lazily and registered in the
 * properties on first use; selecting an index writes that item's label under two property keys.
 * Nothing is selected at first, since the index starts at -1.
 */
using System;

/// <summary>Basic radio set.</summary>
internal sealed class RadioGroup : PropertyNode
{
    /// <summary>Constructor.</summary>
    public RadioGroup(DocumentCanvas canvas, string name) : base(canvas, name)
    {
        // OR-ing in ControlStyle.Radio keeps any flags the base constructor already set.
        SetExportFlags(GetExportFlags() | ControlStyle.Radio);
        GetProperties().arpu(StringResolver.Decode(-75618882), (PdfObject2)new PdfName(StringResolver.Decode(-75577211)));
    }

    /// <summary>Used index.</summary>
    public int GetSelectedIndex()
    {
        return _selectedIndex;
    }

    public void SetSelectedIndex(int value)
    {
        // Calling GetItems here also ensures _items exists before it is indexed below; with three
        // items, 0 to 2 are accepted while -1 or 3 throw.
        if (value < 0 || value >= GetItems().adqr())
        {
            throw new ArgumentOutOfRangeException(StringResolver.Decode(-75578251));
        }

        // Re-selecting the current index does nothing, so the properties are written only on an
        // actual change.
        if (_selectedIndex != value)
        {
            _selectedIndex = value;
            CheckableItem item = _items[_selectedIndex];
            GetProperties().arpq(StringResolver.Decode(-75685825), item.GetLabel());
            GetProperties().arpq(StringResolver.Decode(-75564225), item.GetLabel());
        }
    }

    /// <summary>Gets the label of the current radio item.</summary>
    public string GetSelectedText()
    {
        return _items[_selectedIndex].GetLabel();
    }

    public void SetSelectedText(string value)
    {
        if (value == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75578343));
        }

        // This renames the selected item in place; it does not change which item is selected.
        CheckableItem item = _items[_selectedIndex];
        if (item.GetLabel() != value)
        {
            item.SetLabel(value);
        }
    }

    /// <summary>Gets current radio item.</summary>
    public CheckableItem GetSelectedItem()
    {
        CheckableItem result = null;
        // Returns null while nothing is selected; any other index passed the range check when set,
        // so _items already exists.
        if (_selectedIndex != -1)
        {
            result = _items[_selectedIndex];
        }

        return result;
    }

    /// <summary>Radio list.</summary>
    public ItemCollection6 GetItems()
    {
        if (_items == null)
        {
            _items = new ItemCollection6(this);
            GetProperties().arpp(StringResolver.Decode(-75619268), (ISource)_items);
        }

        return _items;
    }

    internal override void Initialize()
    {
        // The count is read once before the loop, and each item's own Initialize runs in index
        // order.
        for (int index = 0, count = GetItems().adqr(); index < count; index++)
        {
            GetItems()[index].Initialize();
        }
    }

    /// <summary>Radio item list.</summary>
    private ItemCollection6 _items;
    /// <summary>Currently selected radio item.</summary>
    private int _selectedIndex = -1;
}
