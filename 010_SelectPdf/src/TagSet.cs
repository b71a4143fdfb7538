/*
 * Keeps Tag values in a HashSet, so it holds no duplicates, and reports whether each add changed
 * the set.
 */
using System;
using System.Collections.Generic;

public sealed class TagSet
{
	private System.Collections.Generic.ICollection<Tag> tags;
	public TagSet()
	{
		tags = new System.Collections.Generic.HashSet<Tag>();
	}

	/// <summary>
	/// True only when the count grew, so adding a tag that is already present returns false.
	/// </summary>
	public bool TryAdd(Tag tag)
	{
		TagSet self = this;
		int countBefore = self.tags.Count;
		TagSet target = this;
		System.Collections.Generic.ICollection<Tag> collection = target.tags;
		Tag added = tag;
		collection.Add(added);
		bool changed = !(countBefore == tags.Count);
		return changed;
	}

	/// <summary>
	/// Returns the live collection, not a copy, so callers' edits change this set.
	/// </summary>
	public System.Collections.Generic.ICollection<Tag> GetTags()
	{
		TagSet self = this;
		System.Collections.Generic.ICollection<Tag> result = self.tags;
		return result;
	}
}
