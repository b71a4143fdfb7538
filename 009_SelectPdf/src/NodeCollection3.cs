/*
 * Keeps an ordered list of collection items next to a dictionary and a schema, and writes the item
 * count into the dictionary whenever the list changes.
 */
using System;
using System.Collections.Generic;
internal sealed class NodeCollection3 : ContentElement
{
	private PropertyBag3 values = new PropertyBag3();

	private DocumentWriter2 schema = new DocumentWriter2();

	private System.Collections.Generic.List<ContentElement> items = new System.Collections.Generic.List<ContentElement>();

	/// <summary>
	/// Gets the item at the specified index.
	/// </summary>
	public ContentElement this[int index]
	{
		get
		{
			return this.GetItems()[index];
		}
	}

	/// <summary>
	/// Gets all items of the collection.
	/// </summary>
	internal System.Collections.Generic.List<ContentElement> GetItems()
	{
		return this.items;
	}

	internal NodeCollection3()
	{
	}

	internal NodeCollection3(PropertyBag3 collectionDictionary, DocumentWriter2 collectionSchema)
	{
		// The given dictionary replaces the default one. A null schema keeps the default one.
		this.values = collectionDictionary;
		if (collectionSchema != null)
		{
			this.schema = collectionSchema;
		}
	}

	internal PropertyBag3 GetValues()
	{
		return this.values;
	}

	internal DocumentWriter2 GetSchema()
	{
		return this.schema;
	}

	/// <summary>
	/// Adds a new item with the specified name.
	/// </summary>
	/// <param name="fieldName">The name of the item to add.</param>
	public ContentElement AddChild(string fieldName)
	{
		// A null name throws ArgumentNullException before anything is added.
		if (fieldName == null)
		{
			throw new System.ArgumentNullException(StringResolver.Decode(-75575908));
		}
		ContentElement item = null;
		item.SetName(fieldName);
		this.GetItems().Add(item);
		this.UpdateCount();
		return item;
	}

	private void UpdateCount()
	{
		// While there are items, their count is written under a single key. When the list is
		// empty, the whole dictionary is cleared instead. It is always marked dirty afterwards.
		if (this.GetItems().Count > 0)
		{
			this.values.SetInt(StringResolver.Decode(-75619106), this.GetItems().Count);
		}
		else
		{
			values.Clear5();
		}
		values.MarkDirty();
	}
}
