/*
 * Match rule over an ObjectTree that sets aside elements whose owner carries one of two labels and
 * processes the tree's child elements that carry one of three labels. TryCollect records a
 * matching element in set and returns false; otherwise it passes each matching child to
 * _cleanWrongXrefEntry and returns true. That method moves the child's children within the tree,
 * takes the child out of the context's dependency cache, and marks it dirty only if TryCollect
 * recorded it earlier.
 */
using System.Collections.Generic;

internal sealed class ReferenceCollector : IMatchRule
{
	private readonly ICollection<ElementState> set = new HashSet<ElementState>();

	public bool TryCollect(ObjectTree tree, ElementState state)
	{
		if (state.Owner() != null)
		{
			string label = state.Owner().GetDescriptor().GetLabel();
			if (StringTable.qdu(-1702948786).Equals(label) || StringTable.qdu(-1702948677).Equals(label))
			{
				set.Add(state);
				return false;
			}
		}
		foreach (ElementState child in tree.IsTypeEntity(state))
		{
			string childLabel = child.Owner().GetDescriptor().GetLabel();
			if (!StringTable.qdu(-1702948603).Equals(childLabel) && !StringTable.qdu(-1702948786).Equals(childLabel) && !StringTable.qdu(-1702948677).Equals(childLabel))
			{
				continue;
			}
			_cleanWrongXrefEntry(child, tree);
		}
		return true;
	}

	/// <summary>
	/// The annotation's wuz runs only when the cache accepted the annotation for this element, and
	/// only after the element itself has gone through the cache. Remove returns true only for
	/// elements added earlier by TryCollect, so only those are marked dirty.
	/// </summary>
	private void _cleanWrongXrefEntry(ElementState exceptionObj, ObjectTree dictUtil)
	{
		dictUtil.MoveChildren(exceptionObj, (ICollection<ElementState>) dictUtil.IsTypeEntity(exceptionObj));
		Context context = dictUtil.GetOwner();
		DependencyCache cache = context.hwh().aefg();
		Annotation2 annotation = new Annotation2(context);
		if (cache.aamr(annotation, exceptionObj))
		{
			cache.aamr(exceptionObj);
			annotation.wuz();
		}
		if (set.Remove(exceptionObj))
		{
			exceptionObj.MarkDirty();
		}
	}
}
