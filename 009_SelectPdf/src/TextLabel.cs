/*
 * Keeps a label's text in a named object and, during the control's build step, writes that object
 * and a fixed name entry into the control's property dictionary.
 */
using System;
using System.Drawing;

internal sealed class TextLabel : ValueBoundControl
{
	private NamedObject nameObject = new NamedObject();

	public TextLabel(RectangleF bounds)
		: base(bounds)
	{
	}

	public TextLabel(RectangleF bounds, string text)
		: base(bounds)
	{
		if (text == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75564774));
		}
		this.SetName(text);
	}

	public string GetName()
	{
		return nameObject.GetName();
	}

	public void SetName(string value)
	{
		if (value == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75564774));
		}
		// Only a changed value is forwarded, so setting the same text again leaves the named
		// object untouched.
		if (nameObject.GetName() != value)
		{
			nameObject.SetName(value);
		}
	}

	public override NodeBase GetValueProvider()
	{
		return base.GetValueProvider();
	}

	public override void SetValueProvider(NodeBase value)
	{
		base.SetValueProvider(value);
		// Reparents the named object so it follows whatever node the control is bound to.
		nameObject.SetParent(value);
	}

	protected override void __n7baff8b3f8efde746a3d1825()
	{
		base.__n7baff8b3f8efde746a3d1825();
		// These entries are written after the base step, so they come after anything the base
		// adds.
		GetProperties().arpu(StringResolver.Decode(-75527467), new PdfName(StringResolver.Decode(-75759535)));
		GetProperties().arpp(StringResolver.Decode(-75685348), nameObject);
	}
}
