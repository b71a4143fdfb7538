/*
 * Turns the source element's values into one of two lists. Every value whose ASN.1 form is an
 * ItemCollection is wrapped as a ChainElement or an AlternateElement, and all other values are
 * skipped. The list is then handed to RouteResolver under a fixed name, and a source with no
 * values still yields a resolved empty list.
 */
using System.Collections;

internal sealed class ItemListBuilder
{
	private readonly SourceElement source;

	internal ItemListBuilder(SourceElement source)
	{
		this.source = source;
	}

	public IContainerSource CreateDisplayItems()
	{
		IAttributeValue values = source.GetValues();
		if (values != null)
		{
			// Capacity is the full value count, but the list can end up shorter because entries
			// that are not collections are dropped.
			IList items = ListFactory.CreateList(values.GetCount());
			foreach (object entry in values)
			{
				Asn1Object2 value = ((Asn1Object)entry).ToAsn1Object();
				if (value is ItemCollection)
				{
					items.Add(new ChainElement(ChainElementReader.GetInstance(value)));
				}
			}
			return RouteResolver.ResolveRoute(StringTable.GetString(-1703185720), new ListValue(items));
		}
		return RouteResolver.ResolveRoute(StringTable.GetString(-1703185720), new ListValue(ListFactory.CreateEmptyList()));
	}

	public IContainerSource CreateAlternateItems()
	{
		IAttributeValue values = source.GetValues();
		if (values != null)
		{
			IList items = ListFactory.CreateList(values.GetCount());
			foreach (object entry in values)
			{
				Asn1Object2 value = ((Asn1Object)entry).ToAsn1Object();
				if (value is ItemCollection)
				{
					items.Add(new AlternateElement(AlternateElementReader.GetInstance(value)));
				}
			}
			return RouteResolver.ResolveRoute(StringTable.GetString(-1703185685), new ListValue(items));
		}
		return RouteResolver.ResolveRoute(StringTable.GetString(-1703185685), new ListValue(ListFactory.CreateEmptyList()));
	}

	public SourceElement GetSource()
	{
		return source;
	}
}
