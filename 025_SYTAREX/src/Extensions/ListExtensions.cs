using System;
using System.Collections.Generic;
using System.Linq;

namespace SYTAREX.Extensions
{
    public static class ListExtensions
    {
        /// <summary>
        /// An empty list gives 0.
        /// </summary>
        public static decimal Average(List<decimal> values) => values.Count == 0 ? 0 : values.Sum() / values.Count;

        /// <summary>
        /// Adds item unless the list already holds it.
        /// </summary>
        public static bool AddUnique<T>(this List<T> list, T item)
        {
            if (list.Contains(item))
                return false;
            list.Add(item);
            return true;
        }

        public static void ForEach<T>(this IEnumerable<T> elements, Action<T> action)
        {
            foreach (var element in elements)
                action(element);
        }

        public static string Join<T>(this IEnumerable<T> list, string separator) => string.Join(separator, list);
    }
}
