/*
 * Applies lists of indexes to Context objects against a target context fixed at construction. A
 * bind may first call the target's hwf or hwl, when the matching constructor flag is set and p
 * reports true from hwe or hwr. It then passes the indexes and the target to p.hvl, and calls
 * p.hwc afterwards if SetFlag(true) was called. Commit calls hwc on the target.
 */
using System.Collections.Generic;

internal sealed class RuleSetBuilder
{
	private Context context;

	private bool commitAfter;

	private bool releaseFirst;

	private bool clearFirst;

	public RuleSetBuilder(Context p, bool remove, bool clear)
	{
		context = p;
		releaseFirst = remove;
		clearFirst = clear;
	}

	public RuleSetBuilder SetFlag(bool waitFor)
	{
		commitAfter = waitFor;
		return this;
	}

	/// <summary>
	/// The range is inclusive: start 2 and end 4 bind 2, 3 and 4. When end is less than start the
	/// capacity is negative and the List constructor throws ArgumentOutOfRangeException.
	/// </summary>
	public RuleSetBuilder Bind(Context p, int start, int end)
	{
		IList<int> indexes = new List<int>(end - start);
		for(int i = start; i <= end; i++)
			indexes.Add(i);
		return BindIndices(p, indexes);
	}

	/// <summary>
	/// The release and clear checks run before hvl, so any release or clear of the target happens
	/// before the new indexes are applied.
	/// </summary>
	public RuleSetBuilder BindIndices(Context p, IList<int> indexes)
	{
		if(releaseFirst && p.hwe())
			context.hwf();
		if(clearFirst && p.hwr())
			context.hwl();
		p.hvl(indexes, context);
		if(commitAfter)
			p.hwc();
		return this;
	}

	public void Commit()
	{
		context.hwc();
	}
}
