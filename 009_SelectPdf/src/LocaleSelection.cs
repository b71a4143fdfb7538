/*
 * Represents one entry of a choice field whose name is kept in PDF dictionaries rather than in a
 * field of this class. Reading the name first tries the entry's own name key, then falls back to
 * the first usable key of a dictionary reached through a linked dictionary. Writing renames that
 * key while keeping what it points to, then stores either the new name or a reserved name on the
 * entry, depending on whether it matches the field's selected value. Selection is judged and set
 * by this entry's position in the field's options.
 */
using System.Collections.Generic;

#region Class LocaleSelection
/// <summary>
/// An entry of a choice field
/// </summary>
internal sealed class LocaleSelection : ColorStyleElement
{
	/// <summary>
	/// Kept apart from the dictionary name: only GetLocale and SetLocale read or change it.
	/// </summary>
	private string locale;

	#region ResolveLocale
	/// <summary>
	/// Gets the name of this object
	/// </summary>
	/// <returns>The name of this object</returns>
	public string ResolveLocale()
	{
		return ReadName();
	}
	#endregion

	#region StoreLocale
	/// <summary>
	/// Sets the name of this object
	/// </summary>
	/// <param name="name">string</param>
	public void StoreLocale(string name)
	{
		WriteName(name);
	}
	#endregion

	#region GetLocale
	/// <summary>
	/// Gets the stored value of this object
	/// </summary>
	/// <returns>string</returns>
	public string GetLocale()
	{
		return locale;
	}
	#endregion

	#region SetLocale
	/// <summary>
	/// Sets the stored value of this object
	/// </summary>
	/// <param name="value">string</param>
	internal void SetLocale(string value)
	{
		locale = value;
	}
	#endregion

	#region HasPendingChanges
	/// <summary>
	/// Gets whether this object is the selected entry of its field
	/// </summary>
	/// <returns>bool</returns>
	public bool HasPendingChanges()
	{
		// Selection is positional: an entry at index 2 counts as selected only when the field's
		// selected index is also 2.
		ElementCollection4 options = RequestContext().GetOptions();
		int index = options.GetElementIndex(this);
		return index == RequestContext().GetSelectedIndex();
	}
	#endregion

	#region MarkChanged
	/// <summary>
	/// Makes this object the selected entry of its field
	/// </summary>
	/// <param name="selected">bool</param>
	public void MarkChanged(bool selected)
	{
		// Passing false leaves the field's selection unchanged, because only true writes an index.
		if (selected)
		{
			int index = RequestContext().GetOptions().GetElementIndex(this);
			RequestContext().SetSelectedIndex(index);
		}
	}
	#endregion

	#region RequestContext
	/// <summary>
	/// Gets the field that holds this object
	/// </summary>
	/// <returns>ChoiceField</returns>
	internal ChoiceField RequestContext()
	{
		// The as cast yields null when the host is not a ChoiceField.
		return ResolveHost() as ChoiceField;
	}
	#endregion

	#region ReadName
	/// <summary>
	/// Gets the name of this object
	/// </summary>
	/// <returns>The name of this object</returns>
	private string ReadName()
	{
		string text = string.Empty;
		PdfName name = null;
		// Step one: a name stored directly on this entry wins, unless it is the reserved name,
		// which counts as no name.
		if (GetSource().ContainsKey2(StringResolver.Decode(-75564402)))
		{
			name = GetCachedType().aqnn(GetSource().GetValue(StringResolver.Decode(-75564402))) as PdfName;
			if (name != null)
			{
				if (name.GetName() != StringResolver.Decode(-75576586))
				{
					text = name.GetName();
				}
			}
		}
		// The fallback runs only when step one found nothing. Keys are copied to a list, and the
		// first non-reserved one is returned, or an empty string if every key is reserved or there
		// are none.
		if (text == string.Empty && GetSource().ContainsKey2(StringResolver.Decode(-75574937)))
		{
			PropertyBag3 parent = GetCachedType().aqnn(GetSource().GetValue(StringResolver.Decode(-75574937))) as PropertyBag3;
			if (parent.ContainsKey2(StringResolver.Decode(-75685673)))
			{
				IKey key = GetCachedType().aqnt(parent.GetValue(StringResolver.Decode(-75685673)));
				PropertyBag3 entries = GetCachedType().aqnn((PdfObject2)key) as PropertyBag3;
				List<object> list = new List<object>();
				foreach (PdfName item in entries.GetKeys())
				{
					list.Add(item);
				}
				for (int num = 0; num < list.Count; num++)
				{
					name = list[num] as PdfName;
					if (name.GetName() != StringResolver.Decode(-75576586))
					{
						text = name.GetName();
						break;
					}
				}
			}
		}
		return text;
	}
	#endregion

	#region WriteName
	/// <summary>
	/// Sets the name of this object
	/// </summary>
	/// <param name="p">string</param>
	private void WriteName(string p)
	{
		PropertyBag3 entries = null;
		string text = p;
		if (GetSource().ContainsKey2(StringResolver.Decode(-75574937)))
		{
			entries = GetCachedType().aqnn(GetSource().GetValue(StringResolver.Decode(-75574937))) as PropertyBag3;
			if (entries.ContainsKey2(StringResolver.Decode(-75685673)))
			{
				IKey key = GetCachedType().aqnt(entries.GetValue(StringResolver.Decode(-75685673)));
				entries = GetCachedType().aqnn((PdfObject2)key) as PropertyBag3;
				// The old name is read here, before the entry's own key is overwritten below,
				// since ReadName prefers that key. The renamed entry keeps pointing at the same
				// object.
				string current = ReadName();
				if (entries.ContainsKey2(current))
				{
					IKey valueKey = GetCachedType().aqnt(entries.GetValue(current));
					entries.Remove(ResolveLocale());
					entries.SetEntry(text, new ValueReference(valueKey, GetCachedType()));
				}
			}
		}
		// The new name is stored on the entry only when it equals the field's selected value;
		// otherwise the reserved name is written.
		if (text == RequestContext().GetSelectedValue())
		{
			GetSource().SetKeyText(StringResolver.Decode(-75564402), text);
			return;
		}
		GetSource().SetKeyText(StringResolver.Decode(-75564402), StringResolver.Decode(-75576586));
	}
	#endregion

	#region Clone
	/// <summary>
	/// Creates a copy of this object
	/// </summary>
	/// <returns>LocaleSelection</returns>
	internal LocaleSelection Clone()
	{
		// Shallow copy: every field, including those of the base class, is copied by reference, so
		// referenced objects are shared with the original.
		return (LocaleSelection)MemberwiseClone();
	}
	#endregion
}
#endregion
