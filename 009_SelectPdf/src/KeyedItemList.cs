/*
 * Returns the first converter, in list order, whose Matches accepts the byte, or null.
 */
using System.Collections.Generic;
internal sealed class KeyedItemList : System.Collections.Generic.List<ConverterBase2>
{
	public ConverterBase2 FindMatch(byte attribute)
	{
		foreach (ConverterBase2 item in this)
		{
			if (item.Matches(attribute))
			{
				return item;
			}
		}
		return null;
	}
}
