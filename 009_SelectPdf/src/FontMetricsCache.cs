/*
 * Caches font data in dictionaries keyed by Font or string, and sorts linked items into groups
 * where an item belongs to the first group whose first member it Connects to. AddItem, Contains,
 * CountOf and RemoveItem all find the group through FindGroup, so matching only ever tests group
 * heads. Empty groups are pruned during searches and removals, and Clear7 resets the groups and
 * all three dictionaries together.
 */
using System.Runtime.CompilerServices;
using System.Collections.Generic;
using System.Drawing;

internal sealed class FontMetricsCache
{

	private List<List<object>> groups;

	/// <summary>
	/// Not created by the constructor; GetFontIds creates it on first use, so other members should
	/// reach it through that method.
	/// </summary>
	private Dictionary<Font, int> fontIds;

	private Dictionary<Font, byte[]> fontBytes;

	private Dictionary<string, MeasuredText> fontLookup;

	public FontMetricsCache()
	{
		this.groups = new List<List<object>>();
		this.fontBytes = new Dictionary<Font, byte[]>();
		this.fontLookup = new Dictionary<string, MeasuredText>();
	}

	internal Dictionary<Font, int> GetFontIds()
	{
		Dictionary<Font, int> dictionary = this.fontIds;
		Dictionary<Font, int> result;
		checked
		{
			if (dictionary == null)
			{
				Dictionary<Font, int> dictionary2 = new Dictionary<Font, int>();
				this.fontIds = dictionary2;
			}
			result = this.fontIds;
		}
		return result;
	}

	internal Dictionary<Font, byte[]> GetFontBytes()
	{
		return this.fontBytes;
	}

	internal Dictionary<string, MeasuredText> GetFontLookup()
	{
		Dictionary<string, MeasuredText> dictionary = this.fontLookup;
		Dictionary<string, MeasuredText> result;
		checked
		{
			if (dictionary == null)
			{
				Dictionary<string, MeasuredText> dictionary2 = new Dictionary<string, MeasuredText>();
				this.fontLookup = dictionary2;
			}
			result = this.fontLookup;
		}
		return result;
	}

	private List<object> CreateGroup()
	{
		List<object> list = new List<object>();
		this.groups.Add(list);
		return list;
	}

	/// <summary>
	/// Returns the head of the group the item joins, or null when it starts a new one; for example,
	/// adding A and then B where B.Connect(A) is true returns null and then A. The item is appended
	/// even if already present, so repeats raise CountOf.
	/// </summary>
	public ILink AddItem(ILink item)
	{
		ILink link = null;
		List<object> list = this.FindGroup(item);
		if (list == null)
		{
			list = this.CreateGroup();
		}
		else if (list.Count > 0)
		{
			link = (ILink)list[0];
		}
		list.Add(item);
		return link;
	}

	/// <summary>
	/// Returns null for a null item or when no head connects; the first matching group in list
	/// order wins.
	/// </summary>
	private List<object> FindGroup(ILink item)
	{
		List<object> result;
		if (item == null)
		{
			result = null;
		}
		else
		{
			List<object> list = null;
			int num = 0;
			int count = this.groups.Count;
			checked
			{
				while (num < count)
				{
					if (this.groups.Count > 0)
					{
						List<object> list2 = this.groups[num];
						if (list2.Count > 0)
						{
							ILink link = (ILink)list2[0];
							if (item.Connect(link))
							{
								list = list2;
								break;
							}
						}
						else
						{
							this.RemoveGroup(list2);
						}
					}
					num++;
				}
				result = list;
			}
		}
		return result;
	}

	public bool Contains(ILink item)
	{
		bool result = false;
		if (item != null)
		{
			result = (this.FindGroup(item) != null);
		}
		return result;
	}

	public int CountOf(ILink item)
	{
		checked
		{
			int num = 0;
			if (item != null)
			{
				List<object> list = this.FindGroup(item);
				if (list != null)
				{
					num = list.Count;
				}
			}
			return num;
		}
	}

	/// <summary>
	/// A group emptied by the removal is dropped so later searches do not meet it.
	/// </summary>
	public void RemoveItem(ILink item)
	{
		checked
		{
			if (item != null)
			{
				List<object> list = this.FindGroup(item);
				if (list != null)
				{
					list.Remove(item);
					if (list.Count == 0)
					{
						this.RemoveGroup(list);
					}
				}
			}
		}
	}

	private void RemoveGroup(List<object> group)
	{
		checked
		{
			if (group != null)
			{
				this.groups.Remove(group);
			}
		}
	}

	/// <summary>
	/// fontLookup is cleared without a null check because the constructor always creates it.
	/// </summary>
	public void Clear7()
	{
		if (this.groups != null)
		{
			checked
			{
				int num = 0;
				int count = this.groups.Count;
				while (num < count)
				{
					this.groups[num].Clear();
					num++;
				}
				this.groups.Clear();
			}
		}
		if (this.fontIds != null)
		{
			this.fontIds.Clear();
		}
		if (this.fontBytes != null)
		{
			this.fontBytes.Clear();
		}
		this.fontLookup.Clear();
	}
}
