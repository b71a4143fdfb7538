/*
 * A dictionary key made of an ordered list of family names and a BundleContext. The constructor
 * copies the list, so later edits to the caller's list leave the key's equality and hash
 * unchanged. Equality needs the same names in the same order and equal contexts, with two null
 * contexts counting as equal.
 */
using System.Collections.Generic;
using System.Linq;

internal sealed class CompositeKey
{
	private IList<string> families;

	private BundleContext significance;

	internal CompositeKey(IList<string> familyList, BundleContext significance)
	{
		families = new List<string>(familyList);
		this.significance = significance;
	}

	public override bool Equals(object obj)
	{
		if (this == obj)
		{
			return true;
		}
		if (obj == null || GetType() != obj.GetType())
		{
			return false;
		}
		CompositeKey other = (CompositeKey)obj;
		if (families.SequenceEqual(other.families))
		{
			if (significance == null)
			{
				return other.significance == null;
			}
			return significance.Equals(other.significance);
		}
		return false;
	}

	public override int GetHashCode()
	{
		int num = 0;
		if (families != null)
		{
			foreach (string family in families)
			{
				// Folds each name in order with a multiplier of 31, nulls counting 0, so an empty
				// list with a null context hashes to 0.
				num = 31 * num + ((family != null) ? family.GetHashCode() : 0);
			}
		}
		return 31 * num + ((significance != null) ? significance.GetHashCode() : 0);
	}
}
