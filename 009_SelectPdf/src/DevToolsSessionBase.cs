/*
 * Base for sessions that hold one PDF object as both the provided source and the link target.
 * Connect always refuses, SetTarget rejects null, and syncRoot is a single lock object shared by
 * all instances.
 */
using System;

public abstract class DevToolsSessionBase : ISource, ILink
{
	internal ImageResourceCache imageCache;

	private PdfObject2 target;

	private PropertyBag3 properties = new PropertyBag3();

	private ObjectArray2 objects = new ObjectArray2();
	protected static object syncRoot = new object();

	PdfObject2 ISource.Provide()
	{
		return target;
	}

	bool ILink.Connect(ILink a)
	{
		return false;
	}

	PdfObject2 ILink.Target()
	{
		return target;
	}

	void ILink.SetTarget(PdfObject2 value)
	{
		if (value == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75501422));
		}
		target = value;
	}
}
