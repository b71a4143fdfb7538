/*
 * Keeps an ordered list of named entries for a document dictionary. When built from an existing
 * dictionary, it loads them by walking nodes recursively: a node with the pair array is read
 * directly, and a node with a child array is descended into. Whenever the watched dictionary or
 * catalog raises its changing event, OnChanging writes every entry into nameArray. Depending on
 * what already exists, that array is stored under a new nested dictionary, under the existing one,
 * or on the root itself. itemsByName is scratch state used only during that pass.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;

public sealed class ItemCollection9 : IEnumerable, ISource
{
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	internal int Revision;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private List<NamedElement3> items = new List<NamedElement3>();

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private PropertyBag3 dictionary = new PropertyBag3();

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private DocumentWriter2 writer = new DocumentWriter2();

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private ObjectArray2 nameArray = new ObjectArray2();

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private Dictionary<string, NamedElement3> itemsByName = new Dictionary<string, NamedElement3>();

	/// <summary>
	/// Hooks the changing event of the fresh empty dictionary, so a standalone collection writes
	/// its entries into that dictionary.
	/// </summary>
	public ItemCollection9()
	{
		this.RegisterChangeHandler();
	}

	/// <summary>
	/// A null writer keeps the default DocumentWriter2 from the field initializer.
	/// </summary>
	internal ItemCollection9(PropertyBag3 dictionary, DocumentWriter2 writer)
	{
		this.dictionary = dictionary;
		if (writer != null)
		{
			this.writer = writer;
		}
		// Only a nested dictionary found under the encoded key is read. If it holds the pair
		// array, it is loaded directly; otherwise its child array is walked node by node.
		if (this.RootMap() != null && this.RootMap().ContainsKey2(StringResolver.Decode(-75564449)))
		{
			PropertyBag3 names = (object)DocumentWriter2.UnwrapIndirect(this.RootMap().GetValue(StringResolver.Decode(-75564449))) as PropertyBag3;
			if (names != null && names.ContainsKey2(StringResolver.Decode(-75576731)))
			{
				this.LoadItems(names);
			}
			else if (names != null && names.ContainsKey2(StringResolver.Decode(-75619268)))
			{
				ObjectArray2 kids = (object)DocumentWriter2.UnwrapIndirect(names.GetValue(StringResolver.Decode(-75619268))) as ObjectArray2;
				if (kids != null)
				{
					for (int i = 0; i < kids.GetCount(); i++)
					{
						this.LoadNode((object)DocumentWriter2.UnwrapIndirect(kids[i]) as PropertyBag3);
					}
				}
			}
		}
		// Unlike the public constructor, this hooks the document catalog's changing event instead
		// of the dictionary's, and then marks the catalog dirty.
		this.GetStore().GetDocument().GetCatalog().AddChangingHandler(new FrameHandler(this.OnChanging));
		this.GetStore().GetDocument().GetCatalog().MarkDirty();
	}

	public int GetCount()
	{
		return this.items.Count;
	}

	public NamedElement3 this[int index]
	{
		get
		{
			// Valid indexes run from 0 to Count-1, so an empty collection rejects every index.
			if (index < 0 || index > this.GetCount() - 1)
			{
				throw new ArgumentOutOfRangeException(StringResolver.Decode(-75564437), StringResolver.Decode(-75609245));
			}
			return this.items[index];
		}
	}

	internal PropertyBag3 RootMap()
	{
		return this.dictionary;
	}

	internal DocumentWriter2 GetStore()
	{
		return this.writer;
	}

	public void Add(NamedElement3 item)
	{
		if (item == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75564442));
		}
		this.items.Add(item);
	}

	public bool Contains(NamedElement3 item)
	{
		if (item == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75564442));
		}
		return this.items.Contains(item);
	}

	public void RemoveByName(string name)
	{
		if (name == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75564409));
		}
		// Names are compared exactly with string.Equals, and only the first match is removed.
		int num = -1;
		for (int i = 0; i < this.items.Count; i++)
		{
			if (this.items[i].Name().Equals(name))
			{
				num = i;
				break;
			}
		}
		this.RemoveAt(num);
	}

	public void RemoveAt(int index)
	{
		// Indexes at or beyond Count raise FontException; a negative index goes on to
		// List.RemoveAt, which throws ArgumentOutOfRangeException.
		if (index < this.items.Count)
		{
			this.items.RemoveAt(index);
			return;
		}
		throw new FontException(StringResolver.Decode(-75564522));
	}

	public void Clear()
	{
		this.items.Clear();
	}

	public void Insert(int index, NamedElement3 item)
	{
		if (item == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75564442));
		}
		// The index may equal Count, which appends: with 3 entries, Insert(3, x) adds x at the end
		// and Insert(4, x) throws.
		if (index >= 0 && index <= this.GetCount())
		{
			this.items.Insert(index, item);
			return;
		}
		throw new IndexOutOfRangeException(StringResolver.Decode(-75564050));
	}

	internal void RegisterChangeHandler()
	{
		this.RootMap().AddChangingHandler(new FrameHandler(this.OnChanging));
	}

	private void OnChanging(object sender, ContextEventArgs2 e)
	{
		// Each entry adds two slots in order: its name as text, then a reference to the entry
		// itself.
		this.nameArray.Clear();
		foreach (NamedElement3 item in this.items)
		{
			this.nameArray.Add((PdfObject2)new TextValue(item.Name()));
			this.nameArray.Add((PdfObject2)new ValueReference((ISource)item));
			this.itemsByName[item.Name()] = item;
		}
		// createNames stays true unless the saving context's catalog dictionary already holds the
		// nested key; it decides what happens when the root lacks that key.
		bool createNames = true;
		if (e != null)
		{
			if (e.Context() != null && e.Context().GetPayload() != null && e.Context().GetPayload().GetCatalog() != null)
			{
				NameTree tree = e.Context().GetPayload().GetCatalog().GetDictionary();
				if (tree != null && tree.treeDictionary.ContainsKey2(StringResolver.Decode(-75564449)))
				{
					createNames = false;
				}
			}
		}
		if (this.RootMap().ContainsKey2(StringResolver.Decode(-75564449)))
		{
			PropertyBag3 names = (object)DocumentWriter2.UnwrapIndirect(this.RootMap().GetValue(StringResolver.Decode(-75564449))) as PropertyBag3;
			// A nested dictionary without a child array just has its pair array replaced by a
			// reference to nameArray.
			if (names != null && !names.ContainsKey2(StringResolver.Decode(-75619268)))
			{
				names.SetEntry(StringResolver.Decode(-75576731), (PdfObject2)new ValueReference((PdfObject2)this.nameArray));
			}
			else if (names != null && names.ContainsKey2(StringResolver.Decode(-75619268)) && names.ContainsKey2(StringResolver.Decode(-75564119)))
			{
				// With a child array and the other encoded key present, the tree is flattened.
				// Names are sorted ordinally, nameArray is rebuilt from the map, and the nested
				// dictionary is emptied so it keeps only the new pair array. Duplicate names
				// survive once. For example, "b", "A", "a" sort to "A", "a", "b", because
				// uppercase letters come first in ordinal order.
				StringComparer comparer = StringComparer.Ordinal;
				List<string> keys = new List<string>((IEnumerable<string>)this.itemsByName.Keys);
				keys.Sort((IComparer<string>)comparer);
				this.nameArray.Clear();
				foreach (string key in keys)
				{
					this.nameArray.Add((PdfObject2)new TextValue(key));
					this.nameArray.Add((PdfObject2)new ValueReference((ISource)this.itemsByName[key]));
				}
				keys.Clear();
				this.itemsByName.Clear();
				names.Clear5();
				names.SetEntry(StringResolver.Decode(-75576731), (PdfObject2)new ValueReference((PdfObject2)this.nameArray));
			}
		}
		else if (createNames)
		{
			// When neither the root nor the catalog has the nested key, a new nested dictionary
			// holding the pair array is attached by reference.
			PropertyBag3 names = new PropertyBag3();
			names.SetEntry(StringResolver.Decode(-75576731), (PdfObject2)new ValueReference((PdfObject2)this.nameArray));
			this.RootMap().SetEntry(StringResolver.Decode(-75564449), (PdfObject2)new ValueReference((PdfObject2)names));
		}
		else
		{
			// Otherwise the pair array goes directly onto the root dictionary.
			this.RootMap().SetEntry(StringResolver.Decode(-75576731), (PdfObject2)new ValueReference((PdfObject2)this.nameArray));
		}
		if (this.itemsByName.Count > 0)
		{
			this.itemsByName.Clear();
		}
	}

	private void LoadNode(PropertyBag3 node)
	{
		if (node != null && node.ContainsKey2(StringResolver.Decode(-75576731)))
		{
			this.LoadItems(node);
			return;
		}
		if (node != null && node.ContainsKey2(StringResolver.Decode(-75619268)))
		{
			ObjectArray2 kids = (object)DocumentWriter2.UnwrapIndirect(node.GetValue(StringResolver.Decode(-75619268))) as ObjectArray2;
			if (kids != null)
			{
				for (int i = 0; i < kids.GetCount(); i++)
				{
					this.LoadNode((object)DocumentWriter2.UnwrapIndirect(kids[i]) as PropertyBag3);
				}
			}
		}
	}

	private void LoadItems(PropertyBag3 node)
	{
		// Elements alternate name and value, so odd indexes are values and i - 1 is the matching
		// name; a trailing unpaired name is never visited.
		ObjectArray2 entries = (object)DocumentWriter2.UnwrapIndirect(node.GetValue(StringResolver.Decode(-75576731))) as ObjectArray2;
		if (entries == null)
		{
			return;
		}
		for (int i = 1; i < entries.GetCount(); i += 2)
		{
			ValueReference reference = (object)entries[i] as ValueReference;
			PropertyBag3 target = null;
			// An array value, referenced or inline, is copied into a new dictionary under a single
			// encoded key; other referenced values are used only if they are dictionaries.
			if (reference != null && (object)reference.GetValue() is ObjectArray2)
			{
				target = new PropertyBag3();
				target.SetEntry(StringResolver.Decode(-75684883), (PdfObject2)new ObjectArray2((object)reference.GetValue() as ObjectArray2));
			}
			else if (reference == null && (object)entries[i] is ObjectArray2)
			{
				target = new PropertyBag3();
				ObjectArray2 array = (object)entries[i] as ObjectArray2;
				target.SetEntry(StringResolver.Decode(-75684883), (PdfObject2)new ObjectArray2(array));
			}
			else
			{
				target = (reference != null ? (object)reference.GetValue() : (object)entries[i]) as PropertyBag3;
			}
			if (target != null)
			{
				// Loaded entries become OutlineItem objects bound to this collection's writer; a
				// name is set only when the preceding element is a text value.
				OutlineItem item = new OutlineItem(target, this.writer);
				TextValue name = (object)entries[i - 1] as TextValue;
				if (name != null)
				{
					item.SetName(name.GetText());
				}
				this.items.Add((NamedElement3)item);
			}
		}
	}

	IEnumerator IEnumerable.GetEnumerator()
	{
		return this.items.GetEnumerator();
	}

	/// <summary>
	/// Providing the collection yields its root dictionary.
	/// </summary>
	PdfObject2 ISource.Provide()
	{
		return this.dictionary;
	}
}
