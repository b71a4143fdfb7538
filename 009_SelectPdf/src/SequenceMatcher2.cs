/*
 * Holds one chained-context rule made of backtrack, input and lookahead parts, and answers
 * per-position glyph tests for the SchemaBase matching code. Each constructor picks a mode through
 * the flags: raw glyph ids, class values from a CodeMap or CandidateProvider, or per-position id
 * sets. Matches tests input positions, MatchesAlternate tests backtrack positions and
 * MatchesDefault tests lookahead positions. GetSize, GetLimit and GetOffset give the lengths of
 * those parts.
 */
using System;
using System.Collections;
using System.Collections.Generic;

internal sealed class SequenceMatcher2 : SchemaBase
{

	private int[] input;

	private int[] backtrack;

	private int[] lookahead;

	private CodeMap classMap;

	private Node2[] rules;

	private IList<ICollection<int>> inputSets;

	private IList<ICollection<int>> backtrackSets;

	private IList<ICollection<int>> lookaheadSets;

	private CandidateProvider provider;

	private bool matchLookaheadDirectly;

	private bool matchBacktrackDirectly;

	private bool useInputSets;

	private bool useClassMap;

	private bool useProvider;

	private bool useAllSets;

	internal SequenceMatcher2(int[] input, Node2[] rules)
	{
		this.input = input;
		this.rules = rules;
	}

	internal SequenceMatcher2(int[] backtrack, int[] input, int[] lookahead, Node2[] rules)
	{
		this.backtrack = backtrack;
		this.input = input;
		this.lookahead = lookahead;
		this.rules = rules;
		matchBacktrackDirectly = true;
		matchLookaheadDirectly = true;
	}

	internal SequenceMatcher2(MatchContext context, int[] input, Node2[] rules)
	{
		this.input = input;
		this.rules = rules;
		classMap = context.Lookup();
		useClassMap = true;
	}

	internal SequenceMatcher2(IList<ICollection<int>> inputSets, Node2[] rules)
	{
		this.inputSets = inputSets;
		this.rules = rules;
		useInputSets = true;
	}

	internal SequenceMatcher2(CandidateProvider provider, int[] backtrack, int[] input, int[] lookahead, Node2[] rules)
	{
		this.provider = provider;
		this.backtrack = backtrack;
		this.input = input;
		this.lookahead = lookahead;
		this.rules = rules;
		useProvider = true;
	}

	internal SequenceMatcher2(IList<ICollection<int>> backtrackSets, IList<ICollection<int>> inputSets, IList<ICollection<int>> lookaheadSets, Node2[] rules)
	{
		this.backtrackSets = backtrackSets;
		this.inputSets = inputSets;
		this.lookaheadSets = lookaheadSets;
		this.rules = rules;
		useAllSets = true;
	}

	/// <summary>
	/// In the set modes, Matches and GetSize read through whatever list is set here.
	/// </summary>
	internal IList<ICollection<int>> ChildSets()
	{
		return inputSets;
	}

	internal void ChildSets(IList<ICollection<int>> sets)
	{
		inputSets = sets;
	}

	internal override int GetSize()
	{
		// Matches reads input[position - 1], so array modes test positions 1 to input.Length; for
		// example, input {5, 7} gives a size of 3, and Matches(7, 2) compares against input[1].
		if (!useInputSets && !useAllSets)
		{
			return input.Length + 1;
		}
		return inputSets.Count;
	}

	internal override int GetOffset()
	{
		if (useAllSets)
		{
			return lookaheadSets.Count;
		}
		return lookahead.Length;
	}

	internal override int GetLimit()
	{
		if (useAllSets)
		{
			return backtrackSets.Count;
		}
		return backtrack.Length;
	}

	internal override Node2[] GetRules()
	{
		return rules;
	}

	internal override bool Matches(int value, int position)
	{
		// The checks run in a fixed order: class map, then sets, then provider, then raw ids. The
		// set modes index inputSets by position directly, without the minus-one shift.
		if (useClassMap)
		{
			return classMap.Lookup(value) == input[position - 1];
		}
		if (useInputSets || useAllSets)
		{
			return inputSets[position].Contains(value);
		}
		if (useProvider)
		{
			// The provider's secondary map classifies input glyphs, its primary map classifies
			// backtrack glyphs and its tertiary map classifies lookahead glyphs.
			return provider.GetSecondary().Lookup(value) == input[position - 1];
		}
		return value == input[position - 1];
	}

	internal override bool MatchesDefault(int value, int position)
	{
		if (matchLookaheadDirectly)
		{
			return value == lookahead[position];
		}
		if (useProvider)
		{
			return provider.GetTertiary().Lookup(value) == lookahead[position];
		}
		// Without direct or provider data, this is false unless every part was given as sets.
		return useAllSets && lookaheadSets[position].Contains(value);
	}

	internal override bool MatchesAlternate(int value, int position)
	{
		if (matchBacktrackDirectly)
		{
			return value == backtrack[position];
		}
		if (useProvider)
		{
			return provider.GetPrimary().Lookup(value) == backtrack[position];
		}
		return useAllSets && backtrackSets[position].Contains(value);
	}
}
