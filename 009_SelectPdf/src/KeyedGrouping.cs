/*
 * Groups the items of a collection by the value each item's GetCertificates returns, with one list
 * per key in input order, and keeps the collection itself for GetSource.
 */
#nullable enable
using System.Collections;
using System.Collections.Generic;

internal sealed class KeyedGrouping
{
	private readonly ICollection source;
	private readonly IDictionary groups = new Dictionary<CompositeKey2, List<SignatureInfo?>>();

	internal KeyedGrouping(ICollection coll)
	{
		foreach (SignatureInfo item in coll)
		{
			var key = item.GetCertificates();
			var list = (IList?)groups[key];
			list ??= (IList)(groups[key] = new List<SignatureInfo?>(1));
			list.Add(item);
		}

		source = coll;
	}

	internal ICollection GetSource()
	{
		return source;
	}
}
