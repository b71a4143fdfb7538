using System;
using System.Collections.Generic;
using System.Linq;

namespace SYTAREX.Extensions
{
    public static class EnumerableExtensions
    {
        public static IEnumerable<(T, T)> CartesianProduct<T>(
            this IEnumerable<T> As, IEnumerable<T> Bs)
        {
            // Bs is enumerated again for each element of As.
            return As.SelectMany(_ => Bs, (a, b) => (a, b));
        }

        // Produce a lazily evaluated cartesian product
        public static IEnumerable<IEnumerable<T>> CartesianProduct<T>(this IEnumerable<IEnumerable<T>> input)
        {
            // Seed with singleton empty IEnumerable<T>
            var seed = new List<IEnumerable<T>>() { Enumerable.Empty<T>() };
            // The seed is one empty sequence, so an empty input yields one empty tuple, while any
            // empty inner sequence yields no tuples. Each inner sequence is enumerated again for
            // every prefix.
            return input.Aggregate<IEnumerable<T>, IEnumerable<IEnumerable<T>>>(seed, (acc, n) => acc.SelectMany(_ => n, (lst, x) => lst.Concat(new[] { x })));
        }

        public static IEnumerable<T[]> CartesianProduct_Arrays<T>(
            this IEnumerable<IEnumerable<T>> input)
        {
            var seed = new List<IEnumerable<T>>() { Enumerable.Empty<T>() };
            // Each tuple is copied into its own array as it is enumerated.
            return input.Aggregate<IEnumerable<T>, IEnumerable<IEnumerable<T>>>(seed, (acc, n) => acc.SelectMany(_ => n, (lst, x) => lst.Concat(new[] { x })))
                        .Select(x => x.ToArray());
        }


        public static IEnumerable<IEnumerable<T>> CartesianProductNoDups<T>(this IEnumerable<IEnumerable<T>> input)
        {
            // Seed with singleton empty IEnumerable<T>
            var seed = new List<IEnumerable<T>>() { Enumerable.Empty<T>() };

            // Contains uses default equality, so a value equal to one already in the prefix is
            // excluded even when it comes from another position. For [[1,2],[1,2]] this gives
            // (1,2) and (2,1).
            return input.Aggregate<IEnumerable<T>, IEnumerable<IEnumerable<T>>>(seed, (acc, n) => acc.SelectMany(z => n.Where(nn => !z.Contains(nn)), (lst, x) => lst.Concat(new[] { x })));
        }

        public static IEnumerable<(T, U, V)> Combinations<T, U, V>(IEnumerable<T> ts, IEnumerable<U> us, IEnumerable<V> vs)
        {
            // us is enumerated again for each t, and vs again for each (t, u).
            foreach (var t in ts)
                foreach (var u in us)
                    foreach (var e in vs)
                    yield return (t, u, e);
        }


        ///  <example>(new[] { "A", "B", "1", "2", "3" }).CombinationsWithoutRepetition(n: 2) => AB A1 A2 A3 B1 B2 B3 12 13 23</example>
        public static IEnumerable<IEnumerable<T>> CombinationsWithoutRepetition<T>(
            this IEnumerable<T> l,
            int n
        )
        {
            // Count() enumerates l once, and Zip enumerates it again for every level, so l must
            // give the same items on each pass. With n = 0 there is one empty result; with n > m
            // there are none.
            var m = l.Count();

            // Index every element to track the right candidates for the next element
            var indexedChars =
                Enumerable.Range(0, n).Select(_ => Enumerable.Range(0, m).Zip(l, (a, b) => (b, a)));

            var seed = new List<IEnumerable<(T, int)>>() { Enumerable.Empty<(T, int)>() };
            return
                indexedChars.Aggregate<IEnumerable<(T, int)>, IEnumerable<IEnumerable<(T, int)>>>(seed, (acc, y) => acc.SelectMany(z => y.Where(yy => !z.Any() || yy.Item2 > z.Last().Item2),
                        (lst, x) => lst.Concat(new[] { x })))
            .Select(x => x.Select(y => y.Item1));
        }


        /// <example> new[] { 1,2,3 }.ConsecutivePairs() => ((1,2),(2,3))</example>
        public static IEnumerable<(T, T)> ConsecutivePairs<T>(this IEnumerable<T> l, bool wrapAround = false)
        {
            using var iter = l.GetEnumerator();
            if (!iter.MoveNext())
            {
                yield break;
            }

            var count = 1;
            var first = iter.Current;
            var prev = first;

            while(iter.MoveNext())
            {
                yield return (prev, iter.Current);
                prev = iter.Current;
                count++;
            }

            // The count > 1 check stops a single element from pairing with itself. With
            // wrapAround, 1, 2, 3 gives (1,2), (2,3), (3,1).
            if (wrapAround && count > 1)
            {
                yield return (prev, first);
            }
        }


        public static IEnumerable<T> DistinctSequentially<T>(this IEnumerable<T> values)
        {
            return values.DistinctSequentially(EqualityComparer<T>.Default);
        }


        public static IEnumerable<T> DistinctSequentially<T>(this IEnumerable<T> values, IEqualityComparer<T> comparer)
        {
            using var en = values.GetEnumerator();
            
            if (!en.MoveNext()) {
                yield break;
            }

            var last = en.Current;
            yield return last;

            while (en.MoveNext()) {
                if(!comparer.Equals(en.Current, last))
                    yield return en.Current;
                
                // Each element is compared with the element just before it, not with the last one
                // yielded, so 1, 1, 2, 2, 1 gives 1, 2, 1.
                last = en.Current;
            }
        }


        /// <summary>
        /// Each returned Range is inclusive at both ends, and its end is the index of the run's
        /// last element, not one past it. For a, a, b this yields 0..1 and 2..2.
        /// </summary>
        public static IEnumerable<Range> FindConsecutiveValueRanges<T>(this IEnumerable<T> elements, Func<T, bool> where = null, IEqualityComparer<T> comparer = null) 
        {
            comparer ??= EqualityComparer<T>.Default;
            
            using var en = elements.GetEnumerator();
            if (!en.MoveNext()) {
                yield break;
            }

            var prev = en.Current;
            var i = 1;
            Index start = 0;
            while (en.MoveNext()) {
                var current = en.Current;
                if (!comparer.Equals(prev, current)) {
                    // The filter tests the value of the run that just ended. Runs it rejects are
                    // skipped, but start still advances, so every index stays a position in the
                    // full sequence.
                    if(where == null || where(prev))
                        yield return start..(i-1);
                    
                    start = i;
                }

                prev = current;
                i++;
            }

            // The final run has no following change to close it, so it is emitted here. An empty
            // input yields nothing because of the early exit above.
            if(where == null || where(prev))
                yield return start..(i-1);
        }


        /// <summary>
        /// defaultValue is returned only when the sequence is empty.
        /// </summary>
        public static TSource FirstOrDefault<TSource>(this IEnumerable<TSource> source, TSource defaultValue) {
            using var e = source.GetEnumerator();
            return e.MoveNext() ? e.Current : defaultValue;
        }

        /// <summary>
        /// defaultValue is returned when no element matches, including when the sequence is empty.
        /// </summary>
        public static TSource FirstOrDefault<TSource>(this IEnumerable<TSource> source, Func<TSource, bool> predicate, TSource defaultValue) {
            using var e = source.GetEnumerator();
            while (e.MoveNext())
                if (predicate(e.Current))
                    return e.Current;

            return defaultValue;
        }

        public static void ForEach<T>(this IEnumerable<T> elems, Action<int, T> action)
        {
            // The index starts at 0 and counts every element.
            var i = 0;
            foreach(var e in elems) {
                action(i, e);
                i++;
            }
        }


        /// <summary>
        /// The indices are positions in the full sequence, counted before filtering.
        /// </summary>
        public static IEnumerable<int> IndicesWhere<T>(this IEnumerable<T> objs, Func<T, bool> where)
        {
            return objs.Select((x, i) => (x, i)).Where(v => where(v.x)).Select(v => v.i);
        }

        #region MaxByOrDefault

        /// <summary>
        ///     Returns the maximum value from a sequence, selecting values using "selector".  If the sequence is empty, <paramref name="defaultValue"/> is returned.
        /// </summary>
        /// <typeparam name="T">Type of objects in IEnumerable</typeparam>
        /// <typeparam name="R">
        ///     <see cref="IComparable{R}" /> Type that MUST implement <see cref="IComparable{T}" />, and must be a 
        ///     type that is compatible for Comparer{R}.Default
        /// </typeparam>
        /// <param name="elems">The objects being searched</param>
        /// <param name="selector">Selects the values to compare the objects</param>
        /// <param name="defaultValue">Default value to return in case of empty collection.</param>
        /// <param name="comparer">Optional <see cref="Comparer{R}" /> type to use: if null, uses Comparer{R}.Default</param>
        /// <returns></returns>
        /// <exception cref="ArgumentNullException"></exception>
        public static T MaxByOrDefault<T, R>(this IEnumerable<T> elems, Func<T, R> selector, T defaultValue = default(T), Comparer<R> comparer = null)
        {
            if (elems == null)
                throw new ArgumentNullException(nameof(elems));
            if (selector == null)
                throw new ArgumentNullException(nameof(selector));
            comparer = comparer ?? Comparer<R>.Default;
            using (var e = elems.GetEnumerator())
            {
                if (!e.MoveNext())
                    return defaultValue;
                
                var maxItem = e.Current;
                var maxValue = selector(maxItem);
                while (e.MoveNext())
                {
                    var v = e.Current;
                    var sel = selector(v);
                    // Strict > keeps the earliest item when several share the maximum. The
                    // selector runs once per element.
                    if (comparer.Compare(sel, maxValue) > 0)
                    {
                        maxItem = v;
                        maxValue = sel;
                    }
                }

                return maxItem;
            }
        }


        /// <summary>
        ///     Returns the maximum value of a selector amongst a sequence of values, or a default value if there are none.
        /// </summary>
        /// <typeparam name="T">Type of objects in IEnumerable</typeparam>
        /// <typeparam name="R">
        ///     <see cref="IComparable{R}" /> Type that MUST implement <see cref="IComparable{T}" />, and must be a 
        ///     type that is compatible for Comparer{R}.Default
        /// </typeparam>
        /// <param name="elems">The objects being searched</param>
        /// <param name="selector">Selects the values to compare the objects</param>
        /// <param name="defaultValue">Default value to return in case of empty collection.</param>
        /// <param name="comparer">Optional <see cref="Comparer{R}" /> type to use: if null, uses Comparer{R}.Default</param>
        /// <returns></returns>
        /// <exception cref="ArgumentNullException"></exception>
        public static R MaxOrDefault<T, R>(this IEnumerable<T> elems, Func<T, R> selector, R defaultValue = default(R), Comparer<R> comparer = null)
        {
            if (elems == null)
                throw new ArgumentNullException(nameof(elems));
            if (selector == null)
                throw new ArgumentNullException(nameof(selector));
            comparer = comparer ?? Comparer<R>.Default;
            using (var e = elems.GetEnumerator())
            {
                if (!e.MoveNext())
                    return defaultValue;
                
                var maxItem = e.Current;
                var maxValue = selector(maxItem);
                while (e.MoveNext())
                {
                    var v = e.Current;
                    var sel = selector(v);
                    // The loop is the same as in MaxByOrDefault, but this method returns the
                    // selected value rather than the item.
                    if (comparer.Compare(sel, maxValue) > 0)
                    {
                        maxItem = v;
                        maxValue = sel;
                    }
                }

                return maxValue;
            }
        }

        #endregion MaxByOrDefault

        #region MinByOrDefault

        /// <summary>
        ///     Returns the minimum value from a sequence, selecting values using "selector".  If the sequence is empty, <paramref name="defaultValue"/> is returned.
        /// </summary>
        /// <typeparam name="T">Type of objects in IEnumerable</typeparam>
        /// <typeparam name="R">
        ///     <see cref="IComparable{R}" /> Type that MUST implement <see cref="IComparable{T}" />, and must be a 
        ///     type that is compatible for Comparer{R}.Default
        /// </typeparam>
        /// <param name="elems">The objects being searched</param>
        /// <param name="selector">Selects the values to compare the objects</param>
        /// <param name="defaultValue">Default value to return in case of empty collection.</param>
        /// <param name="comparer">Optional <see cref="Comparer{R}" /> type to use: if null, uses Comparer{R}.Default</param>
        /// <returns></returns>
        /// <exception cref="ArgumentNullException"></exception>
        public static T MinByOrDefault<T, R>(this IEnumerable<T> elems, Func<T, R> selector, T defaultValue = default(T), Comparer<R> comparer = null)
        {
            if (elems == null)
                throw new ArgumentNullException(nameof(elems));
            if (selector == null)
                throw new ArgumentNullException(nameof(selector));
            comparer = comparer ?? Comparer<R>.Default;
            using (var e = elems.GetEnumerator())
            {
                if (!e.MoveNext())
                    return defaultValue;
                
                var minItem = e.Current;
                var minValue = selector(minItem);
                while (e.MoveNext())
                {
                    var v = e.Current;
                    var sel = selector(v);
                    // Strict < keeps the earliest item when several share the minimum.
                    if (comparer.Compare(sel, minValue) < 0)
                    {
                        minItem = v;
                        minValue = sel;
                    }
                }

                return minItem;
            }
        }

        /// <summary>
        ///     Returns the minimum value of a selector amongst a sequence of values, or a default value if there are none.
        /// </summary>
        /// <typeparam name="T">Type of objects in IEnumerable</typeparam>
        /// <typeparam name="R">
        ///     <see cref="IComparable{R}" /> Type that MUST implement <see cref="IComparable{T}" />, and must be a 
        ///     type that is compatible for Comparer{R}.Default
        /// </typeparam>
        /// <param name="elems">The objects being searched</param>
        /// <param name="selector">Selects the values to compare the objects</param>
        /// <param name="defaultValue">Default value to return in case of empty collection.</param>
        /// <param name="comparer">Optional <see cref="Comparer{R}" /> type to use: if null, uses Comparer{R}.Default</param>
        /// <returns></returns>
        /// <exception cref="ArgumentNullException"></exception>
        public static R MinOrDefault<T, R>(this IEnumerable<T> elems, Func<T, R> selector, R defaultValue = default(R), Comparer<R> comparer = null)
        {
            if (elems == null)
                throw new ArgumentNullException(nameof(elems));
            if (selector == null)
                throw new ArgumentNullException(nameof(selector));
            comparer = comparer ?? Comparer<R>.Default;
            using (var e = elems.GetEnumerator())
            {
                if (!e.MoveNext())
                    return defaultValue;
                
                var minItem = e.Current;
                var minValue = selector(minItem);
                while (e.MoveNext())
                {
                    var v = e.Current;
                    var sel = selector(v);
                    if (comparer.Compare(sel, minValue) < 0)
                    {
                        minItem = v;
                        minValue = sel;
                    }
                }

                // This returns the smallest selected value, not the item that produced it.
                return minValue;
            }
        }

        #endregion MinByOrDefault

        /// <summary>
        /// Returns an enumerable listing all possible orderings of l elements, taken n at a time.
        /// </summary>
        /// <param name="l"></param>
        /// <param name="n"></param>
        /// <returns></returns>
        public static IEnumerable<IEnumerable<T>> OrderedTuples<T>(this IEnumerable<T> l, int n, bool noDuplicates = true)
        {
            // The same sequence fills every position. For 1, 2, 3 with n = 2, there are 6 tuples
            // with noDuplicates and 9 without.
            var xs = Enumerable.Range(0, n).Select(_ => l);

            if (noDuplicates)
                return CartesianProductNoDups(xs);

            return CartesianProduct(xs);
        }

        /// <summary>
        /// Get all pairs from set l
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="l"></param>
        /// <param name="ignoreReversedPairs">
        /// if set, only return one directional pairs (e.g. [1,2] => ( (1,2) ) ) ) )
        /// Otherwise, yield both permutations [1,2] ) ) => ( (1,2), (2,1) ) ) ) 
        /// </param>
        /// <returns></returns>
        public static IEnumerable<(T, T)> Pairs<T>(this IEnumerable<T> l, bool ignoreReversedPairs = true)
        {
            if (ignoreReversedPairs) {
                // Every combination here has exactly two elements, so First and Last are different
                // positions.
                foreach (var x in l.CombinationsWithoutRepetition(2)) {
                    yield return (x.First(), x.Last());
                }
            } else {
                // Both orders of a pair are yielded back to back.
                foreach (var x in l.CombinationsWithoutRepetition(2)) {
                    yield return (x.First(), x.Last());
                    yield return (x.Last(), x.First());
                }
            }
        }


        /// <summary>
        /// Return all subsets (the full set, and optionally the empty set) of an enumerable.
        /// Implementation overview:
        /// - cast to an array
        /// - count the array length, call it "n," and create array of powers of 2 to cache 
        /// - create inner function that selects subet of elements at a given index for an arrya
        /// - Given power set has 2 ^ n subsets, iterate over those possibilities one at a time
        ///     (implemented as a "yield return", which delays execution until the values are required)
        /// 
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="includeEmpty"></param>
        /// <returns></returns>
        public static IEnumerable<IEnumerable<T>> PowerSet<T>(this IEnumerable<T> l, bool includeEmpty = false)
        {
            // The input is read once, here, so later changes to l do not change the subsets
            // already produced.
            var lst = l.ToArray();
            // pows[k] is 2^k for k from 0 to n, so pows[n] bounds the subset numbers. For three
            // elements it is 8.
            var pows = Enumerable.Range(0, lst.Length+1).Select(x => (int)Math.Pow(2, x)).ToArray();
            
            int starting = includeEmpty ? 0 : 1;
            // Bit k of iter decides whether lst[k] belongs to the subset.
            IEnumerable<T> selectSetIndices(int iter)
            {
                return Enumerable.Range(0, lst.Length)
                    .Where(k => (pows[k] & iter) == pows[k])
                    .Select(k => lst[k]);
            }

            var start = pows[lst.Length];  
            // Subsets are numbered in binary counting order. With three elements and includeEmpty
            // false, i runs from 1 to 7, and i = 5 selects lst[0] and lst[2].
            return Enumerable.Range(starting, start - starting).Select(i => selectSetIndices(i));
        }

        /// <summary>
        /// Shorthand for Enumerable.Range starting at 0 up to n
        /// </summary>
        /// <param name="x"></param>
        /// <param name="start"></param>
        /// <returns></returns>
        public static IEnumerable<int> Range(this int x, int start = 0)
        {
            // This yields start up to x - 1, so 5.Range(2) gives 2, 3, 4. When x < start the count
            // is negative and Enumerable.Range throws.
            return Enumerable.Range(start, x-start);
        }

        /// <summary>
        /// Shorthand for Enumerable.Range starting at x, over count elements 
        /// </summary>
        /// <param name="x"></param>
        /// <param name="count"></param>
        /// <returns></returns>
        public static IEnumerable<int> RangeFrom(this int x, int count)
        {
            // 3.RangeFrom(2) gives 3, 4.
            return Enumerable.Range(x, count);
        }

        public static IEnumerable<T> Repeat<T>(this IEnumerable<T> a, int n)
        {
            var first = a.Take(n).ToList();

            // The first n items are listed once more at the end. For 1, 2, 3, 4 and n = 2 this
            // gives 1, 2, 3, 4, 1, 2. The tail after Skip(n) re-enumerates a.
            return first.Concat(a.Skip(n).Concat(first));
        }

        /// <summary>
        /// Project each element of a sequence into a new form by incorporating the element's index.
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <typeparam name="V"></typeparam>
        /// <param name="l"></param>
        /// <param name="action"></param>
        /// <returns></returns>
        public static IEnumerable<V> SelectIndices<T,V>(this IEnumerable<T> l, Func<int,V> action)
        {
            // The items are not used, but each one is still enumerated so that the index advances.
            int i = 0;
            foreach (var item in l)
                yield return action(i++);
        }

        public static IEnumerable<V> SelectIndices<T,V>(this IEnumerable<T> l, Func<int,T,V> action)
        {
            int i = 0;
            foreach (var item in l)
                yield return action(i++, item);
        }

        /// <summary>
        /// Returns the enumerable that represents all but the last element in an enumerable
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="a"></param>
        /// <returns></returns>
        public static IEnumerable<T> SkipLast<T>(this IEnumerable<T> a) 
        {
            using var en = a.GetEnumerator();
            if (!en.MoveNext()) {
                yield break;
            }

            // One element is held back and yielded only once another follows it. A single-element
            // input therefore yields nothing.
            T t = en.Current;
            while (en.MoveNext()) {
                yield return t;
                t = en.Current;
            }
        }

        public static Dictionary<TKey, TResult> ToGroupByDictionary<T, TKey, TElement, TResult>(
            this IEnumerable<T> values, Func<T, TKey> keySelector, Func<T, TElement> elementSelector, Func<TKey, IEnumerable<TElement>, TResult> resultSelector)
        {
            // Keys must not be null: GroupBy accepts a null key, but Dictionary throws on one.
            // Grouping guarantees each key appears once.
            return values
                .GroupBy(k => keySelector(k), k => elementSelector(k), (k, elems) => (k: k, r: resultSelector(k, elems)))
                .ToDictionary(k => k.k, k => k.r);
        }


        /// <param name="values"></param>
        /// <returns>Dictionary of nunique on the left, and total count of array on the right</returns>
        public static Dictionary<T, int> ToHistogramDictionary<T>(this IEnumerable<T> values)
        {
            // For "a", "b", "a" this gives {a: 2, b: 1}. The same null-key rule applies.
            return values
                .GroupBy(k => k, (k, elems) => (k: k, n: elems.Count()))
                .ToDictionary(v => v.k, v => v.n);
        }


        public static HashSet<T> ToHashSet_<T>(this IEnumerable<T> elems)
        {
            // Duplicates collapse under the default equality comparer.
            return new HashSet<T>(elems);
        }


        public static IEnumerable<T> WhereClassNotNull<T>(this IEnumerable<T> elements) where T: class
        {
            return elements.Where(x => x != null).Cast<T>();
        }


        public static IEnumerable<T> WhereStructNotNull<T>(this IEnumerable<T?> elements) where T : struct
        {
            return elements.Where(x => x.HasValue).Select(x => x.Value);
        }

        public static IEnumerable<T> With<T>(this IEnumerable<T> lst, T obj) {
            return lst.Concat(new[] { obj });
        }

        /// <summary>
        /// A single argument binds to the non-params overload above.
        /// </summary>
        public static IEnumerable<T> With<T>(this IEnumerable<T> lst, params T[] obj) {
            return lst.Concat(obj);
        }


        #region MinMax

        #region MinIndex

        /// <summary>
        /// Given an IEnumerable of <typeparamref name="T"/>, returns the index of the minimum element.  NOTE: 
        /// elements of the IEnumerable must be of type <see cref="IComparable{T}"/>
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="objs"></param>
        /// <returns></returns>
        public static int MinIndex<T>(this IEnumerable<T> objs)
        {
            Func<T, T> func = x => x;
            return MinIndex<T,T>(objs, func, Comparer<T>.Default);
        }

        /// <summary>
        /// Given an IEnumerable of type <typeparamref name="T"/>, returns the index of the minimum element.  NOTE: 
        /// the selector function supplied must operate on type <typeparamref name="T"/>, and that type must be of type <see cref="IComparable{T2}"/>
        /// </summary>
        /// <typeparam name="T">Type of elements in enumerable</typeparam>
        /// <typeparam name="T2"> Type of desired function return value to perform selection on </typeparam>
        /// <param name="objs"></param>
        /// <param name="func"> Function that selections a value of <typeparamref name="T2"/> out of <typeparamref name="T"/> </param>
        /// <returns></returns>
        public static int MinIndex<T,T2>(this IEnumerable<T> objs, Func<T, T2> func)
        {
            return MinIndex<T, T2>(objs, func, Comparer<T2>.Default);
        }

        public static int MinIndex<T, T2>(this IEnumerable<T> objs, Func<T, T2> func, IComparer<T2> comparer)
        {
            return MinMaxIndex(objs, func, comparer, 1);
        }

        #endregion MinIndex

        #region MaxIndex

        /// <summary>
        /// Returns the index of the maximum element, where elements in the collection
        /// implement <see cref="IComparable"/>.
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="objs"></param>
        /// <returns></returns>
        public static int MaxIndex<T>(this IEnumerable<T> objs)
        {
            Func<T, T> func = x => x;
            return MaxIndex<T,T>(objs, func, Comparer<T>.Default);
        }

        public static int MaxIndex<T,T2>(this IEnumerable<T> objs, Func<T, T2> func)
        {
             return MaxIndex<T,T2>(objs, func, Comparer<T2>.Default);
        }

        /// <summary>
        /// Returns the index of the maximum element of a value selected from a sequence, where the selected
        /// value implements <see cref="IComparable"/>
        /// </summary>
        /// <typeparam name="T">Sequence element type</typeparam>
        /// <typeparam name="T2">Type of value selected out of each sequence element</typeparam>
        /// <param name="objs">Sequence</param>
        /// <param name="func">Value selector of type <typeparamref name="T2"/></param>
        /// <param name="comparer">An <see cref="IComparer{T2}"/> class responsible for comparing values.</param>
        /// <returns></returns>
        public static int MaxIndex<T, T2>(this IEnumerable<T> objs, Func<T, T2> func, IComparer<T2> comparer)
        {
            return MinMaxIndex(objs, func, comparer, -1);
        }

#endregion MaxIndex

        private static int MinMaxIndex<T, T2>(IEnumerable<T> objs, Func<T, T2> func, IComparer<T2> comparer, int minMaxFlip=1)
        {
            int ret = -1;
            using (var e = objs.GetEnumerator())
            {
                int iteration = -1;
                if (!e.MoveNext())
                {
                    // An empty sequence gives -1, not an exception.
                    return -1;
                }

                T2 v = func(e.Current);
                ret = 0;
                iteration = 0;
                while (e.MoveNext())
                {
                    iteration++;
                    T2 v2 = func(e.Current);
                    // minMaxFlip is 1 for minimum and -1 for maximum. Negating the comparison
                    // turns the search for a smaller value into one for a larger value. Strict <
                    // keeps the first index on ties: for 3, 1, 1 the minimum index is 1.
                    if (comparer.Compare(v2, v) * minMaxFlip < 0)
                    {
                        ret = iteration;
                        v = v2;
                    }
                }
            }

            return ret;
        }

        /// <summary>
        /// Selects the minimum and maximum values out of all elements in an enumerable.  
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="objs"></param>
        /// <returns></returns>
        public static (T minimum, T maximum)? MinMax<T>(this IEnumerable<T> objs)
        {
            return MinMax(objs, Comparer<T>.Default);
        }

        public static (T minimum, T maximum)? MinMax<T>(this IEnumerable<T> objs, IComparer<T> comparer)
        {
            T minimum;
            T maximum;
            using (var e = objs.GetEnumerator()) {
                if (!e.MoveNext())
                    return default((T minimum, T maximum)?);

                minimum = e.Current;
                maximum = e.Current;

                // Both checks run for every element, with no else between them, so one pass finds
                // both ends. Ties keep the earliest value, and an empty sequence returns null.
                while (e.MoveNext()) {
                    // If the current value is smaller than the minimum so far, we flip:
                    if (comparer.Compare(e.Current, minimum) < 0)
                        minimum = e.Current;

                    // If the current value is larger than the maximum so far, we flip:
                    if (comparer.Compare(e.Current, maximum) > 0)
                        maximum = e.Current;
                }
            }

            return (minimum, maximum);
        }

        #endregion MinMax

        /// <summary>
        /// Returns whether all selected items are equivalent according to the default Comparer type of the items being selected from.
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <typeparam name="U"></typeparam>
        /// <param name="items"></param>
        /// <param name="selector"></param>
        /// <returns></returns>
        public static bool AllEqual<T, U>(this IEnumerable<T> items, Func<T, U> selector)
        {
            return AllEqual(items, selector, EqualityComparer<U>.Default);
        }


        /// <summary>
        /// Returns whether all selected items are equivalent according to the type for which comparer= is defined.
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <typeparam name="U"></typeparam>
        /// <param name="items"></param>
        /// <param name="selector"></param>
        /// <param name="comparer"></param>
        /// <returns></returns>
        public static bool AllEqual<T, U>(this IEnumerable<T> items, Func<T, U> selector, IEqualityComparer<U> comparer)
        {
            var i = 0;
            var current = default(U);
            foreach (var item in items) {
                var val = selector(item);
                
                // The i > 0 guard keeps the first value from being compared with default(U). The
                // loop stops at the first mismatch. Empty and single-item sequences return true.
                if (i > 0 && !comparer.Equals(val, current))
                    return false;
                
                i++;
                current = val;
            }

            return true;
        }
    }
}
