/*
 * Places layout items on the current target node. When a held item would crowd out the next one,
 * it tries smaller splits before committing. Subclasses supply ProcessItem and ResolveTarget, and
 * every assignment to Current here also sets CurrentCost from its code. Deferred items are
 * replayed through hrw whenever a step starts.
 */
using System;
using System.Collections.Generic;

internal abstract class PlacementSearch : NodeBase
{
	protected internal FlaggedCloneable Current;
	protected internal int CurrentCost;

	/// <summary>
	/// When true, placed items are processed at once; when false, they are collected and appended
	/// to ofl for ProcessQueues.
	/// </summary>
	protected internal bool KeepAll = true;
	protected internal IList<IIterator> Children = new List<IIterator>();
	internal IList<ElementContext> RecordedSteps;
	private IIterator pendingItem;
	private Candidate pendingCandidate;
	private ScoreHelper scoreHelper;
	private CodedValue savedTarget;
	private IList<IIterator> deferredItems = new List<IIterator>();
	private bool deferredPending;

	protected internal abstract void ProcessItem(IIterator item);

	protected internal abstract CodedValue ResolveTarget(Candidate candidate);

	public virtual void ProcessQueues()
	{
		foreach (IIterator item in ofl)
		{
			ProcessItem(item);
		}
		foreach (IIterator item in ofm)
		{
			ProcessItem(item);
		}
		ofl.Clear();
		ofm.Clear();
	}

	public override Candidate Evaluate(ContextInfo context)
	{
		throw new InvalidOperationException(StringTable.qdu(-1702914440));
	}

	public virtual CodedValue GetCurrentNode()
	{
		if (Current == null)
		{
			StartStep(null);
		}
		return Current;
	}

	/// <summary>
	/// Commits an item. Current's xxj drops by the candidate's xxj (500 minus 120 leaves 380), and
	/// Current is disabled once anything was consumed or bas.pkv holds for the item.
	/// </summary>
	protected internal virtual void RollbackItem(IIterator item, IList<IIterator> list, Candidate candidate)
	{
		if (Current != null)
		{
			float consumed = candidate.plt().GetTarget().xxj();
			Current.GetTarget().xxi(Current.GetTarget().xxj() - consumed);
			if (Current.GetEnabled() && (consumed > 0f || bas.pkv(item)))
			{
				Current.SetEnabled(false);
			}
			PlaceItem(item, list);
		}
		if (!KeepAll)
		{
			GeneralExtensions.AddRange(ofl, list);
		}
	}

	protected internal virtual void RunPass()
	{
		ProcessChildren(true);
	}

	internal virtual void ProcessChildren(bool all)
	{
		ICollection<IIterator> set = new HashSet<IIterator>();
		int num = 0;
		// Count is re-read on each pass, so children appended by ProcessItem are visited in this
		// same call.
		while (num < Children.Count)
		{
			IIterator item = Children[num];
			// Without all, only children whose hrw code is below Current's code are processed;
			// children with no hrw are dropped unprocessed.
			if (all || (item.hrw() != null && item.hrw().GetCode() < Current.GetCode()))
			{
				ProcessItem(item);
				set.Add(item);
			}
			else if (item.hrw() == null)
			{
				set.Add(item);
			}
			num++;
		}
		// Removal happens after the loop, so indices stay valid while iterating.
		GeneralExtensions.RemoveWhereContained(Children, set);
	}

	private void PlaceItem(IIterator item, IList<IIterator> list)
	{
		mki(item, Current.GetTarget());
		if (KeepAll)
		{
			ProcessItem(item);
		}
		else
		{
			list.Add(item);
		}
	}

	private void ResolveDeferred(IIterator item)
	{
		if (pendingItem != null)
		{
			bool flag;
			CodedValue trial = Current.Clone();
			// The incoming item is evaluated in the space left after the pending candidate; any
			// code but 3 commits the pending item unchanged.
			trial.GetTarget().xxi(trial.GetTarget().xxj() - pendingCandidate.plt().GetTarget().xxj());
			flag = false;
			if (item.jyv(this).Evaluate(new ContextInfo(trial)).pls() != 3)
			{
				RollbackItem(pendingItem, new List<IIterator>(), pendingCandidate);
				flag = true;
			}
			else
			{
				float available = pendingCandidate.plt().GetTarget().xxj();
				IList<float> list = new List<float>();
				// Split sizes step down from the pending amount by 35, up to five times, while
				// staying above half of it. For example, 200 gives 165 and 130, since 95 is not
				// above 100.
				float step = 35f;
				int num2 = 1;
				while (num2 <= 5 && available - step * num2 > available / 2f)
				{
					list.Add(available - step * num2);
					num2++;
				}
				int num3 = 0;
				while (num3 < list.Count && !flag)
				{
					float split = list[num3];
					FlaggedCloneable splitNode = (FlaggedCloneable)Current.Clone();
					splitNode.GetTarget().xxi(split).jht(Current.GetTarget().xxj() - split);
					Candidate first = pendingItem.jyv(this).Evaluate(new ContextInfo(splitNode.Clone()));
					if (first.pls() == 2)
					{
						FlaggedCloneable saved = Current;
						StartStep(first);
						Candidate second = first.plv().Evaluate(new ContextInfo(Current.Clone()));
						if (second.pls() == 1)
						{
							CodedValue rest = Current.Clone();
							rest.GetTarget().xxi(rest.GetTarget().xxj() - second.plt().GetTarget().xxj());
							if (item.jyv(this).Evaluate(new ContextInfo(rest)).pls() != 3)
							{
								// Success: the first part is committed on the split node, then the
								// plv part is committed on the next node with the second
								// candidate.
								flag = true;
								Current = splitNode;
								CurrentCost = splitNode.GetCode();
								RollbackItem(first.plu(), new List<IIterator>(), first);
								StartStep(first);
								RollbackItem(first.plv(), new List<IIterator>(), second);
							}
						}
						if (!flag)
						{
							// Only Current and CurrentCost are restored here; RecordedSteps and
							// savedTarget keep what the trial StartStep set.
							Current = saved;
							CurrentCost = saved.GetCode();
						}
					}
					num3++;
				}
			}
			if (!flag && !Current.GetEnabled())
			{
				FlaggedCloneable saved = Current;
				StartStep(null);
				Candidate retry = pendingItem.jyv(this).Evaluate(new ContextInfo(Current.Clone()));
				if (retry.pls() == 1)
				{
					CodedValue rest = Current.Clone();
					rest.GetTarget().xxi(rest.GetTarget().xxj() - retry.plt().GetTarget().xxj());
					if (item.jyv(this).Evaluate(new ContextInfo(rest)).pls() != 3)
					{
						flag = true;
						RollbackItem(pendingItem, new List<IIterator>(), pendingCandidate);
					}
				}
				if (!flag)
				{
					Current = saved;
					CurrentCost = saved.GetCode();
				}
			}
			// Every path commits the pending item exactly once. When nothing else worked, a log
			// message is written and the item is committed with its original candidate.
			if (!flag)
			{
				LogFactory.pee(typeof(PlacementSearch)).hgk(StringTable.qdu(-1702914514));
				RollbackItem(pendingItem, new List<IIterator>(), pendingCandidate);
			}
			pendingItem = null;
			pendingCandidate = null;
		}
	}

	private void StartStep(Candidate candidate)
	{
		// savedTarget snapshots Current only after ResolveTarget runs, so it reflects the new
		// node; deferred items are replayed last.
		RecordedSteps = new List<ElementContext>();
		Current = (FlaggedCloneable)ResolveTarget(candidate);
		if (Current != null)
		{
			CurrentCost = Current.GetCode();
		}
		savedTarget = Current == null ? null : Current.Clone();
		FlushDeferred();
	}

	private void DrainDeferred()
	{
		bool trackScore = true.Equals(ofw(89));
		while (!GeneralExtensions.IsEmpty(deferredItems))
		{
			if (trackScore)
			{
				scoreHelper = new ScoreHelper(this, null);
			}
			StartStep(null);
		}
	}

	private void FlushDeferred()
	{
		deferredPending = false;
		// The list is copied and cleared before replaying, so items that hrw defers again land in
		// the emptied list for the next flush instead of altering the one being iterated.
		List<IIterator> list = new List<IIterator>(deferredItems);
		deferredItems.Clear();
		foreach (IIterator item in list)
		{
			hrw(item);
		}
	}
}
