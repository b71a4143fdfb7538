/*
 * Stores named items in a primary dictionary, items, and mirrors most of them in a second
 * dictionary, secondaryItems, which callers can replace through SetSecondaryItems. The adding
 * methods turn a name into a key by appending a base suffix and, while that key is taken, a
 * growing counter between two further suffixes, so the same name can be stored many times. AddItem
 * also records each new key on rootContainer when one is set. Lookups by position follow the
 * dictionary's enumeration order, and removal only touches items, never secondaryItems.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;

public sealed class ItemCollection8 : IEnumerable
{
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private Dictionary<string, TextElement3> items;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	internal ItemNode2 rootContainer;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private Dictionary<string, TextElement3> secondaryItems = new Dictionary<string, TextElement3>();

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public ItemNode2 this[string key] {
		get {
			if (items.ContainsKey(key))
			{
				return items[key] as ItemNode2;
			}
			return null;
		}
		internal set {
			if (items.ContainsKey(key))
			{
				items[key] = value;
			}
		}
	}

	public ItemCollection8()
	{
		items = new Dictionary<string, TextElement3>();
	}

	internal Dictionary<string, TextElement3> GetSecondaryItems()
	{
		return secondaryItems;
	}

	internal void SetSecondaryItems(Dictionary<string, TextElement3> value)
	{
		secondaryItems = value;
	}

	/// <summary>
	/// Copies the values into a list in dictionary enumeration order and indexes that list, so an
	/// index outside 0..Count-1 throws ArgumentOutOfRangeException.
	/// </summary>
	internal TextElement3 GetItemAt(int index)
	{
		KeyValuePair<string, TextElement3> keyValuePair = default(KeyValuePair<string, TextElement3>);
		List<TextElement3> list = new List<TextElement3>();
		foreach (KeyValuePair<string, TextElement3> pair in items)
		{
			keyValuePair = pair;
			list.Add(keyValuePair.Value);
		}
		return list[index];
	}

	internal Dictionary<string, TextElement3> GetItems()
	{
		return items;
	}

	public int GetItemCount()
	{
		return items.Count;
	}

	internal string AddWithUniqueKey(ItemNode2 item)
	{
		// Collisions are checked against both dictionaries. When GetText returns null the key is
		// just the base suffix, items is skipped, and the Add to secondaryItems throws
		// ArgumentException if that key already exists.
		string text = item.GetText() + StringResolver.Decode(-75950779);
		if (item != null && item.GetText() != null && (items.ContainsKey(text) || GetSecondaryItems().ContainsKey(text)))
		{
			int num = 0;
			while (items.ContainsKey(text) || GetSecondaryItems().ContainsKey(text))
			{
				num++;
				// Counting starts at num=1 after the base key; if the base, num=1 and num=2 keys
				// are all taken, the loop settles on num=3.
				text = item.GetText() + StringResolver.Decode(-75684667) + num + StringResolver.Decode(-75684651);
			}
		}
		if (item != null && item.GetText() != null && !items.ContainsKey(text))
		{
			items.Add(text, item);
		}
		GetSecondaryItems().Add(text, item);
		return text;
	}

	internal void AddWithKey(ItemNode2 item, string key)
	{
		// A key already present in either dictionary makes the call do nothing, so duplicates are
		// dropped silently rather than reported.
		if (!items.ContainsKey(key) && !GetSecondaryItems().ContainsKey(key))
		{
			items.Add(key, item);
			GetSecondaryItems().Add(key, item);
		}
	}

	/// <summary>
	/// Unlike AddWithUniqueKey, only items is checked, so the returned key may already exist in
	/// secondaryItems.
	/// </summary>
	private string GetUniqueKey(string name)
	{
		string text = name + StringResolver.Decode(-75950779);
		if (items.ContainsKey(text))
		{
			int num = 0;
			while (items.ContainsKey(text))
			{
				num++;
				text = name + StringResolver.Decode(-75684667) + num + StringResolver.Decode(-75684651);
			}
		}
		return text;
	}

	internal void AddSecondaryWithKey(ItemNode2 item, string key)
	{
		if (!GetSecondaryItems().ContainsKey(key))
		{
			GetSecondaryItems().Add(key, item);
		}
	}

	internal void AddSecondary(ItemNode2 item)
	{
		string text = item.GetText() + StringResolver.Decode(-75950779);
		// On a collision the first block adds under the counted key and the second check then
		// finds it and skips; without a collision only the second block adds, so a non-null name
		// is added exactly once.
		if (item != null && item.GetText() != null && GetSecondaryItems().ContainsKey(text))
		{
			int num = 0;
			while (GetSecondaryItems().ContainsKey(text))
			{
				num++;
				text = item.GetText() + StringResolver.Decode(-75684667) + num + StringResolver.Decode(-75684651);
			}
			GetSecondaryItems().Add(text, item);
		}
		if (item != null && item.GetText() != null && !GetSecondaryItems().ContainsKey(text))
		{
			GetSecondaryItems().Add(text, item);
		}
	}

	/// <summary>
	/// MarkerItem is always rejected; items without a name are accepted only for the three types
	/// below, each keyed by its own default name, and anything else throws FontException.
	/// </summary>
	public void AddItem(TextElement3 item)
	{
		if (item is MarkerItem)
		{
			throw new FontException(StringResolver.Decode(-75951505));
		}
		if (item is LayoutContainer)
		{
			LayoutContainer container = item as LayoutContainer;
			if (container.GetText() != string.Empty)
			{
				string text = GetUniqueKey(container.GetText());
				if (rootContainer != null)
				{
					rootContainer.ChildNames.Add(text);
				}
				// The dictionary holds the result of container.Clone(), not the object passed in.
				// Container keys go to rootContainer.ChildNames, other items' keys to
				// rootContainer.anzo.
				items.Add(text, container.Clone() as TextElement3);
				return;
			}
			string text2 = GetUniqueKey(StringResolver.Decode(-75950315));
			if (rootContainer != null)
			{
				rootContainer.ChildNames.Add(text2);
			}
			items.Add(text2, container.Clone() as TextElement3);
		}
		else
		{
			if (item.GetText() != string.Empty)
			{
				string text3 = GetUniqueKey(item.GetText());
				if (rootContainer != null)
				{
					rootContainer.anzo.Add(text3);
				}
				// GetUniqueKey is called again rather than reusing text3; no write happens between
				// the two calls, so both give the same key.
				items.Add(GetUniqueKey(item.GetText()), item);
				return;
			}
			if (item is TextElement7)
			{
				string text4 = GetUniqueKey(StringResolver.Decode(-75951168));
				if (rootContainer != null)
				{
					rootContainer.anzo.Add(text4);
				}
				items.Add(text4, item);
				return;
			}
			if (item is LineAnnotation2)
			{
				string text5 = GetUniqueKey(StringResolver.Decode(-75731133));
				if (rootContainer != null)
				{
					rootContainer.anzo.Add(text5);
				}
				items.Add(text5, item);
				return;
			}
			throw new FontException(StringResolver.Decode(-75951146));
		}
	}

	public void RemoveItem(ItemNode2 item)
	{
		// The node is detached from its parent first, on both paths below.
		item.Node.ParentNode.RemoveChild(item.Node);
		// An item with a parent is removed from the parent's collection by the last dot-separated
		// part of FullName, so "a.b.c" removes key "c", and this collection is left unchanged.
		string[] array = item.FullName.Split('.');
		if (item.Parent != null)
		{
			item.Parent.Values.items.Remove(array[array.Length - 1]);
			return;
		}
		item.Node = null;
		if (!items.ContainsValue(item))
		{
			return;
		}
		// Matching keys are collected first because removing from a Dictionary while enumerating
		// it throws InvalidOperationException; every key mapped to the item is removed.
		List<string> keys = new List<string>();
		foreach (KeyValuePair<string, TextElement3> pair in items)
		{
			if (pair.Value == item)
			{
				keys.Add(pair.Key);
			}
		}
		foreach (string key in keys)
		{
			items.Remove(key);
		}
	}

	/// <summary>
	/// A negative index, or one at or beyond the count, removes nothing.
	/// </summary>
	public void RemoveAt(int index)
	{
		KeyValuePair<string, TextElement3> keyValuePair = default(KeyValuePair<string, TextElement3>);
		int num = 0;
		foreach (KeyValuePair<string, TextElement3> pair in items)
		{
			keyValuePair = pair;
			if (num == index)
			{
				items.Remove(keyValuePair.Key);
				break;
			}
			num++;
		}
	}

	/// <summary>
	/// secondaryItems is left as is, so its keys still block AddWithKey and count as collisions in
	/// AddWithUniqueKey after a clear.
	/// </summary>
	public void ClearAll()
	{
		if (rootContainer != null)
		{
			rootContainer.Node.RemoveAll();
		}
		items.Clear();
	}

	/// <summary>
	/// Yields the stored values only, in dictionary order, not the keys.
	/// </summary>
	public IEnumerator GetEnumerator()
	{
		return (IEnumerator)items.Values.GetEnumerator();
	}
}
