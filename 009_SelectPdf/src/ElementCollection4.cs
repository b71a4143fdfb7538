/// <summary>
/// Typed list of LocaleSelection items. The indexer returns null for an item of any other type.
/// Clone copies each LocaleSelection through its own Clone and silently drops items of other types,
/// so the copy may be shorter than the source.
/// </summary>
internal sealed class ElementCollection4 : ObjectList
{
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    [System.Runtime.CompilerServices.IndexerName("auzt")]
    public new LocaleSelection this[int index] => base[index] as LocaleSelection;

    internal int GetElementIndex(LocaleSelection item)
	{
        return IndexOfItem(item);
    }

    internal void AddElement(LocaleSelection item)
	{
        AddItem(item);
    }

    internal ElementCollection4 Clone()
	{
        ElementCollection4 copy = new ElementCollection4();
        for (int i = 0; i < GetItems().Count; i++)
		{
            if (GetItems()[i] is LocaleSelection)
			{
                copy.AddElement((GetItems()[i] as LocaleSelection).Clone());
            }
        }

        return copy;
    }
}
