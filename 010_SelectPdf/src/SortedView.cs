/*
 * Copies a module collection and sorts the copy through CollectionWrappers.ukj, using a
 * SortComparer built from lower-cased key names and a BundleContext. The comparer walks the keys
 * in order and stops at the first one that tells the two modules apart.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;

internal sealed partial class SortedView
{
	private sealed partial class SortComparer : IComparer<ModuleId>
	{
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		internal IList<string> keyNames;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		internal IList<BundleContext> keyEvaluators;

		/// <summary>
		/// With no sort keys, only sortDirection is stored and keyNames stays empty, so Compare
		/// returns 0 for every pair.
		/// </summary>
		internal SortComparer(IList<string> sortOrder, BundleContext sortDirection)
		{
			keyNames = new List<string>();
			keyEvaluators = new List<BundleContext>();
			if (sortOrder != null && sortOrder.Count > 0)
			{
				foreach (string item in sortOrder)
				{
					string text = item.ToLowerInvariant();
					keyNames.Add(text);
					keyEvaluators.Add(wxj(text, sortDirection));
				}
			}
			else
			{
				keyEvaluators.Add(sortDirection);
			}
		}

		public int Compare(ModuleId x, ModuleId y)
		{
			int num = 0;
			for (int i = 0; i < keyNames.Count && num == 0; i++)
			{
				BundleContext evaluator = keyEvaluators[i];
				string key = keyNames[i];
				// For one particular key name, the evaluator gets lww(true) on every comparison,
				// before scoring.
				if (GeneralExtensions.EqualsIgnoreCase(StringTable.qdu(-1702892767), key))
				{
					evaluator.lww(true);
				}
				bool lastCondition = i == keyNames.Count - 1;
				// Scores y minus x, so the result is positive when y scores higher. The last key
				// is also told that it is last.
				num = wxj(key, evaluator, y, lastCondition) - wxj(key, evaluator, x, lastCondition);
			}
			return num;
		}
	}

	protected internal IList<ModuleId> items;

	public SortedView(ICollection<ModuleId> modules, IList<string> sortOrder, BundleContext sortDirection)
	{
		items = new List<ModuleId>(modules);
		CollectionWrappers.ukj(items, CreateComparer(sortOrder, sortDirection));
	}

	/// <summary>
	/// Throws when the source collection was empty.
	/// </summary>
	public ModuleId GetFirst()
	{
		return items[0];
	}

	public IEnumerable<ModuleId> GetItems()
	{
		return items;
	}

	protected internal IComparer<ModuleId> CreateComparer(IList<string> sortOrder, BundleContext sortDirection)
	{
		return new SortComparer(sortOrder, sortDirection);
	}
}
