/// <summary>
/// Holds an ItemList3 value plus an optional ushort index. The constructor sets the index and turns
/// the enabled flag on only when it receives a non-null index. With a null index, index stays 0 and
/// enabled stays false, and nothing outside the class can change either.
/// </summary>
internal sealed class ContentSlot
{
    public ContentSlot(ItemList3 value, ushort? index)
	{
		SetValue(value);
		if (index.HasValue)
		{
			SetIndex(index.Value);
			SetEnabled(true);
		}
	}

    public ItemList3 GetValue()
	{
		return value;
	}

	private void SetValue(ItemList3 newValue)
	{
		value = newValue;
	}

	public ushort GetIndex()
	{
		return index;
	}

	private void SetIndex(ushort newIndex)
	{
		index = newIndex;
	}

	public bool GetEnabled()
	{
		return enabled;
	}

	private void SetEnabled(bool newEnabled)
	{
		enabled = newEnabled;
	}

	private ItemList3 value;

	private ushort index;

	private bool enabled;
}
