/// <summary>
/// Wraps an AttributeSet obtained from GetObject and offers chained setters that record a name, a
/// content element and a nested Properties set, each returning the same holder. Every write either
/// passes through Put or calls SetModified itself, so the object is flagged as changed after any
/// setter. GetAttributes only reads and returns null when no Properties set exists, while
/// SetStringAttribute and SetRelation create that set on first use. Both store their entry under a
/// key built from resourceCategory: either a key made from the name, or a two-item list holding
/// that name key and the other holder's object. When the set's Put hands back an earlier value for
/// that category, WarnIfReplaced logs a warning naming this holder, or a table text if it has no
/// name.
/// </summary>
public sealed class PropertyHolder : NodeBase3<AttributeSet>
{
	public PropertyHolder SetAttributeByName(string name)
	{
		return SetAttributeByQName(new TextValue(name));
	}

	public PropertyHolder SetAttributeByQName(TextValue key)
	{
		return Put(AttributeKey.Name, key);
	}

	public string GetName()
	{
		TextValue name = GetObject().GetAsText(AttributeKey.Name);
		if (name == null)
		{
			return null;
		}
		return name.GetValue();
	}

	public PropertyHolder SetElement(ElementWrapper setId)
	{
		return Put(AttributeKey.Element, setId.GetObject());
	}

	public ElementWrapper GetContentElement()
	{
		return ElementWrapper.Wrap(GetObject().Get(AttributeKey.Element));
	}

	public PropertyHolder SetAttributes(AttributeSet map)
	{
		return Put(AttributeKey.Properties, map);
	}

	public AttributeSet GetAttributes()
	{
		return GetOrCreateAttributes(create: false);
	}

	public PropertyHolder SetStringAttribute(string resourceCategory, string name)
	{
		AttributeSet attributes = GetOrCreateAttributes(create: true);
		Value value = attributes.Put(KeyFactory2.CreateKey(resourceCategory), KeyFactory2.CreateKey(name));
		WarnIfReplaced(resourceCategory, value);
		SetModified();
		return this;
	}

	public PropertyHolder SetRelation(string resourceCategory, string name, PropertyHolder value)
	{
		NodeList list = new NodeList();
		list.Add(KeyFactory2.CreateKey(name));
		list.Add(value.GetObject());
		AttributeSet attributes = GetOrCreateAttributes(create: true);
		Value value2 = attributes.Put(KeyFactory2.CreateKey(resourceCategory), list);
		WarnIfReplaced(resourceCategory, value2);
		SetModified();
		return this;
	}

	protected internal override bool IsContainer()
	{
		return true;
	}

	private PropertyHolder Put(AttributeKey key, Value value)
	{
		GetObject().Put(key, value);
		SetModified();
		return this;
	}

	private AttributeSet GetOrCreateAttributes(bool create)
	{
		AttributeSet result = GetObject().GetAsSet(AttributeKey.Properties);
		if (create && result == null)
		{
			result = new AttributeSet();
			Put(AttributeKey.Properties, result);
		}
		return result;
	}

	private void WarnIfReplaced(string resourceCategory, Value value)
	{
		if (value != null)
		{
			ILogWriter logger = LogFactory.GetLogger(typeof(PropertyHolder));
			string text = GetName();
			string text2;
			if (text == null)
			{
				string text3 = StringTable.Get(-1702949647);
				text2 = text3;
			}
			else
			{
				text2 = text;
			}
			string message = text2;
			logger.Warn(MessageFormatter.Format(StringTable.Get(-1702949746), resourceCategory, message));
		}
	}
}
