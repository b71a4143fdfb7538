using System;
using System.Collections.Generic;
using System.Diagnostics;

/// <summary>
/// Ordering stage of a sequence that sorts its elements by a key.
/// </summary>
/// <typeparam name="TSource">Element type.</typeparam>
/// <typeparam name="TKey">Key type.</typeparam>
internal sealed class OrderByStage<TSource, TKey> : SourceSequence<TSource>
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal SourceSequence<TSource> inner;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal Func<TSource, TKey> keySelector;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal IComparer<TKey> comparer;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal bool descending;

    /// <summary>
    /// Initializes a new instance of the <see cref="OrderByStage{TSource,TKey}" /> class.
    /// </summary>
    /// <param name="source">An <see cref="System.Collections.Generic.IEnumerable{TSource}" />.</param>
    /// <param name="keySelector">A <see cref="System.Func{TSource,TKey}" />.</param>
    /// <param name="comparer">An <see cref="System.Collections.Generic.IComparer{TKey}" />.</param>
    /// <param name="descending">set to <c>true</c> if descending; otherwise, <c>false</c>.</param>
    internal OrderByStage(IEnumerable<TSource> source, Func<TSource, TKey> keySelector, IComparer<TKey> comparer, Boolean descending)
    {
        if (keySelector == null)
        {
            throw new Exception(StringResolver.Decode(-75566771));
        }

        this.source = source;
        inner = null;
        this.keySelector = keySelector;
        this.comparer = comparer != null ? comparer : Comparer<TKey>.Default;
        this.descending = descending;
    }

    internal override IndexSorter<TSource> Transform(IndexSorter<TSource> next)
    {
        IndexSorter<TSource> sorter = new KeySortComparer<TSource, TKey>(keySelector, comparer, descending, next);

        if(inner != null)
        {
            sorter = inner.Transform(sorter);
        }

        return sorter;
    }
}
