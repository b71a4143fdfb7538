/*
 * Base for document tree nodes, each backed by a property dictionary that ISource.Provide returns.
 * The constructor calls the virtual Initialize, which stores a fixed name entry; overrides
 * therefore run before subclass constructor bodies. SetParent rejects null, and only a changed
 * parent is rewritten, as a one-element reference array under a fixed key.
 */
using System;

public abstract class NodeBase : ISource
{
	private NodeBase parent;

	private PropertyBag3 properties = new PropertyBag3();

	protected NodeBase()
	{
		Initialize();
	}

	public NodeBase GetParent()
	{
		return parent;
	}

	public void SetParent(NodeBase a)
	{
		if (a == null)
		{
			throw new global::System.ArgumentNullException(StringResolver.Decode(-75574824));
		}
		if (parent != a)
		{
			parent = a;
			GetObservers().SetArray(StringResolver.Decode(-75574824), new PdfObject2[] { new ValueReference(parent) });
		}
	}

	internal PropertyBag3 GetObservers()
	{
		return properties;
	}

	protected virtual void Initialize()
	{
		GetObservers().SetEntry(StringResolver.Decode(-75527449), new PdfName(StringResolver.Decode(-75574825)));
	}

	PdfObject2 ISource.Provide()
	{
		return properties;
	}
}
