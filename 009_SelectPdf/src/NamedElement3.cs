/*
 * Represents a named destination entry backed by a property dictionary. The name is stored there
 * as text, and the destination item is written into it as a wrapped object. When built from a
 * name, it registers a changing handler so the item entry is rewritten on every change. When built
 * from an existing dictionary and writer, it skips that setup.
 */
using System;

public class NamedElement3 : ISource
{
	public NamedElement3(string name)
	{
		if (name == null)
			throw new ArgumentNullException(StringResolver.Decode(-75564409));
		// SetName runs before Initialize, so the name is written before the changing handler
		// exists.
		SetName(name);
		Initialize();
	}

	/// <summary>
	/// Replaces the field defaults and never calls Initialize, so no handler or type entry is
	/// added.
	/// </summary>
	internal NamedElement3(PropertyBag3 properties, DocumentWriter2 binder)
	{
		_properties = properties;
		_binder = binder;
	}

	/// <summary>
	/// 
	/// Gets the item.
	/// 
	/// </summary>
	public virtual PdfDestination2 Item()
	{
		return _item;
	}

	/// <summary>
	/// 
	/// Sets the item.
	/// 
	/// </summary>
	public virtual void SetItem(PdfDestination2 value)
	{
		if (value == null)
			throw new ArgumentNullException(StringResolver.Decode(-75564383));
		// Assigning the same instance again writes nothing.
		if (!ReferenceEquals(value, _item))
		{
			_item = value;
			Properties().SetWrapped(StringResolver.Decode(-75684883), (ISource)_item);
		}
	}

	public virtual string Name()
	{
		string value = null;
		// Returns null when the entry is absent or is not a TextValue.
		TextValue source = Properties().GetValue(StringResolver.Decode(-75526413)) as TextValue;
		if (source != null)
			value = source.acky();
		return value;
	}

	public virtual void SetName(string value)
	{
		if (value == null)
			throw new ArgumentNullException(StringResolver.Decode(-75564409));

		Properties().SetText(StringResolver.Decode(-75526413), value);
	}

	internal PropertyBag3 Properties()
	{
		return _properties;
	}

	internal DocumentWriter2 Binder()
	{
		return _binder;
	}

	internal void Initialize()
	{
		Properties().AddChangingHandler(new FrameHandler(OnPropertiesChanging));
		Properties().SetEntry(StringResolver.Decode(-75685778), new PdfName(StringResolver.Decode(-75576520)));
	}

	private void OnPropertiesChanging(object sender, ContextEventArgs2 e)
	{
		Properties().SetWrapped(StringResolver.Decode(-75684883), (ISource)_item);
	}

	PdfObject2 ISource.Provide()
	{
		return _properties;
	}

	PdfDestination2 _item;

	PropertyBag3 _properties = new PropertyBag3();

	DocumentWriter2 _binder = new DocumentWriter2();
}
