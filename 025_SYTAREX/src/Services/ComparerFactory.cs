/*
 * Builds IComparer<T> instances from delegates, either a direct comparison function or a key
 * selector paired with a comparer for the key. For example, Create((string s) => s.Length,
 * Comparer<int>.Default) orders strings by length.
 */
using System;
using System.Collections.Generic;

namespace SYTAREX.Services
{
  public static class ComparerFactory
  {
    /// <summary>
    /// Wraps the delegate, and a null one is rejected at construction.
    /// </summary>
    private class Comparer<T> : IComparer<T>
    {
      private readonly Func<T, T, int> _compare;

      public Comparer(Func<T, T, int> compare)
      {
        if (compare == null) throw new ArgumentNullException("compare");
        _compare = compare;
      }

      #region IComparer<T> Members

      public int Compare(T x, T y)
      {
        return _compare(x, y);
      }

      #endregion
    }

    public static IComparer<T> Create<T>(Func<T, T, int> compare)
    {
      if (compare == null) throw new ArgumentNullException("compare");
      return new Comparer<T>(compare);
    }

    public static IComparer<T> Create<T, TChild>(Func<T, TChild> getCompareValue, IComparer<TChild> innerValueComparer)
    {
      return new Comparer<T>((x, y) => innerValueComparer.Compare(getCompareValue(x), getCompareValue(y)));
    }
  }
}
