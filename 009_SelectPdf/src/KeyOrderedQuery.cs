/*
 * Ordering step in a query chain that sorts items by a selected key. The constructor stores the
 * source, key selector, comparer and direction. CreateSorter builds a sorter for this key in front
 * of the next one, then lets any earlier ordering wrap the result, so earlier orderings decide
 * first and later ones only break ties.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;

/// <summary>
/// OrderBy node for enum iterables.
/// </summary>
/// <typeparam name="T0">Iterable type</typeparam>
/// <typeparam name="T1">Sort order type</typeparam>
internal sealed class KeyOrderedQuery<T0, T1> : QueryBase<T0>
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal QueryBase<T0> previousSequence;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal Func<T0, T1> keySelector;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal IComparer<T1> comparer;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal bool descending;

    /// <summary>
    /// Constructor.
    /// </summary>
    /// <param name="items">Enumerable</param>
    /// <param name="func">enumerable type predicate</param>
    /// <param name="comparer">predicate comparer</param>
    /// <param name="descending">whether the order is descending</param>
    internal KeyOrderedQuery(IEnumerable<T0> items, Func<T0, T1> func, IComparer<T1> comparer, bool descending)
    {
        // When func is null nothing is stored, so the source, key selector and comparer all stay
        // null.
        if (func != null)
        {
            source = items;
            previousSequence = null;
            keySelector = func;
            // A null comparer falls back to Comparer<T1>.Default, so keys are compared by their
            // own ordering.
            this.comparer = comparer ?? Comparer<T1>.Default;
            this.descending = descending;
        }
    }

    /// <summary>
    /// Creates the sorter chain for this ordering.
    /// </summary>
    /// <param name="next">Next sorter.</param>
    /// <returns>Sorter.</returns>
    internal override IndexSorter2<T0> CreateSorter(IndexSorter2<T0> next)
    {
        // The given next sorter is passed into this key's comparer and is consulted only when two
        // items have equal keys here.
        IndexSorter2<T0> gen = new KeyedOrderComparer<T0, T1>(keySelector, comparer, descending, next);
        // This constructor always leaves previousSequence null, so the chain is extended only when
        // the field is set elsewhere. In that case the earlier ordering wraps this sorter and
        // becomes the primary key.
        if (previousSequence != null)
            gen = previousSequence.CreateSorter(gen);
        return gen;
    }
}
