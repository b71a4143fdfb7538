/*
 * Stores DocumentColumn entries as attribute sets in the NodeList found under AttributeKey.afdd.
 * Each call looks that list up again, and the methods that change it return this for chaining.
 */
using System.Collections.Generic;

internal sealed partial class ChunkedList : PropertyBag
{
	public ChunkedList(IList<DocumentColumn> values)
		: this()
	{
		NodeList list = lqq().aags(AttributeKey.afdd);
		foreach (DocumentColumn item in values)
		{
			list.piq(item.lqq());
		}
	}

	public ChunkedList Append(DocumentColumn column)
	{
		NodeList list = lqq().aags(AttributeKey.afdd);
		list.piq(column.lqq());
		// Only Append calls ujm afterwards; the constructor and RemoveAt do not.
		ujm();
		return this;
	}

	public DocumentColumn Get(int index)
	{
		AttributeSet attributes = lqq().aags(AttributeKey.afdd).wlc(index);
		if (attributes == null)
		{
			return null;
		}
		return new DocumentColumn(attributes);
	}

	public ChunkedList RemoveAt(int index)
	{
		NodeList list = lqq().aags(AttributeKey.afdd);
		list.wld(index);
		return this;
	}

	public int GetCount()
	{
		return lqq().aags(AttributeKey.afdd).wlb();
	}
}
