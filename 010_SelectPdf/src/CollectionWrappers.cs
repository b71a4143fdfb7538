/*
 * Static helpers that return new or wrapping collections behind the standard interfaces, so
 * callers depend only on IList, IDictionary, ISet and the enumerator interfaces. The wrapping
 * helpers pass the caller's collection straight to the wrapper's constructor.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;

internal static partial class CollectionWrappers
{
    public static IList<T> NewList<T>() {
        return new cxu<T>();
    }

    public static IDictionary<TKey, TValue> NewDictionary<TKey, TValue>() {
        return new blm<TKey, TValue>();
    }

    public static ISet<T> NewSet<T>() {
        return new EmptySet<T>();
    }

    public static IEnumerator<T> NewEnumerator<T>() {
        return new cef<T>();
    }

    public static IEnumerator NewEmptyEnumerator() {
        return new dox();
    }

    public static ICollection<T> AsSynchronizedCollection<T>(ICollection<T> collection)
    {
        return new bkh<T>(collection);
    }

    public static IList<T> AsReadOnlyList<T>(IList<T> list)
    {
        return new ReadOnlyCollection<T>(list);
    }

    public static IList AsSynchronizedList(IList list)
    {
        return new ccu(list);
    }

    public static IDictionary<TKey, TValue> AsSynchronizedDictionary<TKey, TValue>(IDictionary<TKey, TValue> dictionary)
    {
        return new dnr<TKey, TValue>(dictionary);
    }

    public static ISet<T> AsSynchronizedSet<T>(ISet<T> set)
    {
        return new ReadOnlySetView<T>(set);
    }

    public static ISet<T> SingletonSet<T>(T item)
    {
        return new SingletonSet<T>(item);
    }

    public static IList<T> SingletonList<T>(T item)
    {
        return new ListWrapper<T>(item);
    }

    /// <summary>
    /// Both Sort overloads pass a null comparer and leave the ordering to the called helper.
    /// </summary>
    public static void Sort<T>(IList<T> list)
    {
        ukj<T>(list, null);
    }

    public static void Sort(IList<string> list)
    {
        ujy(list, (IComparer<string>)null);
    }

    /// <summary>
    /// Reverses in place. A List&lt;T&gt; uses its own Reverse. Any other IList&lt;T&gt; is first
    /// copied in reversed order with ToList, then cleared, then refilled through StreamHelper.jot.
    /// ToList must run before Clear because Enumerable.Reverse is lazy and would otherwise read the
    /// list after it has been emptied.
    /// </summary>
    public static void Reverse2<T>(IList<T> list)
    {
        if (list is List<T>)
        {
            ((List<T>)list).Reverse();
            return;
        }
        IEnumerable<T> reversed = list.Reverse<T>().ToList();
        list.Clear();
        StreamHelper.jot(list, reversed);
    }
}
