/*
 * Builds a named bound text field and rejects a null name. It passes the properties to rqx, keeps
 * the writer and then applies the name.
 */
using System;
using System.Drawing;

internal sealed class NamedShape : BoundTextField
{
	private DocumentWriter2 writer;

	internal NamedShape(PropertyBag3 properties, DocumentWriter2 documentWriter, RectangleF bounds, string name)
		: base(properties, documentWriter, bounds, name)
	{
		if (name == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75564301));
		}
		rqx(properties);
		writer = documentWriter;
		__n7baff8b3f8efde746a3d1825(name);
	}
}
