/*
 * Wraps a field's property dictionary together with the writer that resolves its entries, and
 * answers most queries through FindAttributeOrFallback, which reads a key on the node itself and
 * can climb a chain of linked dictionaries. The flag accessors combine the base class's stored
 * flags with a numeric entry found through that chain. Each setter marks the node dirty, so
 * GetOwner looks up the owning page again. ResolveNode and CollectNodes choose the dictionaries
 * that hold per-widget entries, which ResolveHighlight, ResolveDefinition, HasOnState and the
 * export code read. WriteXml and WriteBinary branch on the same inherited field-type name, and
 * WriteBinary recurses into child nodes first so that their ReferenceId values exist before the
 * parent's record lists them.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.CompilerServices;
using System.Text;
using System.Threading;
using System.Xml;

/// <summary>
/// Subclasses supply Initialize and CreateAttribute. Every lookup below needs both the property
/// dictionary and the writer, which is why the constructor rejects either being null.
/// </summary>
public abstract class DocumentNode2 : PropertyNode
{
	/// <summary>
	/// Callback signature for handlers kept in nameChanged; SetName2 passes them the new name.
	/// </summary>
	internal delegate void NameChangedHandler(string name);

	/// <summary>
	/// WriteBinary assigns this from the shared counter. A parent's record lists a child only when
	/// the child's value is non-zero.
	/// </summary>
	public int ReferenceId;

	/// <summary>
	/// Resolves every indirect entry read from the dictionary. The constructor and SetResolver both
	/// reject null, so it is never null after construction.
	/// </summary>
	private DocumentWriter2 resolver;

	/// <summary>
	/// The caption, help-text, flag and name setters set this. GetOwner reads it to decide whether
	/// the cached page must be looked up again.
	/// </summary>
	private bool isDirty;

	private bool isExpanded;

	/// <summary>
	/// Index into the child array that ResolveNode uses to choose a single widget dictionary.
	/// </summary>
	private int position;

	/// <summary>
	/// Last result of BuildPath, overwritten on every GetName call.
	/// </summary>
	private string cachedName;

	/// <summary>
	/// Page cache managed by GetOwner and SetOwner.
	/// </summary>
	private DocumentCanvas owner;

	/// <summary>
	/// When set, Parent returns it in place of the base session, and SetName2 invokes nameChanged.
	/// </summary>
	private FormDataManager formData;

	private NameChangedHandler nameChanged;

	internal abstract override void Initialize();

	internal abstract ElementProxy CreateAttribute(PropertyBag3 properties);

	internal DocumentNode2(PropertyBag3 properties, DocumentWriter2 writer)
	{
		if (properties == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75569380));
		}
		if (writer == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75569365));
		}
		SetProperties(properties);
		resolver = writer;
	}

	/// <summary>
	/// Lock-free add. The handler is combined with a snapshot of the field, and the result is
	/// published only if the field still holds that snapshot. If another thread changed the field
	/// in the meantime, CompareExchange returns the newer delegate and the loop retries with it.
	/// </summary>
	internal void AddNameChangedHandler(NameChangedHandler handler)
	{
		Delegate previous;
		Delegate current = nameChanged;
		do
		{
			previous = current;
			Delegate combined = Delegate.Combine(previous, handler);
			current = Interlocked.CompareExchange(ref nameChanged, (NameChangedHandler)combined, (NameChangedHandler)previous);
		}
		while ((object)current != previous);
	}

	/// <summary>
	/// Same compare-and-retry pattern as the add. Removing a handler that is not in the list leaves
	/// the delegate unchanged, because Delegate.Remove returns its source.
	/// </summary>
	internal void RemoveNameChangedHandler(NameChangedHandler handler)
	{
		Delegate previous;
		Delegate current = nameChanged;
		do
		{
			previous = current;
			Delegate remaining = Delegate.Remove(previous, handler);
			current = Interlocked.CompareExchange(ref nameChanged, (NameChangedHandler)remaining, (NameChangedHandler)previous);
		}
		while ((object)current != previous);
	}

	/// <summary>
	/// Rebuilds the path on every call instead of reusing cachedName, so a renamed linked ancestor
	/// is reflected immediately.
	/// </summary>
	[SpecialName]
	public override string GetName()
	{
		cachedName = BuildPath();
		return cachedName;
	}

	[SpecialName]
	public override string GetCaption()
	{
		// Falls back to the node's own entry only when the base caption is null or empty. Linked
		// dictionaries are not consulted, because inherit is false.
		string caption = base.GetCaption();
		if (caption == null || caption == string.Empty)
		{
			TextValue text = FindAttributeOrFallback(GetProperties(), resolver, StringResolver.Decode(-75573806), inherit: false) as TextValue;
			if (text != null)
			{
				caption = text.GetText();
			}
		}
		return caption;
	}

	[SpecialName]
	public override void SetCaption(string caption)
	{
		// The base value is stored first, then the node is marked dirty so the owning page is
		// looked up again.
		base.SetCaption(caption);
		SetDirty2(true);
	}

	[SpecialName]
	public override string GetHelpText()
	{
		// Reads only this node's own entry and ignores any value held by the base class. The
		// result is null when the entry is missing or is not text.
		TextValue text = FindAttributeOrFallback(GetProperties(), resolver, StringResolver.Decode(-75576898), inherit: false) as TextValue;
		string result = null;
		if (text != null)
		{
			result = text.GetText();
		}
		return result;
	}

	[SpecialName]
	public override void SetHelpText(string helpText)
	{
		base.SetHelpText(helpText);
		SetDirty2(true);
	}

	[SpecialName]
	public override DocumentCanvas GetOwner()
	{
		// The page is looked up once and cached. A cached PageElement is looked up again when this
		// node is dirty, when the session reports dirty, or when GetAllowsSave is true.
		if (owner == null)
		{
			owner = ResolveDefinition();
		}
		else if (owner != null && owner is PageElement && (IsDirty3() || (Parent() != null && Parent().GetIsDirty()) || GetAllowsSave()))
		{
			owner = ResolveDefinition();
		}
		return owner;
	}

	[SpecialName]
	internal override void SetOwner(DocumentCanvas canvas)
	{
		owner = canvas;
	}

	[SpecialName]
	public override bool IsReadOnly()
	{
		// Read-only when the flag bit is set, or whenever the session reports IsLoaded, whatever
		// the flags say.
		if ((GetExportFlags() & ControlStyle.ReadOnly) != 0)
		{
			return true;
		}
		return Parent().IsLoaded();
	}

	[SpecialName]
	public override void SetReadOnly(bool readOnly)
	{
		// While the session reports IsLoaded, a request to clear the bit sets it instead.
		if (readOnly || Parent().IsLoaded())
		{
			SetExportFlags(GetExportFlags() | ControlStyle.ReadOnly);
			return;
		}
		if (GetExportFlags() == ControlStyle.ReadOnly)
		{
			SetExportFlags(GetExportFlags());
		}
		SetExportFlags(GetExportFlags() & ~ControlStyle.ReadOnly);
	}

	[SpecialName]
	public override bool IsRequired()
	{
		// Required is a single bit in the effective flags, so an inherited flag value can make a
		// field required.
		return (GetExportFlags() & ControlStyle.Required) != 0;
	}

	[SpecialName]
	public override void SetRequired(bool required)
	{
		if (required)
		{
			SetExportFlags(GetExportFlags() | ControlStyle.Required);
			return;
		}
		SetExportFlags(GetExportFlags() & ~ControlStyle.Required);
	}

	[SpecialName]
	public override bool IsEnabled()
	{
		// Enabled means the NoExport bit is clear. WriteBinary skips child nodes that are not
		// enabled.
		return (GetExportFlags() & ControlStyle.NoExport) == 0;
	}

	[SpecialName]
	public override void SetEnabled(bool enabled)
	{
		if (enabled)
		{
			SetExportFlags(GetExportFlags() & ~ControlStyle.NoExport);
			return;
		}
		SetExportFlags(GetExportFlags() | ControlStyle.NoExport);
	}

	[SpecialName]
	internal override ControlStyle GetExportFlags()
	{
		// Stored flags of zero count as unset and are replaced by the numeric entry from this
		// dictionary or, failing that, from a linked ancestor. So calling SetExportFlags with 0
		// brings any inherited value back. For example, base flags 0 and an ancestor entry holding
		// 4 yield (ControlStyle)4.
		ControlStyle flags = base.GetExportFlags();
		if (flags == 0)
		{
			NumericValue value = FindAttributeOrFallback(GetProperties(), resolver, StringResolver.Decode(-75576905), inherit: true) as NumericValue;
			if (value != null)
			{
				flags = (ControlStyle)value.IntValue();
			}
		}
		return flags;
	}

	[SpecialName]
	internal override void SetExportFlags(ControlStyle flags)
	{
		// Every flag change marks the node dirty, including changes made through SetReadOnly,
		// SetRequired and SetEnabled.
		base.SetExportFlags(flags);
		SetDirty2(true);
	}

	public string Label()
	{
		string result = null;
		// Reads only the node's own name entry, which is the same entry SetName2 writes and
		// BuildPath joins. The result is null when the entry is absent or not text.
		if (FindAttributeOrFallback(GetProperties(), resolver, StringResolver.Decode(-75685771), inherit: false) is TextValue text)
		{
			result = text.GetText();
		}
		return result;
	}

	public ScriptSession Parent()
	{
		// formData takes precedence over the base session whenever it is set.
		if (formData != null)
		{
			return formData;
		}
		return base.GetSession();
	}

	internal DocumentWriter2 Resolver()
	{
		return resolver;
	}

	internal void SetResolver(DocumentWriter2 writer)
	{
		if (writer == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75577868));
		}
		// Reassigns only when a different instance is passed; passing the same instance does
		// nothing.
		if ((object)resolver != writer)
		{
			resolver = writer;
		}
	}

	internal PropertyBag3 FindTarget()
	{
		PropertyBag3 result = null;
		// Follows the link entry and returns the result only if it resolves to a dictionary;
		// otherwise the result is null.
		if (GetProperties().ContainsKey2(StringResolver.Decode(-75609455)) && resolver.WriteObject(GetProperties().GetValue(StringResolver.Decode(-75609455))) is PropertyBag3 target)
		{
			result = target;
		}
		return result;
	}

	internal bool IsDirty3()
	{
		return isDirty;
	}

	internal void SetDirty2(bool dirty)
	{
		isDirty = dirty;
	}

	internal bool IsExpanded()
	{
		return isExpanded;
	}

	internal void SetExpanded(bool expanded)
	{
		isExpanded = expanded;
	}

	public int GetPosition()
	{
		return position;
	}

	public void SetPosition(int value)
	{
		position = value;
	}

	public void SetName2(string name)
	{
		// Only non-empty names are accepted.
		if (name == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75569370));
		}
		if (name == string.Empty)
		{
			throw new ArgumentException(StringResolver.Decode(-75569347));
		}
		// Nothing changes when the current path is null or already equals the name. For example,
		// with path "a.b" and name "b", the split on '.' finds "b" as the last segment and the
		// method returns early. With name "c", "c" becomes the node's own name entry and the node
		// is marked dirty.
		if (GetName() != null && GetName() != name)
		{
			string[] parts = GetName().Split('.');
			int count = parts.Length;
			if (parts[count - 1] == name)
			{
				return;
			}
			TextValue value = new TextValue(name);
			if (formData != null)
			{
				// Handlers run before the entry is replaced, so GetName still returns the old path
				// during the callback.
				nameChanged(name);
			}
			GetProperties().SetEntry(StringResolver.Decode(-75685771), value);
			SetDirty2(true);
		}
	}

	/// <summary>
	/// Walks up from the given dictionary along link entries and returns the first resolved value
	/// of key. The walk ends with null when a dictionary has neither the key nor a link, or when a
	/// link does not resolve to a dictionary, because the as-cast then yields null.
	/// </summary>
	internal static PdfObject2 FindAttributeValue(PropertyBag3 properties, DocumentWriter2 writer, string key)
	{
		PdfObject2 value = null;
		PropertyBag3 current = properties;
		while (value == null && current != null)
		{
			if (current.ContainsKey2(key))
			{
				value = writer.WriteObject(current.GetValue(key));
			}
			else if (current.ContainsKey2(StringResolver.Decode(-75609455)))
			{
				current = writer.WriteObject(current.GetValue(StringResolver.Decode(-75609455))) as PropertyBag3;
			}
			else
			{
				current = null;
			}
		}
		return value;
	}

	/// <summary>
	/// Checks the node's own entry first. With inherit set, a miss is handed to FindAttributeValue,
	/// which checks the same dictionary again before climbing.
	/// </summary>
	internal static PdfObject2 FindAttributeOrFallback(PropertyBag3 properties, DocumentWriter2 writer, string key, bool inherit)
	{
		PdfObject2 result = null;
		if (properties.ContainsKey2(key))
		{
			result = writer.WriteObject(properties.GetValue(key));
		}
		else if (inherit)
		{
			result = FindAttributeValue(properties, writer, key);
		}
		return result;
	}

	public int CountChildren()
	{
		// A non-empty child array decides the count. An empty or missing array falls through to
		// the type test, which gives 1 when the type name matches the compared value and 0
		// otherwise.
		if (GetProperties().ContainsKey2(StringResolver.Decode(-75619268)))
		{
			ObjectArray2 kids = Resolver().WriteObject(GetProperties().GetValue(StringResolver.Decode(-75619268))) as ObjectArray2;
			if (kids.GetCount() > 0)
			{
				return kids.GetCount();
			}
		}
		if (GetProperties().ContainsKey2(StringResolver.Decode(-75527467)) && (Resolver().WriteObject(GetProperties().GetValue(StringResolver.Decode(-75527467))) as PdfName).GetName() == StringResolver.Decode(-75578022))
		{
			return 1;
		}
		return 0;
	}

	/// <summary>
	/// From a non-empty child array, takes the entry at position and resolves its reference. Every
	/// path that finds nothing returns properties itself, so a non-null input never produces a null
	/// result.
	/// </summary>
	internal PropertyBag3 ResolveNode(PropertyBag3 properties, DocumentWriter2 writer)
	{
		PropertyBag3 node = null;
		if (properties.ContainsKey2(StringResolver.Decode(-75619268)))
		{
			ObjectArray2 kids = writer.WriteObject(properties.GetValue(StringResolver.Decode(-75619268))) as ObjectArray2;
			if (kids.GetCount() > 0)
			{
				IKey key = writer.GetReference(kids[position]);
				node = writer.WriteObject((PdfObject2)key) as PropertyBag3;
			}
		}
		else if (properties.ContainsKey2(StringResolver.Decode(-75527467)) && (Resolver().WriteObject(properties.GetValue(StringResolver.Decode(-75527467))) as PdfName).GetName() == StringResolver.Decode(-75578022))
		{
			node = properties;
		}
		if (node == null)
		{
			node = properties;
		}
		return node;
	}

	/// <summary>
	/// Like ResolveNode, but returns every child entry that has a reference and resolves to a
	/// dictionary. An empty result is replaced by the dictionary alone, so the list always holds at
	/// least one entry.
	/// </summary>
	internal List<PropertyBag3> CollectNodes(PropertyBag3 properties, DocumentWriter2 writer)
	{
		List<PropertyBag3> nodes = new List<PropertyBag3>();
		if (properties.ContainsKey2(StringResolver.Decode(-75619268)))
		{
			if (writer.WriteObject(properties.GetValue(StringResolver.Decode(-75619268))) is ObjectArray2 kids && kids.GetCount() > 0)
			{
				foreach (PdfObject2 item in kids)
				{
					IKey key = writer.GetReference(item);
					if (key != null && writer.WriteObject((PdfObject2)key) is PropertyBag3 node)
					{
						nodes.Add(node);
					}
				}
			}
		}
		else if (properties.ContainsKey2(StringResolver.Decode(-75527467)) && Resolver().WriteObject(properties.GetValue(StringResolver.Decode(-75527467))) is PdfName type && type.GetName() == StringResolver.Decode(-75578022))
		{
			nodes.Add(properties);
		}
		if (nodes.Count == 0)
		{
			nodes.Add(properties);
		}
		return nodes;
	}

	/// <summary>
	/// With a child array, the mode is read from the widget that ResolveNode selects by position;
	/// otherwise it is read from the dictionary itself.
	/// </summary>
	internal HighlightMode ResolveHighlight(PropertyBag3 properties, DocumentWriter2 writer)
	{
		PdfName name = null;
		if (properties.ContainsKey2(StringResolver.Decode(-75619268)))
		{
			PropertyBag3 node = ResolveNode(properties, writer);
			if (node.ContainsKey2(StringResolver.Decode(-75685031)) && writer.WriteObject(node.GetValue(StringResolver.Decode(-75685031))) is PdfName highlight)
			{
				name = highlight;
			}
		}
		else if (properties.ContainsKey2(StringResolver.Decode(-75685031)))
		{
			name = writer.WriteObject(properties.GetValue(StringResolver.Decode(-75685031))) as PdfName;
		}
		// A missing entry, a value that is not a name, or a name outside the three compared values
		// all give NoHighlighting.
		HighlightMode result = HighlightMode.NoHighlighting;
		if (name != null)
		{
			string value = name.GetName();
			if (value == StringResolver.Decode(-75685020))
			{
				result = HighlightMode.Invert;
			}
			else if (value == StringResolver.Decode(-75685646))
			{
				result = HighlightMode.Outline;
			}
			else if (value == StringResolver.Decode(-75685735))
			{
				result = HighlightMode.Push;
			}
		}
		return result;
	}

	internal override void SetName(string name)
	{
		SetName2(name);
	}

	internal virtual void OnLoaded()
	{
	}

	/// <summary>
	/// Returns the base owner when one is set. Otherwise, if the widget dictionary has the entry
	/// tested next, that entry is resolved and the page collection is asked for the matching page.
	/// Without that entry, each page's child list is scanned for a reference whose key equals the
	/// widget's own key, and the first page that matches is returned. The result is null when
	/// nothing matches.
	/// </summary>
	public DocumentCanvas ResolveDefinition()
	{
		DocumentCanvas canvas = base.GetOwner();
		if (canvas == null)
		{
			PdfDocument3 document = Resolver().GetDocument() as PdfDocument3;
			PropertyBag3 node = ResolveNode(GetProperties(), Resolver());
			if (node == null)
			{
				node = GetProperties();
			}
			if (node.ContainsKey2(StringResolver.Decode(-75685735)))
			{
				PropertyBag3 page = Resolver().WriteObject(node.GetValue(StringResolver.Decode(-75685735))) as PropertyBag3;
				if (page != null)
				{
					canvas = document.GetPages().FindPage(page);
				}
			}
			else
			{
				IKey key = Resolver().GetReference((PdfObject2)node);
				foreach (PageElement item in document.GetPages())
				{
					ObjectArray2 annotations = item.GetChildList();
					if (annotations == null)
					{
						continue;
					}
					for (int i = 0; i < annotations.GetCount(); i++)
					{
						if ((annotations[i] as ValueReference).GetKey() == key)
						{
							return item;
						}
					}
				}
			}
		}
		return canvas;
	}

	internal void WriteXml(XmlTextWriter writer)
	{
		// The field type is looked up with inherit, so a child without its own type uses an
		// ancestor's. Each call emits at most one element, named by the full path passed through
		// XmlConvert.EncodeName, which escapes characters that are not allowed in XML names.
		string fieldType = (FindAttributeOrFallback(GetProperties(), Resolver(), StringResolver.Decode(-75618882), inherit: true) as PdfName).GetName();
		if (fieldType == StringResolver.Decode(-75525652))
		{
			if (FindAttributeOrFallback(GetProperties(), Resolver(), StringResolver.Decode(-75685825), inherit: true) is TextValue text)
			{
				writer.WriteStartElement(XmlConvert.EncodeName(GetName()), string.Empty);
				writer.WriteString(text.GetText());
				writer.WriteEndElement();
			}
		}
		else if (fieldType == StringResolver.Decode(-75578323))
		{
			// A name value is tried before a text value under the same key.
			PdfName name = FindAttributeOrFallback(GetProperties(), Resolver(), StringResolver.Decode(-75685825), inherit: true) as PdfName;
			if (name != null)
			{
				writer.WriteStartElement(XmlConvert.EncodeName(GetName()), string.Empty);
				writer.WriteString(name.GetName());
				writer.WriteEndElement();
			}
			else if (FindAttributeOrFallback(GetProperties(), Resolver(), StringResolver.Decode(-75685825), inherit: true) is TextValue text2)
			{
				writer.WriteStartElement(XmlConvert.EncodeName(GetName()), string.Empty);
				writer.WriteString(text2.GetText());
				writer.WriteEndElement();
			}
		}
		else if (fieldType == StringResolver.Decode(-75577211))
		{
			// Only name and text values produce display text. When that text is empty, choice and
			// list-binding fields still write an element holding a fixed default value.
			PdfObject2 value = FindAttributeOrFallback(GetProperties(), Resolver(), StringResolver.Decode(-75685825), inherit: true);
			if (value != null)
			{
				string displayText = GetDisplayText(this, value);
				if (!string.IsNullOrEmpty(displayText))
				{
					writer.WriteStartElement(XmlConvert.EncodeName(GetName()), string.Empty);
					writer.WriteString(displayText);
					writer.WriteEndElement();
				}
				else if (this is ChoiceField || this is ListBinding)
				{
					writer.WriteStartElement(XmlConvert.EncodeName(GetName()), string.Empty);
					writer.WriteString(StringResolver.Decode(-75576586));
					writer.WriteEndElement();
				}
			}
			else if (this is ChoiceField)
			{
				writer.WriteStartElement(XmlConvert.EncodeName(GetName()), string.Empty);
				writer.WriteString(GetFallbackText(this));
				writer.WriteEndElement();
			}
			else
			{
				PdfName state = ResolveNode(GetProperties(), Resolver()).GetValue(StringResolver.Decode(-75564402)) as PdfName;
				if (state != null)
				{
					writer.WriteStartElement(XmlConvert.EncodeName(GetName()), string.Empty);
					writer.WriteString(state.GetName());
					writer.WriteEndElement();
				}
			}
		}
	}

	internal string GetDisplayText(DocumentNode2 node, PdfObject2 value)
	{
		// A name or text value becomes a string; any other type gives null.
		string result = null;
		if (value is PdfName name)
		{
			result = name.GetName();
		}
		else if (value is TextValue text)
		{
			result = text.GetText();
		}
		// For a ChoiceField, when the selected item's ResolveLocale or GetLocale equals the string
		// and GetLocale is non-empty, GetLocale's value is returned in its place.
		if (result != null && node is ChoiceField choice)
		{
			LocaleSelection item = choice.GetSelectedItem();
			if (item != null && (item.ResolveLocale() == result || item.GetLocale() == result) && !string.IsNullOrEmpty(item.GetLocale()))
			{
				result = item.GetLocale();
			}
		}
		return result;
	}

	internal string GetFallbackText(DocumentNode2 node)
	{
		// Scans every widget and keeps the last state name that differs from the default. When
		// there is none, it returns the same default that WriteXml and WriteBinary use for empty
		// choice values.
		List<PropertyBag3> list = node.CollectNodes(node.GetProperties(), node.Resolver());
		string text = null;
		if (list != null)
		{
			foreach (PropertyBag3 item in list)
			{
				if (item.GetValue(StringResolver.Decode(-75564402)) is PdfName state && item != null && state != null && state.GetName() != StringResolver.Decode(-75576586))
				{
					text = state.GetName();
				}
			}
		}
		if (text == null)
		{
			text = StringResolver.Decode(-75576586);
		}
		return text;
	}

	internal void WriteBinary(Stream stream, ref int nextId)
	{
		// The value text is computed with the same branching as WriteXml, except that a name value
		// in the second branch goes through GetDisplayText.
		bool hasChildNodes = false;
		string text = string.Empty;
		ObjectArray2 kids = null;
		if (GetProperties().ContainsKey2(StringResolver.Decode(-75619268)))
		{
			kids = Resolver().WriteObject(GetProperties().GetValue(StringResolver.Decode(-75619268))) as ObjectArray2;
			if (kids != null)
			{
				for (int i = 0; i < kids.GetCount(); i++)
				{
					// Only array entries that are DocumentNode2 instances count as children.
					hasChildNodes = hasChildNodes || kids[i] is DocumentNode2;
				}
			}
		}
		PdfName fieldType = FindAttributeOrFallback(GetProperties(), Resolver(), StringResolver.Decode(-75618882), inherit: true) as PdfName;
		string type = fieldType.GetName();
		if (type == StringResolver.Decode(-75525652))
		{
			if (FindAttributeOrFallback(GetProperties(), Resolver(), StringResolver.Decode(-75685825), inherit: true) is TextValue textValue)
			{
				text = textValue.GetText();
			}
		}
		else if (type == StringResolver.Decode(-75578323))
		{
			PdfObject2 value = FindAttributeOrFallback(GetProperties(), Resolver(), StringResolver.Decode(-75685825), inherit: true);
			if (value != null)
			{
				string displayText = GetDisplayText(this, value);
				if (!string.IsNullOrEmpty(displayText))
				{
					text = displayText;
				}
			}
		}
		else if (type == StringResolver.Decode(-75577211))
		{
			PdfObject2 value2 = FindAttributeOrFallback(GetProperties(), Resolver(), StringResolver.Decode(-75685825), inherit: true);
			if (value2 != null)
			{
				string displayText2 = GetDisplayText(this, value2);
				if (!string.IsNullOrEmpty(displayText2))
				{
					text = displayText2;
				}
				else if (this is ChoiceField || this is ListBinding)
				{
					text = StringResolver.Decode(-75576586);
				}
			}
			else if (this is ChoiceField)
			{
				text = GetFallbackText(this);
			}
			else
			{
				PropertyBag3 node = ResolveNode(GetProperties(), Resolver());
				if (node != null && node.GetValue(StringResolver.Decode(-75564402)) is PdfName state)
				{
					text = state.GetName();
				}
			}
		}
		// Nothing is written, and no number is taken from nextId, when the text is empty and no
		// child array entry is a DocumentNode2.
		if (!IsNullOrEmptyName(text) || hasChildNodes)
		{
			string valueText;
			if (hasChildNodes)
			{
				// Enabled children are written first so each gets a ReferenceId. This node then
				// takes the next number, and its record lists only enabled children with a
				// non-zero ReferenceId. For example, starting at nextId 5 with two enabled
				// children that each write one record, the children get 5 and 6, this node gets 7,
				// and nextId ends at 8.
				for (int i = 0; i < kids.GetCount(); i++)
				{
					if (kids[i] is DocumentNode2 child && child.IsEnabled())
					{
						child.WriteBinary(stream, ref nextId);
					}
				}
				ReferenceId = nextId++;
				StringBuilder stringBuilder = new StringBuilder();
				TextValue target = new TextValue(text);
				target.SetEncoding(TextValue.TextEncoding.ASCII);
				// The text passes through a TextValue set to ASCII encoding, is converted to bytes
				// with a named code page, and is then run through TextValue.EncodeBytes before
				// being formatted into the record.
				byte[] bytes = Encoding.GetEncoding(StringResolver.Decode(-75627760)).GetBytes(target.GetText());
				stringBuilder.AppendFormat(StringResolver.Decode(-75578025), ReferenceId, TextValue.EncodeBytes(bytes));
				for (int j = 0; j < kids.GetCount(); j++)
				{
					DocumentNode2 child2 = kids[j] as DocumentNode2;
					if (child2 != null && child2.IsEnabled() && child2.ReferenceId != 0)
					{
						stringBuilder.AppendFormat(StringResolver.Decode(-75577995), child2.ReferenceId);
					}
				}
				// The closing text is appended after the child references, and the finished record
				// is converted with the same code page before it is written to the stream.
				stringBuilder.Append(StringResolver.Decode(-75578108));
				TextValue output = new TextValue(stringBuilder.ToString());
				output.SetEncoding(TextValue.TextEncoding.ASCII);
				byte[] outputBytes = Encoding.GetEncoding(StringResolver.Decode(-75627760)).GetBytes(output.GetText());
				stream.Write(outputBytes, 0, outputBytes.Length);
			}
			else
			{
				ReferenceId = nextId++;
				// The check is on the exact type, so subclasses of ListBinding or ChoiceField take
				// the encoded-bytes branch. For these two exact types the value is appended raw
				// after a fixed prefix; other fields wrap the encoded bytes between a prefix and a
				// suffix.
				if (GetType() == typeof(ListBinding) || GetType() == typeof(ChoiceField))
				{
					valueText = StringResolver.Decode(-75671065) + text;
				}
				else
				{
					TextValue valueTarget = new TextValue(text);
					valueTarget.SetEncoding(TextValue.TextEncoding.ASCII);
					byte[] valueBytes = Encoding.GetEncoding(StringResolver.Decode(-75627760)).GetBytes(valueTarget.GetText());
					valueText = StringResolver.Decode(-75684075) + TextValue.EncodeBytes(valueBytes) + StringResolver.Decode(-75684059);
				}
				StringBuilder stringBuilder2 = new StringBuilder();
				TextValue nameTarget = new TextValue(GetName());
				nameTarget.SetEncoding(TextValue.TextEncoding.ASCII);
				byte[] nameBytes = Encoding.GetEncoding(StringResolver.Decode(-75627760)).GetBytes(nameTarget.GetText());
				// The record carries this node's ReferenceId, its encoded full path from GetName,
				// and the value text built above.
				stringBuilder2.AppendFormat(StringResolver.Decode(-75569953), ReferenceId, TextValue.EncodeBytes(nameBytes), valueText);
				TextValue output2 = new TextValue(stringBuilder2.ToString());
				output2.SetEncoding(TextValue.TextEncoding.ASCII);
				byte[] outputBytes2 = Encoding.GetEncoding(StringResolver.Decode(-75627760)).GetBytes(output2.GetText());
				stream.Write(outputBytes2, 0, outputBytes2.Length);
			}
		}
	}

	/// <summary>
	/// Accepts a string or a string array. Any other type, or null, leaves the field unchanged. For
	/// an array, only the first element drives the text and check-state paths, while a
	/// ContainerItem receives the whole array.
	/// </summary>
	internal void ApplyValue(object value)
	{
		PdfName fieldType = FindAttributeOrFallback(GetProperties(), Resolver(), StringResolver.Decode(-75618882), inherit: true) as PdfName;
		string text = value as string;
		string[] values = null;
		if (text == null)
		{
			values = value as string[];
			if (values != null && values.Length > 0)
			{
				text = values[0];
			}
		}
		if (text == null)
		{
			return;
		}
		string type = fieldType.GetName();
		if (type == StringResolver.Decode(-75525652))
		{
			(this as TextFieldWidget).Text(text);
		}
		else if (type == StringResolver.Decode(-75578323))
		{
			// Exact-type checks mean that subclasses of ContainerItem or ContainerElement are left
			// unchanged.
			if (GetType() == typeof(ContainerItem))
			{
				ContainerItem item = this as ContainerItem;
				if (values != null)
				{
					item.SetSelectedValues(values);
				}
				else
				{
					item.SetSelectedValues(new string[1] { text });
				}
			}
			else if (GetType() == typeof(ContainerElement))
			{
				(this as ContainerElement).SetText(text);
			}
		}
		else if (type == StringResolver.Decode(-75577211))
		{
			if (this is ListBinding binding)
			{
				// The comparison is made case-insensitive by upper-casing both sides. Either of
				// two fixed values unchecks the field, a value that names an existing appearance
				// state checks it, and anything else unchecks it.
				if (text.ToUpper() == StringResolver.Decode(-75634077).ToUpper() || text.ToUpper() == StringResolver.Decode(-75570038).ToUpper())
				{
					binding.SetChecked2(false);
				}
				else if (HasOnState(text, binding.GetProperties()))
				{
					binding.SetChecked2(true);
				}
				else
				{
					binding.SetChecked2(false);
				}
			}
			else if (GetType() == typeof(ChoiceField))
			{
				(this as ChoiceField).SetSelectedValue(text);
			}
		}
	}

	/// <summary>
	/// True only when the widget chosen by ResolveNode has an appearance dictionary whose
	/// sub-dictionary, unwrapped from any indirect reference, contains the state as a key.
	/// </summary>
	private bool HasOnState(string state, PropertyBag3 properties)
	{
		PropertyBag3 appearance = null;
		bool result = false;
		if (ResolveNode(properties, Resolver()) is PropertyBag3 node)
		{
			if (node.ContainsKey2(StringResolver.Decode(-75574937)) && Resolver().WriteObject(node.GetValue(StringResolver.Decode(-75574937))) is PropertyBag3 found)
			{
				appearance = found;
			}
			if (appearance != null && appearance.ContainsKey2(StringResolver.Decode(-75685673)) && DocumentWriter2.UnwrapIndirect(appearance.GetValue(StringResolver.Decode(-75685673))) is PropertyBag3 states && states.ContainsKey2(state))
			{
				result = true;
			}
		}
		return result;
	}

	/// <summary>
	/// Same result as string.IsNullOrEmpty: true for null or a zero-length string.
	/// </summary>
	internal static bool IsNullOrEmptyName(string name)
	{
		if (name != null)
		{
			return name.Length == 0;
		}
		return true;
	}

	/// <summary>
	/// Collects name segments from the farthest linked ancestor down to this node. While walking
	/// up, each named ancestor is placed in front of the partial result through a two-argument
	/// format. For own name c, parent b and top-level ancestor a, the segments come out in the
	/// order a, b, c.
	/// </summary>
	internal string BuildPath()
	{
		PropertyBag3 current = null;
		string result = null;
		TextValue text = null;
		if (GetProperties().ContainsKey2(StringResolver.Decode(-75609455)))
		{
			current = resolver.WriteObject(GetProperties().GetValue(StringResolver.Decode(-75609455))) as PropertyBag3;
			while (current.ContainsKey2(StringResolver.Decode(-75609455)))
			{
				if (current.ContainsKey2(StringResolver.Decode(-75685771)))
				{
					result = ((result != null) ? string.Format(StringResolver.Decode(-75570045), (FindAttributeOrFallback(current, resolver, StringResolver.Decode(-75685771), inherit: false) as TextValue).GetText(), result) : (FindAttributeOrFallback(current, resolver, StringResolver.Decode(-75685771), inherit: false) as TextValue).GetText());
				}
				current = resolver.WriteObject(current.GetValue(StringResolver.Decode(-75609455))) as PropertyBag3;
			}
			// The node's own name is appended only when the top-level dictionary has a name. When
			// it has none, the node's own name, if present, replaces everything gathered so far.
			// When neither has a name, the ancestors' segments are kept.
			if (current.ContainsKey2(StringResolver.Decode(-75685771)))
			{
				result = ((result != null) ? string.Format(StringResolver.Decode(-75570045), (FindAttributeOrFallback(current, resolver, StringResolver.Decode(-75685771), inherit: false) as TextValue).GetText(), result) : (FindAttributeOrFallback(current, resolver, StringResolver.Decode(-75685771), inherit: false) as TextValue).GetText());
				if (FindAttributeOrFallback(GetProperties(), resolver, StringResolver.Decode(-75685771), inherit: false) is TextValue own)
				{
					result += string.Format(StringResolver.Decode(-75570019), own.GetText());
				}
			}
			else if (GetProperties().ContainsKey2(StringResolver.Decode(-75685771)))
			{
				text = FindAttributeOrFallback(GetProperties(), resolver, StringResolver.Decode(-75685771), inherit: false) as TextValue;
			}
		}
		else
		{
			// With no link entry, the path is just the node's own name entry, or null when that
			// entry is absent.
			text = FindAttributeOrFallback(GetProperties(), resolver, StringResolver.Decode(-75685771), inherit: false) as TextValue;
		}
		if (text != null)
		{
			result = text.GetText();
		}
		return result;
	}
}
